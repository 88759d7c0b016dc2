''' <summary>
''' Tests the tools that read and write output vectors: misesbeam for beam end stresses, patompa for
''' unit scaling, platesizer for plate vectors, and the corner vector library through cornerexample.
''' Numbers flattens a vector's id:value pairs, so {4.0, 185000, 5, -1} means entity 4 holds 185000
''' and entity 5 holds -1.
''' </summary>
Public Class OutputTests
    ' Beam 4 has a 0.1 x 0.2 rectangle, beam 5 no shape; vectors 3101 to 3203 hold the end forces.
    Const Beams = "<model><prop id=""1"" type=""5"" shape=""0.1 0.2""/><prop id=""2"" type=""5""/>" &
        "<elem id=""4"" type=""5"" propID=""1"" node=""1 2""/><elem id=""5"" type=""5"" propID=""2"" node=""2 3""/>" &
        "<out_case id=""1"" title=""static""><vector id=""3014"" category=""4"" values=""4:10.5 5:-3""/>" &
        "<vector id=""3101"" values=""4:1000 5:10""/><vector id=""3102"" values=""4:50""/><vector id=""3103"" values=""4:-20""/>" &
        "<vector id=""3201"" values=""4:1000""/><vector id=""3202"" values=""4:-10""/></out_case></model>"
    Const Plate = "<model><node id=""1"" x=""0"" y=""0"" z=""0""/><node id=""2"" x=""0.1"" y=""0"" z=""0""/>" &
        "<node id=""3"" x=""0.1"" y=""0.2"" z=""0""/><node id=""4"" x=""0"" y=""0.2"" z=""0""/>" &
        "<elem id=""1"" type=""17"" topology=""4"" propID=""1"" node=""1 2 3 4""/><elem id=""2"" type=""5"" propID=""2"" node=""1 2""/>" &
        "<prop id=""1"" type=""17"" matlID=""1"" pval0=""0.01""/><prop id=""2"" type=""5"" matlID=""1""/>" &
        "<matl id=""1"" mval0=""2.1e11"" mval6=""0.3"" mval49=""7850""/></model>"

    <Fact>
    Sub MisesbeamWritesEndStressesAndMarksBeamsWithoutShape()
        ' For beam 4, the area is 0.02, I1 = 0.1*0.2^3/12 ≈ 6.667e-5 and I2 ≈ 1.667e-5. End A
        ' gives 50000 + 75000 + 60000 = 185000 and end B gives 50000 + 15000 = 65000. Beam 5 has
        ' no shape and gets -1.
        Dim run As New Tool("misesbeam.exe", Beams, "1" & vbLf)
        ' End A: 1000/0.02 + 50*0.1/I1 + 20*0.05/I2 at the worst corner; end B: 1000/0.02 + 10*0.1/I1.
        Assert.Equal({4.0, 185000, 5, -1}, run.Numbers("//vector[@id=3001]/@values"))
        Assert.Equal({4.0, 65000, 5, -1}, run.Numbers("//vector[@id=3002]/@values"))
        Assert.Contains("There are 1 elements with no shape in the property", run.Lines())
    End Sub

    <Fact>
    Sub MisesbeamWithCancelOrNoOutputSetChangesNothing()
        Assert.True(New Tool("misesbeam.exe", Beams, vbLf).Unchanged(Beams))
        ' Output set 7 does not exist, so the tool reports it and writes nothing.
        Dim run As New Tool("misesbeam.exe", Beams, "7" & vbLf)
        Assert.Contains("No outputsets", run.Lines())
        Assert.True(run.Unchanged(Beams))
    End Sub

    <Fact>
    Sub PatompaScalesStressVectorsOnce()
        ' Only the category 4 vector is divided by 1e6, so 2500000 becomes 2.5, and the title
        ' gains [MPa]. A second run on the converted file must then skip the set.
        Dim run As New Tool("patompa.exe", "<model><out_case id=""1"" title=""static"">" &
            "<vector id=""1"" category=""1"" values=""1:0.5""/><vector id=""2"" category=""4"" values=""1:2500000 2:-1000000""/>" &
            "</out_case></model>", "1" & vbLf)
        Assert.Equal("1:0.5", run.Value("//vector[@id=1]/@values"))
        Assert.Equal("1:2.5 2:-1", run.Value("//vector[@id=2]/@values"))
        Assert.Equal("static [MPa]", run.Value("//out_case/@title"))
        Dim converted = IO.File.ReadAllText(run.File)
        run = New Tool("patompa.exe", converted, "1" & vbLf)
        Assert.Contains("Output Set  1 Was Skipped: Already Has [MPa] Suffix.", run.Lines())
        Assert.True(run.Unchanged(converted))
    End Sub

    <Fact>
    Sub PlatesizerWritesTheFiveVectorsForThePlates()
        Dim run As New Tool("platesizer.exe", Plate, "100" & vbLf)
        ' Each vector in output set 99999 holds one pair, for plate element 1; beam element 2 gets
        ' no entry.
        Dim vector = Function(id As Integer) run.Numbers("//out_case[@id=99999]/vector[@id=" & id & "]/@values")
        Assert.Equal({1.0, 0.01}, vector(1))
        Assert.Equal({1.0, 0.2}, vector(2))
        Assert.Equal({1.0, 0.19834}, vector(3))
        Assert.Equal({1.0, 1.00839}, vector(4))
        Assert.Equal({1.0, 98.34298}, vector(5))
        Assert.Equal("100", run.Value("//out_case/@value"))
    End Sub

    <Fact>
    Sub PlatesizerCancelWritesNoOutputSet()
        Assert.True(New Tool("platesizer.exe", Plate, vbLf).Unchanged(Plate))
    End Sub

    <Fact>
    Sub CornerLibraryRoundTripsAndFillsMissingCornersWithTheCentroid()
        ' The corner vectors sit at the vector ID plus 93200, 143200, 193200 and 243200. So source
        ' 100 reads 93300 to 243300, and target 200 writes up to 243400.
        Dim run As New Tool("cornerexample.exe", "<model><active out_case=""1""/><out_case id=""1"">" &
            "<vector id=""100"" values=""1:10 2:20 3:30""/><vector id=""93300"" values=""1:11 3:31""/>" &
            "<vector id=""143300"" values=""1:12 3:32""/><vector id=""193300"" values=""1:13 3:33""/>" &
            "<vector id=""243300"" values=""1:14 3:34""/></out_case></model>", "100" & vbLf & "200" & vbLf)
        ' Element 2 has no corner entries, so all four of its corners take its centroid value 20.
        ' The first two printed lines are skipped.
        Assert.Equal({"1: 10 11 12 13 14", "2: 20 20 20 20 20", "3: 30 31 32 33 34"}, run.Lines().Skip(2).Take(3))
        Assert.Equal("1:10 2:20 3:30", run.Value("//vector[@id=200]/@values"))
        Assert.Equal("1:14 2:20 3:34", run.Value("//vector[@id=243400]/@values"))
    End Sub
End Class
