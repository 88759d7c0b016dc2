''' <summary>
''' Snaps each of the active view's three rotation angles to the nearest multiple of 90 degrees,
''' then stores the view and regenerates the display.
''' </summary>
Module orthosnap

    Sub main()
        Dim App As Object
        App = GetObject(, "femap.model")
        Dim i As Integer, stat As Object, viewID As Integer
        Dim view As Object

        view = App.feView          'Set view object
        stat = App.feAppGetActiveView(viewID)
        stat = view.Get(viewID)

        For i = 0 To 2
            ' Strict less-than thresholds send boundaries upward, e.g. 45 becomes 90 and 100
            ' becomes 90.
            If view.rotation(i) < -135 Then
                view.rotation(i) = -180
            ElseIf view.rotation(i) < -45 Then
                view.rotation(i) = -90
            ElseIf view.rotation(i) < 45 Then
                view.rotation(i) = 0
            ElseIf view.rotation(i) < 135 Then
                view.rotation(i) = 90
            Else
                view.rotation(i) = 180
            End If
        Next
        ' Without Put, the rounded angles stay only in the local object.
        stat = view.Put(viewID)
        stat = App.Regenerate

    End Sub

End Module
