' Sets up, reads and writes plate stress output in which each centroid vector has four corner
' vectors whose IDs are derived from its own. CornerIni creates these vectors, Getoutput reads
' centroid values and lines each corner's values up with the centroid element list, and Putoutput
' writes arrays back. Each routine picks the active vector with op.Get or by setting op.id before
' reading or storing.
Imports femap

Public Module platestresscorner


    Public Sub CornerIni(ByVal VecTitle, ByVal VecID, app, op, Outid)
        Dim rc As Long
        Dim id(4) As Long

        op.id = VecID
        op.title = VecTitle

        For i = 1 To 4
            ' Corner vector IDs are offset from the centroid ID, so VecID 1000 gives 94200,
            ' 144200, 194200 and 244200; Getoutput uses the same formula to find them.
            id(i) = VecID + 43200 + i * 50000
        Next

        ' output results
        rc = op.InitElemWithCorner(Outid, VecID, id(1), id(2), id(3), id(4), 0, 0, 0, 0, VecTitle, 4, False)
        rc = op.put(VecID)

        ' output results
        For i = 1 To 4
            rc = op.InitScalarAtElem(Outid, VecID + 43200 + i * 50000, VecTitle & " C" & i, 4, False)
        Next

        Return
    End Sub


    Public Function Getoutput(ByVal app As model, ByVal op As Output, ByRef listcount As Integer, ByRef ID() As Integer, ByRef Sig()() As Double, ByRef VecId As Long)

        op.Get(VecId)

        Erase ID

        Dim TypeCode As Long, j As Long, FirstIndex As Long, MatchIndex As Long, ObjCount As Long
        Dim ObjID
        Dim Keyout
        Dim R

        ObjID = Nothing
        Keyout = Nothing
        R = Nothing

        TypeCode = op.GetOutputList(listcount, ID, R)

        ' Sig(0) holds the centroid values in the order of ID, and corner rows fall back to these
        ' values.
        Sig(0) = R

        For i = 1 To 4
            op.Get(VecId + 43200 + i * 50000)
            Keyout = Nothing
            ObjID = Nothing
            TypeCode = op.GetOutputList(ObjCount, ObjID, Keyout)
            ReDim Sig(i)(listcount - 1)

            FirstIndex = 0

            ' FirstIndex counts centroid elements missing from this corner's list so far, so ObjID
            ' is read at j - FirstIndex. With ID 5,6,7 and corner IDs 5,7, element 6 takes its
            ' centroid value and element 7 matches ObjID(1).
            For j = 0 To listcount - 1
                If j - FirstIndex <= ObjCount - 1 Then
                    If ID(j) = ObjID(j - FirstIndex) Then
                        MatchIndex = j - FirstIndex
                        Sig(i)(j) = Keyout(MatchIndex)
                    Else
                        Sig(i)(j) = Sig(0)(j)
                        FirstIndex = FirstIndex + 1
                    End If
                Else
                    Sig(i)(j) = Sig(0)(j)
                    FirstIndex = FirstIndex + 1
                End If

            Next

        Next

    End Function


    Public Sub Putoutput(ByVal app, ByVal op, ByVal listcount, ByVal ID, ByRef Matrix, ByRef OutPutID)

        Dim ids(8)
        Dim VecId, Set1, Corner, Corner2, Corner3, Corner4, Corner5, Corner6, Corner7
        Dim ResultCode As Integer, i As Integer

        Dim j


        VecId = Matrix(0)
        Set1 = Matrix(1)
        Corner = Matrix(2)
        Corner2 = Matrix(3)
        Corner3 = Matrix(4)
        Corner4 = Matrix(1)
        Corner5 = Matrix(1)
        Corner6 = Matrix(1)
        Corner7 = Matrix(1)

        ' Loading OutPutID first makes the put below store the written values under that vector.
        op.get(OutPutID)

        For i = 1 To 4
            For j = 1 To listcount
            Next
        Next

        ResultCode = op.PutElemWithCorner(listcount, 4, ID, VecId, Set1, Corner, Corner2, Corner3, Corner4, Corner5, Corner6, Corner7)
        op.put(OutPutID)
    End Sub


End Module
