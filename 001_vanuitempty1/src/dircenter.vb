''' <summary>
''' Asks the user to pick elements and a centre point in the running FEMAP model, then handles each
''' selected element whose topology is 2 or 4. For each one it takes the normal from the cross
''' product of edges node0→node1 and node0→node2. When that normal points towards the centre, it
''' swaps two node references and writes the element back. Finally it reports how many elements were
''' flipped and regenerates the view.
''' </summary>
Module dircenter
    Sub main()
 Dim model As Object
    Dim set1 As Object
    model = GetObject(, "femap.model")

        set1 = model.feSet
        ' Get the selected Elements in the set
        Dim s As Object
        'Elementen selecteren
        s = set1.Select(8, True, "Selecteer Elementen")
        ' End stops the whole program, so a cancel here leaves every element untouched.
        If s = 2 Then End 'bij drukken op alt+f4

        Dim vec(2) As Double
        Dim center As Object
        center = Nothing
            ' The centre is read later as center(0..2), so this pick must succeed before the loop
            ' runs.
            s = model.fecoordpick("Selecteer Middelpunt", center)
            If s = 2 Then End

        s = set1.Reset
        Dim elem As Object
        Dim node As Object
        elem = model.feElem
        node = model.feNode
        Dim rc As Object
        Dim nel As Integer
        nel = set1.count
        Dim x(3) As Double
        Dim y(3) As Double
        Dim z(3) As Double

        'Tellen aant gespiegede elements
        Dim cnt1 As Integer
        cnt1 = 0

        Dim i As Long
        Dim id1 As Integer
        Dim nodeId As Integer
        Dim temp1 As Long
        Dim a1, b1, c1, a2, b2, c2, a3, b3, c3 As Double

        'Node positie van de 4 nodes
        s = set1.Reset
        For i = 1 To nel
            ' If Get does not set the topology, it stays 0 and the element is skipped instead of
            ' inheriting the previous element's value.
            elem.topology = 0
            id1 = set1.Next
            rc = elem.Get(id1)
            If elem.topology = 2 Or elem.topology = 4 Then 'element moet een tetraeder zijn
                ' Only the first four nodes are read, and s is reused here as the index.
                For s = 0 To 3
                    nodeId = elem.node(s)
                    rc = node.Get(nodeId)
                    x(s) = node.x
                    y(s) = node.y
                    z(s) = node.z

                Next s
                'vectoren
                a1 = x(1) - x(0)
                a2 = y(1) - y(0)
                a3 = z(1) - z(0)

                b1 = x(2) - x(0)
                b2 = y(2) - y(0)
                b3 = z(2) - z(0)
                'vector c = uitwendig produkt
                c1 = (a2 * b3) - (a3 * b2)
                c2 = (a3 * b1) - (a1 * b3)
                c3 = (a1 * b2) - (a2 * b1)
                'testen of element omgekeerd moet worden

                vec(0) = x(0) - center(0)
                vec(1) = y(0) - center(1)
                vec(2) = z(0) - center(2)
                Dim flip As Boolean
                ' With c=(0,0,1), centre at the origin and node0 at (0,0,-1), the dot product is
                ' -1, so the normal faces the centre and the element is flipped.
                flip = (c1 * vec(0)) + (c2 * vec(1)) + (c3 * vec(2)) < 0

                If flip = True Then 'checken of de hoek goed is
                    'punten omwisselen
                    cnt1 = cnt1 + 1 'aantal omgedraaide elements tellen
                    If elem.topology = 2 Then
                        temp1 = elem.Node(1)
                        elem.Node(1) = elem.Node(2)
                        elem.Node(2) = temp1

                    ElseIf elem.topology = 4 Then
                        temp1 = elem.Node(1)
                        elem.Node(1) = elem.Node(3)
                        elem.Node(3) = temp1

                    End If
                End If
                ' Put runs for every matching element, including ones that were not flipped.
                rc = elem.Put(id1)
            End If
        Next i
        s = model.feappmessage(1, cnt1 & " Element(en) zijn omgedraaid.")
        s = model.feViewRegenerate(model.Info_ActiveID(24))

    End Sub
End Module
