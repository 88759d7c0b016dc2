' Adds two element output vectors, 3001 and 3002, to every output set the user picks in the
' running FEMAP model. For each picked set, the element list comes from existing vector 3014. The
' beam calculator then gives a von Mises value for each element, once at position 0 and once at
' position 1. Elements the calculator rejects get -1. Summary lines go to the message window at
' the end.
Option Explicit On
' om ook in versie 10 te draaien
Module misesbeam
    Sub main()

        Dim MyModel
        ' Attaches to the FEMAP session that is already running rather than starting a new one, so
        ' a model must already be open.
        MyModel = GetObject(, "femap.model")
        dim feOutput,feAllOutputSets,feSet,feSetInit

        Dim lOutputSetType As Long
        Dim oEndA, oEndB
        Dim lReturn As Long
        Dim i
        Dim MyBeamCal As femap.BeamCalculator
        Dim lCnt, lIndex, lIndexB As Integer
        Dim obVonMisesA, obVonMisesB, obAreaA, obAreaB, obMomentA, obMomentB As Object
        Dim oElemIDs, oElemIDsB As Object
        Dim ctr As Long
        feOutput = MyModel.feOutput
        feSetInit = MyModel.feSet

        ctr = 0
        lOutputSetType = 28
        Dim oOutputSet,oSet As Object
        Dim lSet As Long
        
        oOutputSet = MyModel.feOutputSet
        oSet = MyModel.feSet
        lSet = oOutputSet.Active
        If lSet = 0 Then
        End If
        lSet = oOutputSet.Active
        'Open select window with given options
        lReturn = oSet.Select(lOutputSetType, True, "Select Output Set(s) ")
        'Cancel out of macro is cancel button pushed
        If lReturn = 2 Then
            End
        End If

        'Cancel out of macro if no valid output is given
        If oSet.count = 0 Then
            MyModel.feappmessage(1, "No outputsets")
            End
        End If

        ' beginn bewerking
        
        oSet.Reset()
        lReturn = MyModel.feAppStatusShow(True, oSet.Count)
        lReturn = MyModel.feappmessage(1, "Patience....")
        For i = 1 To oSet.Count
            lReturn = MyModel.feAppStatusUpdate(i - 1)
            lSet = oSet.Next()
            ' Sets the active set, the loaded set object and feOutput.setid to lSet, so that reads
            ' and writes inside this pass all target the same set.
            oOutputSet.Active = lSet
            oOutputSet.ID = lSet
            lReturn = oOutputSet.Get(lSet)
            feOutput.setid = lSet
            oElemIDs = Nothing
            oElemIDsB = Nothing
            ' Reads vector 3014 only for its element list. lCnt and oElemIDs set the elements and
            ' their order for both new vectors.
            feOutput.Get(3014)
            oEndA = Nothing
            oEndB = Nothing
            ' Both lists come from the same vector in the same order, so oEndA and oEndB line up
            ' with oElemIDs. Both loops below overwrite all their values.
            feOutput.GetOutputList(lCnt, oElemIDs, oEndA)
            ' Clears the element list so the second call fills it again instead of reusing the
            ' first array.
            oElemIDs = Nothing
            feOutput.GetOutputList(lCnt, oElemIDs, oEndB)
            oOutputSet.ID = lSet
            lReturn = oOutputSet.Get(lSet)
            'beams
            MyBeamCal = MyModel.feBeamCalculator
            feAllOutputSets = MyModel.feSet
            feset = MyModel.feSet
            feAllOutputSets.AddAll(28)
            feSet.AddRule(5, 24)
            ' Position 0 fills oEndA, written as vector 3001 "EndA". Position 1 below fills
            ' oEndB, written as 3002 "EndB".
            MyBeamCal.Position = 0
            MyBeamCal.MeshFactor = 1
            feSet.Reset()
            Dim ctrB As Long
            For lIndex = 0 To lCnt - 1
                MyBeamCal.Element = oElemIDs(lIndex)
                obVonMisesA = Nothing
                obAreaA = Nothing
                obVonMisesB = Nothing
                obMomentA = Nothing
                obAreaB = Nothing
                obMomentB = Nothing
                ' The set ID is passed negated. Only element 0 of the obVonMisesB array is kept.
                lReturn = MyBeamCal.CalculateStress(-lSet,
                                                   femap.zBeamCalculatorStressComponent.FBMC_SC_VONMISES, ctrB,
                                                  obVonMisesA, obAreaA, obVonMisesB, obMomentA,
                                                 obAreaB, obMomentB)
                ' A return of -1 is taken as success. Any other return stores -1.0, which the
                ' closing messages report as the marker for beams with no shape.
                If lReturn = -1 Then
                    oEndA(lIndex) = obVonMisesB(0)
                Else
                    oEndA(lIndex) = -1.0
                    ' With 3 picked sets and 2 such beams, ctr ends at 2, not 6.
                    If i = 1 Then ctr = ctr + 1 'count each beam with no proper cross section once
                End If
            Next lIndex

            ' Repeats the pass at the other position, using the same element order, so oEndB(k)
            ' belongs to the same element as oEndA(k).
            MyBeamCal.Position = 1
            feSet.Reset()
            For lIndexB = 0 To lCnt - 1
                MyBeamCal.Element = oElemIDs(lIndexB)
                obVonMisesA = Nothing
                obAreaA = Nothing
                obVonMisesB = Nothing
                obMomentA = Nothing
                obAreaB = Nothing
                obMomentB = Nothing
                lReturn = MyBeamCal.CalculateStress(-lSet,
                                                  femap.zBeamCalculatorStressComponent.FBMC_SC_VONMISES, ctrB,
                                                  obVonMisesA, obAreaA, obVonMisesB, obMomentA,
                                                obAreaB, obMomentB)

                If lReturn = -1 Then
                    oEndB(lIndexB) = obVonMisesB(0)
                Else
                   oEndB(lIndexB) = -1.0
                End If
            Next lIndexB

            'logic end
            feOutput.ID = 3001
            ' Each vector lists 3001 and 3002 as its components, so the two are tied to each other
            ' as a pair.
            feOutput.component(0) = 3001
            feOutput.component(1) = 3002
                    feOutput.title = "Von Mises Stress EndA"
                    feOutput.category = 4
                    feOutput.location = 8
                    feOutput.nonlinear = True
                    feOutput.hascomponent = 3
                    feOutput.centroidtotal = True
            feOutput.putoutputlist(lCnt, oElemIDs, oEndA)
            feOutput.Put(feOutput.ID)

            feOutput.ID = 3002
            feOutput.component(0) = 3001
            feOutput.component(1) = 3002
            feOutput.title = "Von Mises Stress EndB"
            feOutput.category = 4
            feOutput.location = 8
            feOutput.nonlinear = True
            feOutput.hascomponent = 3
            feOutput.centroidtotal = True
            feOutput.putoutputlist(lCnt, oElemIDs,oEndB)
            feOutput.Put(feOutput.ID)
            ' Saves the output set after both vectors have been written.
            oOutputSet.Put(lSet)
        Next i
        ' lCnt holds only the count from the last set processed, so this message describes that
        ' set alone.
        lReturn = MyModel.feAppMessage(1, "Number of elements with outputvector: " & lCnt)
        lReturn = MyModel.feAppMessage(1, "Output vector 3001: Maximum Von Mises End A")
        lReturn = MyModel.feAppMessage(1, "Output vector 3002: Maximum Von Mises End B")
        lReturn = MyModel.feAppMessage(1, "Maximum Von Mises derived from View, Advanced Post, Beam Cross Section.")

        If ctr> 0 then
            lReturn = MyModel.feAppMessage(1, "There are " & ctr & " elements with no shape in the property")
            lReturn = MyModel.feAppMessage(1, "They have Von Mises Value -1")
        End If
        lReturn = MyModel.feAppStatusShow(False, oSet.Count)
    End Sub
End Module
