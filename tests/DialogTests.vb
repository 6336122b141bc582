' Starts the built program under Mono as its caller does, each run in a temporary HOME, and
' answers its dialog with xdotool on the X display that the test runs under.
Public Class DialogTests
    Implements IDisposable

    Private ReadOnly Work As String = Directory.CreateTempSubdirectory().FullName
    Private ReadOnly DataDir As String = Path.Combine(Work, ".config", "MD5 File Hasher")

    ' Writes the request (Nothing: none), starts the program, finds the dialog by its title
    ' (Nothing: none is expected), focuses it and sends it the xdotool commands in answer;
    ' returns comdlgf.dat, or Nothing when the program wrote none.
    Private Function Run(request As String, title As String, ParamArray answer As String()) As String
        If request IsNot Nothing Then
            Directory.CreateDirectory(DataDir)
            File.WriteAllText(Path.Combine(DataDir, "comdlgs.dat"), request)
        End If
        Dim start As New ProcessStartInfo("mono", Path.Combine(AppContext.BaseDirectory, "../../../../src/bin/Debug/net48/WindowsApplication1.exe")) With {.WorkingDirectory = Work}
        start.Environment("HOME") = Work
        start.Environment("XDG_CONFIG_HOME") = Path.Combine(Work, ".config")
        start.Environment("MONO_IOMAP") = "all"
        Using program = Process.Start(start)
            If title IsNot Nothing Then
                Dim xdotool = Process.Start("timeout", {"60", "xdotool", "search", "--sync", "--name", title, "sleep", "1", "windowfocus", "%1"}.Concat(answer))
                xdotool.WaitForExit()
            End If
            Dim ended = program.WaitForExit(60000)
            If Not ended Then program.Kill()
            Assert.True(ended, "The program did not end.")
        End Using
        Dim result = Path.Combine(DataDir, "comdlgf.dat")
        Return If(File.Exists(result), File.ReadAllText(result), Nothing)
    End Function

    <Fact>
    Public Sub OpenReturnsEachPickedFile()
        File.WriteAllText(Path.Combine(Work, "a.txt"), "")
        File.WriteAllText(Path.Combine(Work, "b.txt"), "")
        Dim result = Run("type = ""open""" & vbCrLf & "title = ""Pick files""" & vbCrLf & "filter = ""Text|*.txt""" & vbCrLf & "flags = ""1577472""" & vbCrLf,
                         "Pick files", "type", "--terminator", "END", """a.txt"" ""b.txt""", "END", "key", "Return")
        Assert.Equal(Path.Combine(Work, "a.txt") & vbCrLf & Path.Combine(Work, "b.txt") & vbCrLf & Environment.NewLine, result)
    End Sub

    <Fact>
    Public Sub SaveReturnsTheRequestedFile()
        Dim result = Run("type = ""save""" & vbCrLf & "title = ""Save as""" & vbCrLf & "filename = ""c.txt""" & vbCrLf,
                         "Save as", "key", "Return")
        Assert.Equal(Path.Combine(Work, "c.txt") & vbCrLf & Environment.NewLine, result)
    End Sub

    <Fact>
    Public Sub CancelUnknownTypeAndNoRequest()
        ' With no title the Open dialog is titled Öffnen; xdotool matches no letter beyond ASCII.
        Assert.Equal(Environment.NewLine, Run("type = ""open""" & vbCrLf, "ffnen", "key", "Escape"))
        Assert.Equal(Environment.NewLine, Run("type = ""print""" & vbCrLf, Nothing))
        File.Delete(Path.Combine(DataDir, "comdlgs.dat"))
        File.Delete(Path.Combine(DataDir, "comdlgf.dat"))
        Assert.Null(Run(Nothing, Nothing))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Work, True)
    End Sub
End Class
