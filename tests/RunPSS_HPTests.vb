''' <summary>
''' Starts the selection tool's stand-in from where RunPSS_HP looks on Linux: the first fixed folder
''' name, read out of src/PSSManager.vb, and that name followed by "\pss.exe", both plain names in
''' the current folder.
''' </summary>
Public Class RunPSS_HPTests
    ''' <summary>
    ''' Captures the first quoted "C:\Program Files\..." string in the copy of PSSManager.vb placed
    ''' beside the tests.
    ''' </summary>
    Private ReadOnly ToolFolder As String = Text.RegularExpressions.Regex.Match(File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "PSSManager.vb")), """(C:\\Program Files\\[^""]*)""").Groups(1).Value
    Private ReadOnly CommandFile As String = Path.Combine(AppContext.BaseDirectory, "cmd_HP.txt")

    Private Sub RunIn(ByVal folder As String)
        Dim started As String = Directory.GetCurrentDirectory()
        ' The tool paths are plain relative names, so the folder becomes the current directory and
        ' is restored in Finally for later tests.
        Directory.SetCurrentDirectory(folder)
        Try
            ' Deleting the file first keeps a copy left by an earlier run from passing the
            ' assertions.
            File.Delete(CommandFile)
            Call New PSSManager().RunPSS_HP("Project 1", "R-404A", True, 20, 120, False, -1, 5, "460", "3", "60", "2", True, 30000, False)
        Finally
            Directory.SetCurrentDirectory(started)
        End Try
    End Sub

    <Fact>
    Public Sub StartsTheToolWithTheJoinedInputs()
        Dim folder As String = Directory.CreateTempSubdirectory("pss").FullName
        Directory.CreateDirectory(Path.Combine(folder, ToolFolder))
        ' On Linux the backslash is part of a single file name, not a folder separator.
        File.Copy(Path.Combine(AppContext.BaseDirectory, "pss.exe"), Path.Combine(folder, ToolFolder & "\pss.exe"))
        File.SetUnixFileMode(Path.Combine(folder, ToolFolder & "\pss.exe"), UnixFileMode.UserRead Or UnixFileMode.UserExecute)
        RunIn(folder)
        ' The 15 arguments are joined with "|", followed by "0|LiqTemp|50".
        Dim expected As String = "Project 1|R-404A|True|20|120|False|-1|5|460|3|60|2|True|30000|False|0|LiqTemp|50"
        Assert.Equal(expected, File.ReadAllText(CommandFile))
        Dim received As String = Path.Combine(folder, ToolFolder, "cmd_line.txt")
        Dim waited As Integer = 0
        ' Polls every 100 ms, giving up after about 10 seconds, until the started tool has written
        ' a non-empty cmd_line.txt.
        Do Until File.Exists(received) AndAlso File.ReadAllText(received) <> "" OrElse waited > 100
            Threading.Thread.Sleep(100)
            waited += 1
        Loop
        Assert.Equal(expected, File.ReadAllText(received))
    End Sub

    <Fact>
    Public Sub ClosesARunningCopyOfTheTool()
        Dim folder As String = Directory.CreateTempSubdirectory("pss").FullName
        ' The copy of sleep is named "pss" so that its process carries the tool's name, and
        ' exiting within 5 of its 30 seconds shows it was closed.
        File.Copy("/bin/sleep", Path.Combine(folder, "pss"))
        Dim running As Process = Process.Start(Path.Combine(folder, "pss"), "30")
        RunIn(folder)
        Assert.True(running.WaitForExit(5000))
    End Sub

    <Fact>
    Public Sub WritesNothingWithoutTheToolFolder()
        RunIn(Directory.CreateTempSubdirectory("pss").FullName)
        Assert.False(File.Exists(CommandFile))
    End Sub
End Class
