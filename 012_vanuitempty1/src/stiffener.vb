Imports System.Math
Module stiffener

    Sub main()
        'This macro performs the following actions:
        '1. The selected nodes are sorted along their main direction.
        '2. New beam elements are created between neighbouring nodes, until the selection is cancelled.
        Dim femap As Object
        Dim retCode, rc As Object
        Dim rotationaxis(2) As Double
        ' Attach to an active session of Femap...
        femap = GetObject(, "femap.model")

        Dim feview, feNode, feElem, feSort, feProp As Object
        Dim theTable, theSort As Object
        Dim theViewAsMat As Object
        Dim theAxisDirectionMat(2) As Object
        Dim selectCode As Long
        Dim viewID As Integer
        Dim n, nodeID, next1, next2, ElemID As Long
        Dim x1, y1, z1 As Double 'X,Y,Z coordinates of nodes
        Dim vec(2) As Double
        Dim i As Long
        Dim propid As Long
        Dim ys, xs As Boolean

        ' Starting at -1 makes the loop run at least once.
        selectCode = -1
        feview = femap.feView
        feNode = femap.feNode
        feElem = femap.feElem
        feSort = femap.feSort
        feProp = femap.feProp

        retCode = femap.feAppGetActiveView(viewID)

        'Repeats as long as the user keeps selecting nodes
        Do While selectCode = -1
            ' The view is read again on each pass, so rotation changes made between selections are
            ' picked up.
            retCode = feview.Get(viewID)

            'Checking if the view is in the right configuration to be able to give the current loadvector. 
            'This has to be checked and fixed by user first, which the latter is not covered in this script.'
            For i = 0 To 2 'Loops trough the values, rounds it off to the closest multiple of 90 and gives it this value'
                ' Each angle snaps to the nearest multiple of 90, with ties going up. For example,
                ' 100 gives 90, -140 gives -180, and 45 gives 90. Anything from 135 upward gives
                ' 180.
                If feview.rotation(i) < -135 Then
                    feview.rotation(i) = -180
                ElseIf feview.rotation(i) < -45 Then
                    feview.rotation(i) = -90
                ElseIf feview.rotation(i) < 45 Then
                    feview.rotation(i) = 0
                ElseIf feview.rotation(i) < 135 Then
                    feview.rotation(i) = 90
                Else
                    feview.rotation(i) = 180
                End If
                rotationaxis(i) = feview.rotation(i)
            Next i

            ' Getting the current Rotation matrix of the screen
            theViewAsMat = Nothing
            rc = femap.feRotationToDirCos(rotationaxis, theViewAsMat)

            '<--------------------Creating a direction vector parallel to the Power axis-------------->

            'Creating a direction vector from an arbitrary direction to the parallel x where beams will be created
            vec(0) = 0   'Will always be zero
            vec(1) = 0   'Can be changed if the stiffeners are not planned to be exactly perpendicular to the plate
            vec(2) = 1 'Given a unit vector as positive
            ' The direction is elements 2, 5 and 8 of the nine direction cosines, each scaled by
            ' vec(2) = 1, so it follows the rounded view rotation rather than the fixed values set
            ' above.
            vec(0) = vec(2) * theViewAsMat(2)
            vec(1) = vec(2) * theViewAsMat(5)
            vec(2) = vec(2) * theViewAsMat(8)

            rc = femap.feAppMessage(1, "viewasx: " & vec(0))
            rc = femap.feAppMessage(1, "viewasy: " & vec(1))
            rc = femap.feAppMessage(1, "viewasz: " & vec(2))

            'Creating new stiffeners connected to the power axle.
            ys = 0
            xs = 0
            theTable = femap.feSet
            theSort = femap.feSort

            propid = feProp.Active
            rc = feProp.Get(propid)

            rc = femap.feAppMessage(1, "Property ID " & feProp.ID & "   " & feProp.title)

            If feProp.type <> 5 Then
                rc = femap.feAppMessageBox(0, "The active property type is not beam.")
                End
            End If

            selectCode = theTable.Select(7, True, "Select Nodes")
            ' A return of 2 ends the macro. Only a return of -1 lets the loop ask for nodes again.
            If selectCode = 2 Then End

            'Finding out direction of stiffeners
            n = theTable.count
            rc = theTable.Reset
            nodeID = theTable.next
            retCode = feNode.Get(nodeID)

            x1 = feNode.x
            y1 = feNode.y
            z1 = feNode.z

            nodeID = theTable.next
            retCode = feNode.Get(nodeID)

            x1 = Math.Abs(x1 - feNode.x)
            y1 = Math.Abs(y1 - feNode.y)
            z1 = Math.Abs(z1 - feNode.z)

            ' The largest absolute difference between the first two selected nodes picks the sort
            ' axis. For example, differences (5, 1, 0) set ys. On a tie such as (3, 3, 0), neither
            ' flag is set and the else branches are used.
            ys = x1 > y1 And x1 > z1
            xs = y1 > z1 And y1 > x1

            rc = theTable.Reset
            For i = 1 To n
                next1 = theTable.Next
                retCode = feNode.Get(next1)
                If ys Then
                    ' The first key is the coordinate along the chosen axis, so the sort orders
                    ' the nodes along it.
                    rc = theSort.AddReal(next1, feNode.x, feNode.y, feNode.z)
                ElseIf xs Then
                    rc = theSort.AddReal(next1, feNode.y, feNode.z, feNode.x)
                Else
                    rc = theSort.AddReal(next1, feNode.z, feNode.x, feNode.y)
                End If
            Next i

            n = theSort.count
            rc = theSort.Sort(True)
            rc = theSort.Reset

            next1 = theSort.Next

            If ys Then
                theAxisDirectionMat(0) = 0
                theAxisDirectionMat(1) = 1
                theAxisDirectionMat(2) = 0
            ElseIf xs Then
                theAxisDirectionMat(0) = 1
                theAxisDirectionMat(1) = 0
                theAxisDirectionMat(2) = 0
            Else
                theAxisDirectionMat(0) = 0
                theAxisDirectionMat(1) = 1
                theAxisDirectionMat(2) = 0
            End If

            theAxisDirectionMat(0) = vec(0)
            theAxisDirectionMat(1) = vec(1)
            theAxisDirectionMat(2) = vec(2)

            ' This creates n - 1 beams chaining the sorted nodes. A single node gives none.
            For i = 1 To n - 1
                next2 = theSort.Next

                ' The ID is taken again on each pass because every Put uses the previous empty ID.
                ElemID = feElem.NextEmptyID
                feElem.type = feProp.type
                feElem.topology = 0
                feElem.Node(0) = next1
                feElem.Node(1) = next2
                feElem.propID = propid
                feElem.orientID = 0
                feElem.orient(0) = theAxisDirectionMat(0)
                feElem.orient(1) = theAxisDirectionMat(1)
                feElem.orient(2) = theAxisDirectionMat(2)
                retCode = feElem.Put(ElemID)

                next1 = next2
            Next i
            'refresh the view
            rc = femap.feViewRegenerate(0)
        Loop

    End Sub

End Module
