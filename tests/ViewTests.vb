''' <summary>
''' Checks that modelbox prints the extreme coordinates and compares them with a +/- 500 box widened
''' by the model's scale. Also checks that snaportho rounds the active view's angles to multiples of
''' 90.
''' </summary>
Public Class ModelboxTests
    Const Outside = "<model scale=""1""><node id=""1"" x=""-600"" y=""0"" z=""0""/><node id=""2"" x=""10"" y=""20"" z=""501""/></model>"

    <Fact>
    Sub ModelPastTheBoxIsReportedOutside()
        Dim run As New Tool("modelbox.exe", Outside)
        Assert.Contains("Minimum x coordinate:  -600", run.Lines())
        Assert.Contains("Maximum z coordinate:  501", run.Lines())
        Assert.Contains("The model is outside +/- 500 borders!!!", run.Lines())
    End Sub

    <Fact>
    Sub ScaleWidensTheBox()
        ' With scale 2 the box becomes +/- 1000, so the extent of -600 to 501 now fits inside.
        Dim run As New Tool("modelbox.exe", Outside.Replace("scale=""1""", "scale=""2"""))
        Assert.Contains("The model is inside +/- 1000 borders.", run.Lines())
    End Sub
End Class

Public Class SnaporthoTests
    <Fact>
    Sub AnglesSnapToNearestMultipleOf90()
        ' Each angle goes to its nearest multiple of 90: 100 to 90, -140 to -180 (40 away rather
        ' than 50), and 44 to 0.
        Dim run As New Tool("snaportho.exe", "<model><active view=""3""/><view id=""3"" rotation=""100 -140 44""/></model>")
        Assert.Equal({90.0, -180, 0}, run.Numbers("/model/view[@id=3]/@rotation"))
    End Sub
End Class
