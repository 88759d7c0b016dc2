''' <summary>
''' Attaches to a running FEMAP model, lets the user select elements and pick a direction, then
''' checks the selected elements' normals against that direction and redraws the active view.
''' </summary>
Module direction
    Sub main()
        Dim app As Object
        Dim [Set] As Object
        Dim sel As Object
        Dim vecLength As Double, vecBase As Object, vecDir As Object
        app = GetObject(, "femap.model")
        [Set] = app.feSet
        sel = [Set].Select(8, True, "Select Elements")
        ' A result of 2 ends the program before the vector pick.
        If sel = 2 Then
            End
        End If
        ' Both outputs are cleared, then the pick fills them by reference.
        vecBase = Nothing
        vecDir = Nothing
        sel = app.feVectorPick("Select desired direction.", True, vecLength, vecBase, vecDir)
        If sel = 2 Then
            End
        End If
        ' The set's ID ties this check to the elements chosen above.
        sel = app.feCheckElemNormal([Set].ID, 0, True, True, False, vecDir)
        sel = app.feViewRegenerate(app.Info_ActiveID(24))
    End Sub
End Module
