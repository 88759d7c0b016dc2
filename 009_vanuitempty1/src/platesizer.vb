''' <summary>
''' Builds a Femap output set that compares each selected element's size with the bending wavelength
''' of its plate at a frequency the user chooses. It attaches to the running Femap session and reads
''' the frequency. It then creates output set 99999 with five element scalar vectors and walks every
''' element whose type is 17 or 18, reading its property thickness, its material values and the
''' distance between its first two nodes. Per-element results go into six arrays that share one
''' index, so elementIDlist(k) names the element whose values sit at position k in every other list.
''' The arrays are written to the vectors only after the loop ends.
''' </summary>
Module platesizer

    Sub main()

        Dim feapp As Object = GetObject(, "femap.model")

        Dim feElem As Object = feapp.feElem
        Dim elem_recid As Long
        Dim prop_recid As Long

        Dim feNode As Object = feapp.feNode
        Dim distance As Double

        Dim feMatl As Object = feapp.feMatl
        Dim matl_youngs_modulus As Double
        Dim matl_poissons_ratio As Double
        Dim matl_density As Double

        Dim feProp As Object = feapp.feProp
        Dim prop_Istar As Double
        Dim t As Double

        Dim feSet As Object = feapp.feSet
        Dim element_selection_set As Object = feapp.feSet
        Dim property_set As Object = feapp.feSet

        Dim log As Object = CreateObject("Scripting.FileSystemObject")

        Dim feOutputSet As Object = feapp.feOutputSet
        Dim feOutput As Object = feapp.feOutput

        Dim node1_xyz(2) As Double
        Dim node2_xyz(2) As Double

        Dim modelname As String = feapp.ModelName

        Dim object_id As Double = 99999
        Dim number_of_element_length As Long = 5
        Dim pi As Double = 3.14159265359
        Dim max_freq As Double = 100
        Dim angular_frequency As Double
        Dim alpha As Double
        Dim wave_length As Double

        Dim element_count As Long
        Dim count As Long
        Dim i As Long

        Dim elementIDlist() As Long
        Dim length() As Double
        Dim t_list() As Double
        Dim size_ratio_list() As Double
        Dim max_freq_frequ_list() As Double
        Dim ideal_length_list() As Double

        Dim rc As Object
        Dim result As Object

        ' The user's value replaces the default of 100 held in max_freq and is limited to the
        ' range 0 to 1e8; the macro stops at once when the call returns 2.
        rc = feapp.feGetReal("Maximum analysed frequency", 0.0, 100000000.0, max_freq)
        If rc = 2 Then
            End
        End If

        'Create of new outputset. with object id 99999
        rc = feapp.feAppMessage(1, "New output set with ideal element sizes will be created.")
        rc = feapp.feAppMessage(1, "The output set will contain the following output vectors: ")
        rc = feapp.feAppMessage(1, "1, Element thickness")
        rc = feapp.feAppMessage(1, "2, Element size.")
        rc = feapp.feAppMessage(1, "3, Maximum allowable element size if one wave length should contain at least 5 elements.")
        rc = feapp.feAppMessage(1, "    The wave length depends on plate thickness, density, young's modulus, poisson's ratio and frequency.")
        rc = feapp.feAppMessage(1, "4, Ratio of the present element size and the ideal element size.")
        rc = feapp.feAppMessage(1, "5, The maximum allowable frequency to analyse with the elements.")

        ' The angular frequency ω in rad/s. For example, 100 Hz gives about 628.3.
        angular_frequency = 2 * pi * max_freq

        ' The set is stored under the fixed ID 99999 and made active, so the later
        ' InitScalarAtElem calls on that ID attach the vectors to it.
        feOutputSet.ID = object_id
        result = feOutputSet.Exist(object_id)
        feOutputSet.title = "Mesh size check"
        feOutputSet.analysis = 0
        feOutputSet.value = max_freq
        result = feOutputSet.Put(feOutputSet.ID)
        feOutputSet.Active = feOutputSet.ID
        result = feOutput.Exist(1)
        ' The five vectors are initialised only when Exist(1) returns something other than -1;
        ' their IDs 1 to 5 match the Get and PutOutputList blocks at the end.
        If result <> -1 Then
            rc = feOutput.InitScalarAtElem(object_id, 1, "Thickness", 4, True)
            feOutput.Put(1)
            rc = feOutput.InitScalarAtElem(object_id, 2, "Element Size", 4, True)
            feOutput.Put(2)
            rc = feOutput.InitScalarAtElem(object_id, 3, "Ideal length", 4, True)
            feOutput.Put(3)
            rc = feOutput.InitScalarAtElem(object_id, 4, "Element size / Ideal length", 4, True)
            feOutput.Put(4)
            rc = feOutput.InitScalarAtElem(object_id, 5, "Max Frequency", 4, True)
            feOutput.Put(5)
        End If

        rc = property_set.AddAll(11) 'All properties

        element_count = property_set.count
        result = property_set.Reset()
        For i = 1 To element_count
            prop_recid = property_set.Next

            result = feProp.Get(prop_recid)
            result = feProp.Put(prop_recid)

            If feProp.type = 17 Or feProp.type = 18 Then
                t = feProp.pval(0)
                result = feMatl.Get(feProp.matlID)

                matl_youngs_modulus = feMatl.mval(0)

                matl_poissons_ratio = feMatl.mval(6)
                matl_density = feMatl.mval(49)
                prop_Istar = Math.Pow(t, 3) * matl_youngs_modulus / (12 * (1 - Math.Pow(matl_poissons_ratio, 2)))

                result = feProp.Put(prop_recid)
            End If

        Next

        rc = element_selection_set.AddAll(8) 'All elements
        element_count = element_selection_set.count
        result = element_selection_set.Reset()
        For i = 1 To element_count
            elem_recid = element_selection_set.Next
            result = feElem.Get(elem_recid)
            ' Only elements of type 17 or 18 enter feSet, so the arrays below are sized to this
            ' filtered count, not to all elements.
            If feElem.type = 17 Or feElem.type = 18 Then
                feSet.Add(elem_recid)
            End If
        Next

        element_count = feSet.count
        result = feSet.Reset()

        ' With no matching elements the bound is -1, which in VB gives empty arrays, and the loop
        ' below runs zero times.
        ReDim elementIDlist(element_count - 1)
        ReDim length(element_count - 1)
        ReDim t_list(element_count - 1)
        ReDim size_ratio_list(element_count - 1)
        ReDim max_freq_frequ_list(element_count - 1)
        ReDim ideal_length_list(element_count - 1)

        result = feapp.feAppStatusShow(True, element_count)
        count = 0
        For i = 1 To element_count

            ' The status bar is refreshed on the first element and then every 1000: at i=1, count
            ' becomes 1000, so the next update is at i=1001, then at i=2001.
            If i > count Then
                result = feapp.feAppStatusUpdate(i)
                count = count + 1000
            End If

            ' The order that Next returns fixes the index i-1 shared by all six arrays.
            elem_recid = feSet.Next
            result = feElem.Get(elem_recid)

            elementIDlist(i - 1) = elem_recid 'Save element ID into list of element ID

            prop_recid = feElem.propID
            result = feProp.Get(prop_recid)

            t = feProp.pval(0)

            ' Element size is the straight distance between nodes 1 and 2 only, so the element's
            ' other edges do not affect the length, the ratio or the frequency limit.
            result = feNode.Get(feElem.Node(1))
            node1_xyz(0) = feNode.x
            node1_xyz(1) = feNode.y
            node1_xyz(2) = feNode.z

            result = feNode.Get(feElem.Node(2))
            node2_xyz(0) = feNode.x
            node2_xyz(1) = feNode.y
            node2_xyz(2) = feNode.z

            result = feapp.feMeasureDistance(node1_xyz, node2_xyz, distance)
            length(i - 1) = distance
            result = feMatl.Get(feProp.matlID)
            matl_youngs_modulus = feMatl.mval(0)
            matl_poissons_ratio = feMatl.mval(6)
            matl_density = feMatl.mval(49)
            ' D = E t³ / (12(1−ν²)). For t = 0.01, E = 2.1e11 and ν = 0.3, this is 2.1e5 / 10.92 ≈
            ' 19231.
            prop_Istar = Math.Pow(t, 3) * matl_youngs_modulus / (12 * (1 - Math.Pow(matl_poissons_ratio, 2)))

            ' α = (ω² ρ t / D)^(1/4); in VB, 1 / 4 is floating division and gives 0.25. With ω ≈
            ' 628.3, ρ = 7850 and the D above, ω²ρt/D ≈ 1611 and α ≈ 6.34, so the wavelength is
            ' about 0.99 and the ideal length about 0.198.
            alpha = Math.Pow(Math.Pow(angular_frequency, 2) * matl_density * t / prop_Istar, 1 / 4)

            t_list(i - 1) = feProp.pval(0)

            ' The bending wavelength is 2π/α, and the ideal length is a fifth of it. If α is
            ' 10 per metre, the wavelength is about 0.628 m and the ideal length is about 0.126 m.
            wave_length = 2 * pi / alpha
            ideal_length_list(i - 1) = wave_length / number_of_element_length

            ' A ratio above 1 means the element is longer than a fifth of the wavelength; with the
            ' values above, an element 0.1 long gives about 0.5.
            size_ratio_list(i - 1) = distance / ideal_length_list(i - 1)

            ' The expression reduces to 0.08π·√(D/(ρt))/L², so halving the element length
            ' quadruples the limit; with the values above and L = 0.1, it is about 393. A zero
            ' length gives a ratio of 0 and an infinite limit, since Double division does not
            ' throw.
            max_freq_frequ_list(i - 1) = 0.08 / matl_density / t * pi * Math.Pow(matl_density * t * prop_Istar, 1 / 2) / Math.Pow(distance, 2)
        Next

        ' Each vector is loaded, filled from one array keyed by elementIDlist, and stored again;
        ' element_count values are written each time, so the arrays and the ID list must keep the
        ' same length.
        feOutput.ID = 1
        feOutput.Get(1)
        result = feOutput.PutOutputList(element_count, elementIDlist, t_list)
        feOutput.Put(1)

        feOutput.ID = 2
        feOutput.Get(2)
        result = feOutput.PutOutputList(element_count, elementIDlist, length)
        feOutput.Put(2)

        feOutput.ID = 3
        feOutput.Get(3)
        result = feOutput.PutOutputList(element_count, elementIDlist, ideal_length_list)
        feOutput.Put(3)

        feOutput.ID = 4
        feOutput.Get(4)
        result = feOutput.PutOutputList(element_count, elementIDlist, size_ratio_list)
        feOutput.Put(4)

        feOutput.ID = 5
        feOutput.Get(5)
        result = feOutput.PutOutputList(element_count, elementIDlist, max_freq_frequ_list)
        feOutput.Put(5)

        result = feapp.feAppStatusShow(False, element_count)
        ' Resetting feSet returns its iterator to the start; the final message reports the fixed
        ' set ID.
        result = feSet.Reset()

        feapp.feAppMessage(1, "Output set " & object_id & " has been created.")

    End Sub

End Module
