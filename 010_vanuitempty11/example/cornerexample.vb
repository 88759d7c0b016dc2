' Example of the platestresscorner library: reads a vector with four corner vectors from the active output
' set (Getoutput), writes it as a new vector (CornerIni and Putoutput), reads that back and prints it.
Module cornerexample
    Sub main()
        Dim app As Object = GetObject(, "femap.model")
        Dim op As Object = app.feOutput
        Dim source, target As Double
        If app.feGetReal("Vector with corner values", 1, 99999999, source) = 2 Then End
        If app.feGetReal("New vector", 1, 99999999, target) = 2 Then End

        Dim count As Integer
        Dim ids() As Integer = Nothing
        Dim values(4)() As Double
        Getoutput(app, op, count, ids, values, source)
        CornerIni("Copy of vector " & source, target, app, op, app.Info_ActiveID(28))
        Putoutput(app, op, count, ids, values, target)
        Getoutput(app, op, count, ids, values, target)

        ' One line an element: its ID, the centroid value and the four corner values.
        For j = 0 To count - 1
            Console.WriteLine(ids(j) & ": " & String.Join(" ", values.Select(Function(v) v(j))))
        Next
    End Sub
End Module
