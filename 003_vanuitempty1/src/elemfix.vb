''' <summary>
''' Attaches to a running FEMAP session, lets the user pick elements and checks each one for
''' repeated node IDs. Three-node elements (topology 2) with any two equal nodes are deleted.
''' Four-node elements (topology 4) whose first repeated pair is found are rewritten in place as
''' three-node elements and saved, then checked again and deleted if still degenerate. The active
''' view is regenerated at the end.
''' </summary>
Module elemfix
Sub main()
    Dim app As Object
    app = GetObject(, "femap.model")

    Dim iRetCode As Object
    Dim i, cnt As Long
    Dim myelem As Object
    Dim err As Object
    Dim eid As Long

    'get elemen selection
    Dim sel As Object
    sel = app.feSet
    iRetCode = sel.Select(8, True, "Selecteer Elementen")
    ' A return of 2 from the selection dialog is the cancel code, and it ends the macro at once.
    If iRetCode = 2 Then End
    iRetCode = sel.Reset()
    myelem = app.feElem

    'get count
    cnt = sel.Count
    ' Resets again so that the loop's Next calls start from the first selected ID.
    iRetCode = sel.Reset()

    ' Calls Next exactly once per selected element, driven by the count taken above.
    For i = 1 To cnt
        eid = sel.Next
        iRetCode = myelem.Get(eid)

        'steken zijn alle nodes onderling niet gelijk;
        If myelem.topology = 2 Then

            'eerste steek is gelijk
            If myelem.Node(0) = myelem.Node(1) Then
                ' The ID is negated, the FEMAP convention for naming one entity rather than a set
                ' ID.
                err = app.feDelete(8, eid * -1)
                err = app.feAppMessage(1, "element " & eid & " deleted")
            End If

            'tweede stek
            If myelem.Node(1) = myelem.Node(2) Then
                err = app.feDelete(8, eid * -1)
                err = app.feAppMessage(1, "element " & eid & " deleted")
            End If

            'derde stek
            If myelem.Node(0) = myelem.Node(2) Then
                err = app.feDelete(8, eid * -1)
                err = app.feAppMessage(1, "element " & eid & " deleted")
            End If
        End If

        ' triangle, alle knopen zijn onderling niet gelijk

        If myelem.topology = 4 Then

            ' ElseIf means only the first matching pair is collapsed. Example: nodes 5,5,7,9 shift
            ' to 5,7,9 with Node(3) cleared.
            If myelem.Node(0) = myelem.Node(1) Then

                err = app.feAppMessage(1, "01")
                myelem.topology = 2
                myelem.Node(1) = myelem.Node(2)
                myelem.Node(2) = myelem.Node(3)
                myelem.Node(3) = 0
                iRetCode = myelem.Put(eid)

            ElseIf myelem.Node(1) = myelem.Node(2) Then
                err = app.feAppMessage(1, "12")
                myelem.topology = 2
                myelem.Node(2) = myelem.Node(3)
                myelem.Node(3) = 0
                iRetCode = myelem.Put(eid)

            ElseIf myelem.Node(2) = myelem.Node(3) Then
                err = app.feAppMessage(1, "23")
                myelem.topology = 2
                myelem.Node(3) = 0
                iRetCode = myelem.Put(eid)

            ElseIf myelem.Node(3) = myelem.Node(0) Then
                err = app.feAppMessage(1, "30")
                myelem.topology = 2
                myelem.Node(3) = 0
                iRetCode = myelem.Put(eid)

            ElseIf myelem.Node(0) = myelem.Node(2) Then
                err = app.feAppMessage(1, "02")
                myelem.topology = 2
                myelem.Node(2) = myelem.Node(3)
                myelem.Node(3) = 0
                iRetCode = myelem.Put(eid)

            ElseIf myelem.Node(1) = myelem.Node(3) Then
                err = app.feAppMessage(1, "13")
                myelem.topology = 2
                myelem.Node(3) = 0
                iRetCode = myelem.Put(eid)

            End If

            'quad. alle knopen zijn onderling niet gelijk

            If myelem.topology = 2 Then
                If myelem.Node(0) = myelem.Node(1) Then
                    err = app.feDelete(8, eid * -1)
                    err = app.feAppMessage(1, "element " & eid & " deleted")
                End If

                If myelem.Node(1) = myelem.Node(2) Then
                    err = app.feDelete(8, eid * -1)
                    err = app.feAppMessage(1, "element " & eid & " deleted")
                End If

                If myelem.Node(0) = myelem.Node(2) Then
                    err = app.feDelete(8, eid * -1)
                    err = app.feAppMessage(1, "element " & eid & " deleted")
                End If

            End If
        End If

    Next i

    'refresh display
    err = app.feViewRegenerate(app.Info_ActiveID(24))
    err = app.feAppMessage(1, "finished")


End Sub
End Module
