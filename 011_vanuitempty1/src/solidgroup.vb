''' <summary>
''' Asks the user to pick solids, then walks each picked solid to collect the IDs of its curves, its
''' surfaces and the points of those surfaces into three sets. The sets are then added to the group
''' whose ID comes from Info_ActiveID(24), that group is written back, and the active view is
''' regenerated and redrawn. The walk must finish before the sets are handed to the group, since the
''' group takes each set by its ID.
''' </summary>
Module solidgroup

    Sub main()
        Dim lastsolid As Long
        Dim femap As Object
        Dim vpt As Integer
        Dim fePointSet As Object
        Dim feCurveSet As Object
        Dim feSet As Object
        Dim feSurfSet As Object
        Dim feGroup As Object
        Dim feSolid As Object
        Dim feSurface As Object
        Dim feView As Object
        Dim solidindex As Long
        Dim solidid As Long
        Dim edgeids As Object
        Dim surfids As Object
        Dim ptids As Object
        Dim retval As Object
        Dim solidtype As Integer
        Dim edgecount As Integer
        Dim surfcount As Integer
        Dim ptcount As Integer
        Dim findsolid As Boolean
        Dim selecttitle As String
        Dim edgeindex As Integer
        Dim surfindex As Integer
        Dim ptindex As Integer

        femap = GetObject(, "femap.model")
        feSet = femap.feSet
        fePointSet = femap.feSet
        feCurveSet = femap.feSet
        feSurfSet = femap.feSet
        feGroup = femap.feGroup
        feSolid = femap.feSolid
        feSurface = femap.feSurface
        feView = femap.feView
        findsolid = True
        solidtype = 39
        selecttitle = "Selecteer Solids"
        ' Select fills feSet with the picked entities of type 39; a return of 2 ends the program
        ' before any set or group is touched.
        retval = feSet.Select(solidtype, findsolid, selecttitle)
        If retval = 2 Then
            End
        End If
        retval = feGroup.Get(femap.Info_ActiveID(24))
        lastsolid = feSet.count
        retval = feSet.Reset
        ' feSet is walked with Reset followed by Next, count times, so each picked solid ID is
        ' visited once.
        For solidindex = 1 To lastsolid
            solidid = feSet.Next
            retval = feSolid.Get(solidid)
            ' Cleared so the Curves call fills a new array and count for this solid; entries 0 to
            ' count minus 1 are then added.
            edgeids = Nothing
            retval = feSolid.Curves(2, edgecount, edgeids)
            For edgeindex = 0 To (edgecount - 1)
                retval = feCurveSet.Add(edgeids(edgeindex))
            Next edgeindex
            surfids = Nothing
            retval = feSolid.Surfaces(2, surfcount, surfids)
            For surfindex = 0 To (surfcount - 1)
                retval = feSurfSet.Add(surfids(surfindex))
                ' The surface is loaded so its Points call lists this surface's points, which are
                ' added the same way.
                retval = feSurface.Get(surfids(surfindex))
                ptids = Nothing
                retval = feSurface.Points(2, ptcount, ptids)
                For ptindex = 0 To (ptcount - 1)
                    retval = fePointSet.Add(ptids(ptindex))
                Next ptindex
                retval = feSurface.Reset
            Next surfindex
        Next solidindex
        retval = feSet.First
        ' The group is read again just before the three sets are added with SetAddOpt and stored
        ' with Put.
        retval = feGroup.Get(femap.Info_ActiveID(24))
        ' Each set is passed by its ID, so fePointSet, feCurveSet and feSurfSet must be separate sets.
        retval = feGroup.SetAddOpt(3, fePointSet.ID, 1)
        retval = feGroup.SetAddOpt(4, feCurveSet.ID, 1)
        retval = feGroup.SetAddOpt(5, feSurfSet.ID, 1)
        retval = feGroup.Put(femap.Info_ActiveID(24))
        ' The active view is fetched, put back, regenerated and redrawn after the group has been
        ' stored.
        retval = femap.feAppGetActiveView(vpt)
        retval = feView.Get(vpt)
        retval = feView.Put(vpt)
        retval = feView.Regenerate
        retval = feView.redraw
    End Sub

End Module
