' Makes the previous group active in a running FEMAP model, wrapping to the last group when the
' first is current, shows its number and title, then writes the view back and regenerates it.
Imports System.Math

Module prevgroup

    <STAThread()>
    Sub main()
        Dim App As Object
        App = GetObject(, "femap.model")
        Dim ActiveView As Integer
        Dim view1 As Object
        view1 = App.feView
        Dim group1 As Object
        group1 = App.feGroup
        Dim view1ID As Long
        Dim grn1, gr1, gr2 As Long
        Dim grid1 As Integer
        Dim res As Integer
        Dim op1, op2 As String
        ' ActiveView receives the view ID that is used to load the view now and to put it back at
        ' the end.
        view1ID = App.feAppGetActiveView(ActiveView)
        view1.Get(ActiveView)
        grn1 = App.Info_ActiveID(24)
        If grn1 = 0 Then
            res = App.feAppMessage(2, "There are no groups.")
            End
        End If
        grid1 = grn1
        group1.Get(grn1)
        grn1 = group1.prevID
        group1.Get(grn1)
        op1 = group1.title
        group1.First
        group1.Get(grn1)
        gr1 = group1.ID
        group1.Last
        gr2 = group1.ID
        op2 = group1.title
        ' In the wrap branch, gr2 and op2 come from the group object after Last was called.
        If grid1 = gr1 Then
            grn1 = gr2
            res = App.feAppMessage(2, "No lower group. The last group will be shown: " & grn1)
            res = App.feAppMessage(1, op2)
        Else
            res = App.feAppMessage(2, "The previous group is number " & grn1)
            res = App.feAppMessage(1, op1)
        End If
        App.Info_ActiveID(24) = grn1
        view1.Put(ActiveView)
        view1.Regenerate()
    End Sub

End Module
