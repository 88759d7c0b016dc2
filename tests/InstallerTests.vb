''' <summary>
''' Each test gets fresh random temp folders: a source folder holding an exe and a bmp for every
''' command, and an exe path. It then runs the installer ZalreDor.exe with FEMAP_EXEPATH set and
''' checks the copied files and the femtools toolbar in the model. Commands pairs each command name
''' with the base name of the files it runs.
''' </summary>
Public Class InstallerTests
    ' The installer's commands and the files they run, in its order.
    Shared ReadOnly Commands As String(,) = {
        {"orthosnap", "snaportho"}, {"direction", "direction"}, {"dircenter", "dircenter"}, {"solidgroup", "solidgroup"},
        {"nodemesher", "nodemesher"}, {"globalplatestresser", "platestress"}, {"misesbeam", "misesbeam"}, {"beamer", "beamer"},
        {"extrudenode", "nodeextrude"}, {"stiffener", "stiffener"}, {"modelboxcheck", "modelbox"}, {"nextgroup", "nextgroup"},
        {"previousgroup", "prevgroup"}, {"elementfix", "elemfix"}, {"platesizer", "platesizer"}, {"patompa", "patompa"}}
    ''' <summary>
    ''' A random folder for each test instance keeps the copies made by one test out of another.
    ''' </summary>
    ReadOnly Source As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    ''' <summary>
    ''' The trailing slash lets the target paths be built by plain string concatenation.
    ''' </summary>
    ReadOnly ExePath As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName & "/"

    ' The built tools and bitmaps; the four tools that no code here builds are stand-in files.
    Sub New()
        For i = 0 To 15
            For Each file In {Commands(i, 1) & ".exe", Commands(i, 1) & ".bmp"}
                Dim built = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, file)
                ' Where no built file exists, a file containing its own name is written, so all 32
                ' source files exist.
                If IO.File.Exists(built) Then IO.File.Copy(built, Path.Combine(Source, file)) Else IO.File.WriteAllText(Path.Combine(Source, file), file)
            Next
        Next
    End Sub

    <Fact>
    Sub InstallsTheToolsAndBuildsTheToolbar()
        Dim run As New Tool("ZalreDor.exe", "<model/>", folder:=Source, exePath:=ExePath)
        ' The second run uses the model written by the first, so a count of 16 buttons shows that
        ' installing again adds no duplicate buttons.
        run = New Tool("ZalreDor.exe", IO.File.ReadAllText(run.File), folder:=Source, exePath:=ExePath)
        Dim target = ExePath & "femtotools\"
        For Each file In Directory.GetFiles(Source)
            Assert.Equal(IO.File.ReadAllBytes(file), IO.File.ReadAllBytes(Path.Combine(ExePath, "femtotools", Path.GetFileName(file))))
        Next
        Assert.Equal(16, run.Model.SelectNodes("//toolbar[@name='femtools']/button").Count)
        For i = 0 To 15
            Dim button = "//button[@command='" & Commands(i, 0) & "']/@"
            Assert.Equal(target & Commands(i, 1) & ".exe", run.Value("//usercommand[@name='" & Commands(i, 0) & "']/@program"))
            Assert.Equal(target & Commands(i, 1) & ".bmp", run.Value(button & "bitmap"))
            Assert.Equal(Commands(i, 0), run.Value(button & "title"))
        Next
        Assert.Equal("Switches to next group.", run.Value("//button[@command='nextgroup']/@hint"))
        Assert.Equal("Switches to previous group.", run.Value("//button[@command='previousgroup']/@hint"))
    End Sub

    <Fact>
    Sub AMissingToolStopsTheInstallBeforeTheToolbar()
        ' Removing one tool must give a non-zero exit, an error naming beamer.exe, and an
        ' untouched model with the old toolbar still in it.
        IO.File.Delete(Path.Combine(Source, "beamer.exe"))
        Const Model = "<model><toolbar name=""femtools""><button id=""1"" command=""old""/></toolbar></model>"
        Dim run As New Tool("ZalreDor.exe", Model, folder:=Source, exePath:=ExePath)
        Assert.NotEqual(0, run.ExitCode)
        Assert.Contains("beamer.exe", run.Errors)
        Assert.True(run.Unchanged(Model))
    End Sub
End Class
