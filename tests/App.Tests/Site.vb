Imports System.IO
Imports System.Net.Sockets

' The sites are started one at a time; each is a copy of the repository's site folder.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A copy of the built site, served by start.sh on a free port of 127.0.0.1 until disposed.
''' </summary>
Public Class Site
    Implements IDisposable

    ''' <summary>
    ''' Shared fields are computed once, when the class is first used, by walking up from the test
    ''' binaries to the folder holding start.sh.
    ''' </summary>
    Public Shared ReadOnly Repository As String = FindRepository()
    Public Shared ReadOnly Samples As String = Path.Combine(Repository, "samples")
    ''' <summary>
    ''' Folder and Run are sibling folders under one random temporary root, which Dispose deletes as
    ''' a whole.
    ''' </summary>
    Public ReadOnly Folder As String
    Public ReadOnly Run As String
    Public ReadOnly Port As Integer
    ''' <summary>
    ''' Replaced by each call to Start, and killed by Stop.
    ''' </summary>
    Private server As Process

    Public Sub New()
        ' A random folder name gives each Site its own copy, so files written by one test's site
        ' never reach another.
        Dim root As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Folder = Path.Combine(root, "site")
        Run = Path.Combine(root, "run")
        Dim original As String = Path.Combine(Repository, "site")
        For Each file As String In Directory.GetFiles(original, "*", SearchOption.AllDirectories)
            ' The path relative to the repository's site folder is appended to Folder, keeping the
            ' same layout in the copy.
            Dim copy As String = Folder & file.Substring(original.Length)
            ' Build output under obj is not copied; the check uses "/" separators, as on Unix.
            If Not copy.Contains("/obj/") Then
                Directory.CreateDirectory(Path.GetDirectoryName(copy))
                System.IO.File.Copy(file, copy)
            End If
        Next
        ' Binding to port 0 makes the system choose a free port, and the listener is stopped again
        ' so that start.sh can bind it.
        Dim listener As New TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Port = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
        Start()
    End Sub

    ''' <summary>Starts the servers and waits for both, before any request has reached the site.</summary>
    Public Sub Start()
        ' start.sh receives the port and the copied site folder, and RUN points it at the run
        ' folder, where the code below waits for fastcgi.sock.
        Dim info As New ProcessStartInfo("bash", Path.Combine(Repository, "start.sh") & " " & Port & " " & Folder)
        info.UseShellExecute = False
        info.EnvironmentVariables("RUN") = Run
        server = Process.Start(info)
        Dim waited As Integer = 0
        ' The site counts as started only when both the socket file exists and the port accepts
        ' connections; at 100 ms a try, it gives up after 601 tries, about a minute.
        Do Until System.IO.File.Exists(Path.Combine(Run, "fastcgi.sock")) AndAlso Listening()
            If waited > 600 Then Throw New TimeoutException("The site did not start.")
            Threading.Thread.Sleep(100)
            waited += 1
        Loop
    End Sub

    Private Function Listening() As Boolean
        Try
            ' A successful connection means something listens on the port; a refused one raises
            ' SocketException.
            Using client As New TcpClient("127.0.0.1", Port)
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function

    Public Sub [Stop]()
        ' kill sends its default signal to the bash process, and the run folder is then removed so
        ' that the next Start waits for a new fastcgi.sock instead of finding the old one.
        Process.Start("kill", server.Id.ToString()).WaitForExit()
        server.WaitForExit()
        Directory.Delete(Run, True)
    End Sub

    ''' <summary>
    ''' Resolves a name against the copied site folder, e.g. "User/Web.config".
    ''' </summary>
    Public Function File(ByVal name As String) As String
        Return Path.Combine(Folder, name)
    End Function

    ''' <summary>Stores the printers selected for the site in GeneralConfig.xml.</summary>
    Public Sub SelectPrinters(ByVal ParamArray names() As String)
        ' For example, names "A" and "B" give
        ' "<Selected_Printer>A</Selected_Printer><Selected_Printer>B</Selected_Printer>"; no names
        ' give an empty string.
        Dim selection As String = String.Concat(names.Select(Function(n) "<Selected_Printer>" & n & "</Selected_Printer>"))
        Dim config As String = System.IO.File.ReadAllText(File("GeneralConfig.xml"))
        ' The pattern matches either an empty element or a full one, whose greedy [\s\S]* runs to
        ' the last closing tag, and the whole match is replaced by the new list.
        config = Text.RegularExpressions.Regex.Replace(config, "<Selected_Printers( />|>[\s\S]*</Selected_Printers>)", "<Selected_Printers>" & selection & "</Selected_Printers>")
        System.IO.File.WriteAllText(File("GeneralConfig.xml"), config)
    End Sub

    Private Shared Function FindRepository() As String
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until System.IO.File.Exists(Path.Combine(folder, "start.sh"))
            ' The trailing slash is trimmed first, since GetDirectoryName of a path ending in "/"
            ' would return the same folder.
            folder = Path.GetDirectoryName(folder.TrimEnd("/"c))
        Loop
        Return folder
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        [Stop]()
        ' The parent of Folder is the random root, so the copied site and the run folder both go.
        Directory.Delete(Path.GetDirectoryName(Folder), True)
    End Sub

End Class
