Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Xunit

' Drives the built updater as a user does: started under Mono in a folder of its own, its windows found and answered with xdotool.
Public Class UpdaterTests
    ''' <summary>
    ''' Build output folder. NewFolder copies the updater from here, and the second test serves this
    ''' folder over HTTP, so the installed TOOL_ALL_IN_ONE.exe can be compared byte for byte with
    ''' the copy here.
    ''' </summary>
    Private Shared ReadOnly Built As String = AppContext.BaseDirectory

    <Fact>
    Public Sub RefusesAStartOfItsOwn()
        ' Started on its own, the updater must show a message box and keep running until Return
        ' dismisses it. It must also leave the folder exactly as it found it.
        Dim folder = NewFolder()
        Dim before = Directory.GetFiles(folder)
        Dim updater = Launch("mono", "UpdaterTOOLALLINONE.exe", folder)
        Try
            Dim message = WaitForWindow("^UpdaterTOOLALLINONE$")
            ' Ctrl+C on the message box copies its text to the clipboard, which xclip then reads
            ' back.
            Run("xdotool", "windowfocus --sync " & message & " key ctrl+c")
            ' The clipboard read is polled, not done once, because the copied text may not be
            ' there the moment xdotool returns.
            WaitUntil(Function() Run("xclip", "-o -selection clipboard").Contains("Updater is a TOOL ALL IN ONE component!!!"))
            Assert.False(updater.HasExited)
            Run("xdotool", "windowfocus --sync " & message & " key Return")
            Assert.True(updater.WaitForExit(30000))
        Finally
            If Not updater.HasExited Then updater.Kill()
        End Try
        ' Equal file lists show the updater neither created nor deleted anything in its folder.
        Assert.Equal(before, Directory.GetFiles(folder))
        Assert.Equal("old", File.ReadAllText(Path.Combine(folder, "TOOL_ALL_IN_ONE.exe")))
    End Sub

    <Fact>
    Public Sub UpdatesTheToolThenOkStartsIt()
        Dim folder = NewFolder()
        ' Only the file's presence matters here: it must survive a failed download and be gone
        ' after a successful install.
        File.WriteAllText(Path.Combine(folder, "Version.updater"), "")
        Dim port = FreePort()
        Dim config = Path.Combine(folder, "UpdaterTOOLALLINONE.exe.config")
        ' Each line's <value>…</value> span is replaced, pointing the download at a local server
        ' on the free port.
        File.WriteAllText(config, Regex.Replace(File.ReadAllText(config), "<value>.*</value>", "<value>http://127.0.0.1:" & port & "/TOOL_ALL_IN_ONE.exe</value>"))
        Dim server As Process = Nothing
        Dim updater As Process = Nothing
        Try
            ' No server yet: the download fails, and the old tool and Version.updater stay for the next start
            updater = Launch("mono", "UpdaterTOOLALLINONE.exe", folder)
            Run("xdotool", "windowfocus --sync " & WaitForWindow("^UpdaterTOOLALLINONE$") & " key Return")
            Assert.True(updater.WaitForExit(30000))
            Assert.Equal("old", File.ReadAllText(Path.Combine(folder, "TOOL_ALL_IN_ONE.exe")))
            Assert.True(File.Exists(Path.Combine(folder, "Version.updater")))
            ' Serves the Built folder, which holds the real TOOL_ALL_IN_ONE.exe, bound to loopback
            ' only.
            server = Launch("python3", "-m http.server " & port & " --bind 127.0.0.1 --directory """ & Built & """", folder)
            ' Without this wait the updater could start before the server listens and fail again,
            ' as in the first run.
            WaitUntil(Function() CanConnect(port))
            updater = Launch("mono", "UpdaterTOOLALLINONE.exe", folder)
            WaitForWindow("Updates have been installed")
            ' Run returns an empty string when no window matches, so this waits until the progress
            ' window has closed before the files are checked.
            WaitUntil(Function() Run("xdotool", "search --onlyvisible --name ""^Download and installation""") = "")
            Assert.Equal(File.ReadAllBytes(Path.Combine(Built, "TOOL_ALL_IN_ONE.exe")), File.ReadAllBytes(Path.Combine(folder, "TOOL_ALL_IN_ONE.exe")))
            Assert.False(File.Exists(Path.Combine(folder, "Version.updater")))
            ' OK on the window titled exactly Updater makes the updater start the tool. The
            ' .started file then appears in this folder because the tool appends to it in its
            ' working directory.
            Run("xdotool", "windowfocus --sync " & WaitForWindow("^Updater$") & " key Return")
            Assert.True(updater.WaitForExit(30000))
            WaitUntil(Function() File.Exists(Path.Combine(folder, "TOOL_ALL_IN_ONE.started")))
        Finally
            If updater IsNot Nothing AndAlso Not updater.HasExited Then updater.Kill()
            ' The server is killed unconditionally because it never exits on its own.
            If server IsNot Nothing Then server.Kill()
        End Try
    End Sub

    ' A folder as the tool leaves it: the built updater beside an old TOOL_ALL_IN_ONE.exe
    Private Shared Function NewFolder() As String
        Dim folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        ' Picks the updater executable and its .config, plus the System.*.dll libraries it runs
        ' with.
        For Each file In Directory.GetFiles(Built, "UpdaterTOOLALLINONE.exe*").Concat(Directory.GetFiles(Built, "System.*.dll"))
            IO.File.Copy(file, Path.Combine(folder, Path.GetFileName(file)))
        Next
        ' The content "old" lets the tests tell whether the tool was replaced.
        IO.File.WriteAllText(Path.Combine(folder, "TOOL_ALL_IN_ONE.exe"), "old")
        Return folder
    End Function

    Private Shared Function Launch(program As String, arguments As String, folder As String) As Process
        Dim info As New ProcessStartInfo(program, arguments) With {.WorkingDirectory = folder, .UseShellExecute = False}
        ' Makes Mono ignore case differences in file paths.
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Return Process.Start(info)
    End Function

    Private Shared Function Run(program As String, arguments As String) As String
        Dim info As New ProcessStartInfo(program, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using started = Process.Start(info)
            ' Reading all output before WaitForExit keeps a full pipe from blocking the child.
            ' Trimming turns "no result" into an empty string.
            Dim output = started.StandardOutput.ReadToEnd()
            started.WaitForExit()
            Return output.Trim()
        End Using
    End Function

    Private Shared Function WaitForWindow(name As String) As String
        Dim window = ""
        WaitUntil(Function()
                      window = Run("xdotool", "search --onlyvisible --name """ & name & """")
                      Return window <> ""
                  End Function)
        ' xdotool prints one window id per line; only the first is used.
        Return window.Split(ChrW(10))(0)
    End Function

    Private Shared Sub WaitUntil(condition As Func(Of Boolean))
        Dim deadline = Date.Now.AddSeconds(30)
        ' The condition is checked before the deadline, so it is tried every 200 ms for about 30
        ' seconds before a TimeoutException.
        Do Until condition()
            If Date.Now > deadline Then Throw New TimeoutException()
            Thread.Sleep(200)
        Loop
    End Sub

    Private Shared Function FreePort() As Integer
        ' Port 0 lets the system pick a free port. The listener is stopped right after reading it,
        ' so the HTTP server can bind that port.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    Private Shared Function CanConnect(port As Integer) As Boolean
        Try
            ' A completed connect means the server is listening, while a refused one raises
            ' SocketException; the Using block closes the test connection at once.
            Using client As New TcpClient("127.0.0.1", port)
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function
End Class
