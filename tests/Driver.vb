''' <summary>
''' Runs the built UNOdriver.exe the way a user does, as "mono UNOdriver.exe WORD", in the test
''' output folder, and returns its exit code and the lines it printed.
''' </summary>
Module Driver
    Public Function Run(ByVal word As String, ByRef lines As String()) As Integer
        Dim info As New System.Diagnostics.ProcessStartInfo("mono", ("UNOdriver.exe " & word).Trim())
        info.WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.EnvironmentVariables("MONO_CONFIG") = System.IO.Path.Combine(info.WorkingDirectory, "mono-serial.config")
        Using p As System.Diagnostics.Process = System.Diagnostics.Process.Start(info)
            lines = p.StandardOutput.ReadToEnd().TrimEnd(ControlChars.Lf).Split(ControlChars.Lf)
            p.WaitForExit()
            Return p.ExitCode
        End Using
    End Function
End Module
