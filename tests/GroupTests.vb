''' <summary>
''' Tests the group tools: nextgroup and prevgroup step the active group and wrap at the ends, and
''' solidgroup adds a solid's geometry to the active group. From sets which group is active in the
''' three-group model.
''' </summary>
Public Class GroupTests
    Const Groups = "<model><active view=""1"" group=""1""/><view id=""1""/>" &
        "<group id=""1"" title=""one""/><group id=""2"" title=""two""/><group id=""3"" title=""three""/></model>"

    Shared Function From(active As Integer) As String
        ' The pattern group="1" appears only in the active element, because the group elements use
        ' id, so only the active group changes.
        Return Groups.Replace("group=""1""", "group=""" & active & """")
    End Function

    <Fact>
    Sub NextgroupStepsOnAndWrapsToTheFirst()
        Dim run As New Tool("nextgroup.exe", From(1))
        Assert.Equal("2", run.Value("//active/@group"))
        Assert.Equal({"The next group  is number 2", "two"}, run.Lines().Take(2))
        ' Group 3 is the highest, so nextgroup wraps to group 1.
        run = New Tool("nextgroup.exe", From(3))
        Assert.Equal("1", run.Value("//active/@group"))
        Assert.StartsWith("No higher group. ", run.Output)
    End Sub

    <Fact>
    Sub PrevgroupStepsBackAndWrapsToTheLast()
        Assert.Equal("1", New Tool("prevgroup.exe", From(2)).Value("//active/@group"))
        Dim run As New Tool("prevgroup.exe", From(1))
        Assert.Equal("3", run.Value("//active/@group"))
        Assert.Equal({"No lower group. The last group will be shown: 3", "three"}, run.Lines().Take(2))
    End Sub

    <Theory>
    <InlineData("nextgroup.exe")>
    <InlineData("prevgroup.exe")>
    Sub NoGroupsLeavesTheActiveGroup(exe As String)
        ' With no group elements, the tools must print a message and leave the file as it was.
        Const Empty = "<model><active view=""1""/><view id=""1""/></model>"
        Dim run As New Tool(exe, Empty)
        Assert.Contains("There are no groups.", run.Lines())
        Assert.True(run.Unchanged(Empty))
    End Sub

    <Fact>
    Sub SolidgroupAddsTheSolidsGeometryToTheActiveGroup()
        Dim run As New Tool("solidgroup.exe", "<model><active view=""1"" group=""1""/><view id=""1""/>" &
            "<group id=""1"" title=""mine"" point=""9""/><solid id=""1"" curve=""1 2"" surface=""1 2""/>" &
            "<solid id=""2"" curve=""3"" surface=""3""/><surface id=""1"" point=""1 2""/><surface id=""2"" point=""2 4""/>" &
            "<surface id=""3"" point=""5""/></model>", "1" & vbLf)
        ' Solid 1 brings curves 1 2 and surfaces 1 2. Their points 1 2 and 2 4 join the group's
        ' point 9 as 1 2 4 9, each listed once. Solid 2 adds nothing.
        Assert.Equal("1 2", run.Value("//group/@curve"))
        Assert.Equal("1 2", run.Value("//group/@surface"))
        Assert.Equal("1 2 4 9", run.Value("//group/@point"))
    End Sub
End Class
