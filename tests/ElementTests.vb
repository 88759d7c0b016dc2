''' <summary>
''' Each test runs an element tool through Tool on a small XML model, answers its prompts on
''' standard input, and checks the model file and the printed lines afterwards. Plates feeds the
''' orientation and fix tests. Nodes, which has an active beam property and a view, feeds the
''' stiffener tests and the cancel theory.
''' </summary>
Public Class ElementTests
    ' Elements 1 (triangle) and 2 (quad) face +z, element 3 faces -z.
    Const Plates = "<model><node id=""1"" x=""0"" y=""0"" z=""0""/><node id=""2"" x=""1"" y=""0"" z=""0""/>" &
        "<node id=""3"" x=""0"" y=""1"" z=""0""/><node id=""4"" x=""1"" y=""1"" z=""0""/>" &
        "<elem id=""1"" type=""17"" topology=""2"" node=""1 2 3""/><elem id=""2"" type=""17"" topology=""4"" node=""1 2 4 3""/>" &
        "<elem id=""3"" type=""17"" topology=""2"" node=""1 3 2""/></model>"
    Const Nodes = "<model><active view=""1"" prop=""2""/><view id=""1"" rotation=""80 10 0""/>" &
        "<node id=""1"" x=""0"" y=""0"" z=""0""/><node id=""2"" x=""2"" y=""0"" z=""0""/><node id=""3"" x=""1"" y=""0"" z=""0""/>" &
        "<prop id=""1"" type=""17"" title=""plate""/><prop id=""2"" type=""5"" title=""beam""/></model>"

    <Fact>
    Sub DircenterFlipsElementsFacingTheCentre()
        ' The centre 0 0 10 lies on the +z side, so elements 1 and 2 face it and are reversed: the
        ' first node is kept and the rest are reversed, so 1 2 3 becomes 1 3 2 and 1 2 4 3 becomes
        ' 1 3 4 2. Element 3 faces away and keeps 1 3 2, which gives the count of 2.
        Dim run As New Tool("dircenter.exe", Plates, "1 2 3" & vbLf & "0 0 10" & vbLf)
        Assert.Equal("1 3 2", run.Value("//elem[@id=1]/@node"))
        Assert.Equal("1 3 4 2", run.Value("//elem[@id=2]/@node"))
        Assert.Equal("1 3 2", run.Value("//elem[@id=3]/@node"))
        Assert.Contains("2 Element(en) zijn omgedraaid.", run.Lines())
    End Sub

    <Fact>
    Sub DirectionTurnsAllElementsToThePickedDirection()
        ' Only element 3, which faces -z, is turned here, to 1 2 3, so all three end up facing +z,
        ' the 0 0 1 in the answer.
        Dim run As New Tool("direction.exe", Plates, "1 2 3" & vbLf & "5 5 5 0 0 1" & vbLf)
        Assert.Equal("1 2 3", run.Value("//elem[@id=1]/@node"))
        Assert.Equal("1 2 4 3", run.Value("//elem[@id=2]/@node"))
        Assert.Equal("1 2 3", run.Value("//elem[@id=3]/@node"))
    End Sub

    <Fact>
    Sub ElemfixTurnsQuadIntoTriangleAndDeletesDegenerateTriangle()
        ' Element 1 repeats node 5, so it drops to a triangle and its fourth node slot becomes 0.
        ' Element 2 repeats node 7 and is deleted. Element 3 has four distinct nodes and stays as
        ' it is.
        Dim run As New Tool("elemfix.exe", "<model><elem id=""1"" type=""17"" topology=""4"" node=""5 5 7 9""/>" &
            "<elem id=""2"" type=""17"" topology=""2"" node=""5 7 7""/><elem id=""3"" type=""17"" topology=""4"" node=""5 7 9 11""/></model>",
            "1 2 3" & vbLf)
        Assert.Equal("2", run.Value("//elem[@id=1]/@topology"))
        Assert.Equal({5.0, 7, 9, 0}, run.Numbers("//elem[@id=1]/@node"))
        Assert.Null(run.Value("//elem[@id=2]/@id"))
        Assert.Equal("5 7 9 11", run.Value("//elem[@id=3]/@node"))
        Assert.Contains("finished", run.Lines())
    End Sub

    <Fact>
    Sub StiffenerChainsBeamsAlongTheNodesUntilCancel()
        ' The empty second line cancels the next node selection, so only the one picked chain of
        ' three nodes gives beams, two of them.
        Dim run As New Tool("stiffener.exe", Nodes, "2 1 3" & vbLf & vbLf)
        Assert.Equal("1 3", run.Value("//elem[@id=1]/@node"))
        Assert.Equal("3 2", run.Value("//elem[@id=2]/@node"))
        Assert.Null(run.Value("//elem[@id=3]/@id"))
        Assert.Equal("2", run.Value("//elem[@id=2]/@propID"))
        Assert.Equal("5", run.Value("//elem[@id=2]/@type"))
        ' The view snaps to 90 0 0, whose outward direction is -y.
        Assert.Equal({0.0, -1, 0}, run.Numbers("//elem[@id=1]/@orient"))
        Assert.Equal(2, run.Lines().Count(Function(l) l = "Select Nodes"))
    End Sub

    <Fact>
    Sub StiffenerRefusesAnActivePropertyThatIsNoBeam()
        ' Making plate property 1 active must stop the tool before it writes any element.
        Dim run As New Tool("stiffener.exe", Nodes.Replace("prop=""2""", "prop=""1"""), "2 1 3" & vbLf)
        Assert.Contains("The active property type is not beam.", run.Lines())
        Assert.Null(run.Value("//elem"))
    End Sub

    <Theory>
    <InlineData("dircenter.exe")>
    <InlineData("direction.exe")>
    <InlineData("elemfix.exe")>
    <InlineData("stiffener.exe")>
    Sub CancelAtTheFirstSelectionChangesNothing(exe As String)
        ' A lone line feed cancels the first prompt; the file must stay exactly as written, with
        ' exit code 0.
        Dim run As New Tool(exe, Nodes, vbLf)
        Assert.True(run.Unchanged(Nodes))
        Assert.Equal(0, run.ExitCode)
    End Sub
End Class
