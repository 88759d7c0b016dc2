' Runs a built tool as a user does: under Mono, on a model file, with the answers on standard input.
Class Tool
    Shared ReadOnly Bin As String = AppDomain.CurrentDomain.BaseDirectory
    Public ReadOnly Output As String
    Public ReadOnly Errors As String
    Public ReadOnly ExitCode As Integer
    Public ReadOnly File As String = Path.GetTempFileName()
    Public ReadOnly Model As New XmlDocument()

    Sub New(exe As String, model As String, Optional answers As String = "", Optional folder As String = Nothing,
            Optional exePath As String = Nothing)
        IO.File.WriteAllText(File, model)
        Dim start As New Diagnostics.ProcessStartInfo("mono", """" & Path.Combine(Bin, exe) & """") With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True,
            .RedirectStandardError = True, .WorkingDirectory = If(folder, Bin)}
        start.EnvironmentVariables("FEMAP_MODEL") = File
        If exePath IsNot Nothing Then start.EnvironmentVariables("FEMAP_EXEPATH") = exePath
        Using run = Diagnostics.Process.Start(start)
            Dim errorText = run.StandardError.ReadToEndAsync()
            Try
                run.StandardInput.Write(answers)
                run.StandardInput.Close()
            Catch ended As IOException
            End Try
            Output = run.StandardOutput.ReadToEnd()
            Errors = errorText.Result
            run.WaitForExit()
            ExitCode = run.ExitCode
        End Using
        Me.Model.Load(File)
    End Sub

    ' The printed lines.
    Function Lines() As String()
        Return Output.Split({vbLf}, StringSplitOptions.None).Select(Function(l) l.TrimEnd(vbCr)).ToArray()
    End Function

    ' The attribute or text that the XPath names in the model file afterwards, Nothing where there is none.
    Function Value(xpath As String) As String
        Return Model.SelectSingleNode(xpath)?.Value
    End Function

    ' The numbers of a list, or of a vector's entity:value pairs, rounded to five decimals.
    Function Numbers(xpath As String) As Double()
        Return Value(xpath).Split({" "c, ":"c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(n) Math.Round(Double.Parse(n, Globalization.CultureInfo.InvariantCulture), 5)).ToArray()
    End Function

    Function Unchanged(model As String) As Boolean
        Return IO.File.ReadAllText(File) = model
    End Function
End Class
