Imports System.IO
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Text
Imports System.Text.RegularExpressions

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Debian's aiosmtpd on 127.0.0.1:25, where the services send their mail, storing it in a Maildir.
''' </summary>
Public Class MailServer
    Implements IDisposable
    Public ReadOnly Maildir As String = Path.Combine(Path.GetTempPath(), "job1-mail-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly server As Process

    Public Sub New()
        For Each sSub As String In {"cur", "new", "tmp"}
            Directory.CreateDirectory(Path.Combine(Maildir, sSub))
        Next
        If Listening() Then Throw New InvalidOperationException("Another server already listens on 127.0.0.1:25")
        server = Process.Start(New ProcessStartInfo("/usr/bin/python3", "-m aiosmtpd -n -l 127.0.0.1:25 -c aiosmtpd.handlers.Mailbox " & Maildir) With {.UseShellExecute = False})
        For nTry As Integer = 1 To 100
            If Listening() Then Return
            Threading.Thread.Sleep(100)
        Next
        Throw New InvalidOperationException("aiosmtpd did not start on 127.0.0.1:25")
    End Sub

    Private Shared Function Listening() As Boolean
        Try
            Using client As New TcpClient("127.0.0.1", 25)
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Recipient and decoded subject of each message received so far, oldest first.
    ''' </summary>
    Public Function Received() As List(Of KeyValuePair(Of String, String))
        Return Directory.GetFiles(Path.Combine(Maildir, "new")).OrderBy(Function(f) File.GetLastWriteTimeUtc(f)).Select(Function(f) File.ReadAllText(f)).Select(
            Function(m) New KeyValuePair(Of String, String)(Header(m, "X-RcptTo"), DecodeWords(Header(m, "Subject")))).ToList()
    End Function

    Public Function SubjectsTo(ByVal sAddress As String) As List(Of String)
        Return Received().Where(Function(m) m.Key = sAddress).Select(Function(m) m.Value).ToList()
    End Function

    Public Sub Clear()
        For Each sFile As String In Directory.GetFiles(Path.Combine(Maildir, "new"))
            File.Delete(sFile)
        Next
    End Sub

    Private Shared Function Header(ByVal sMessage As String, ByVal sName As String) As String
        Return Regex.Match(sMessage, "^" & sName & ": (.*(\r?\n[ \t].*)*)", RegexOptions.Multiline).Groups(1).Value.Trim()
    End Function

    ''' <summary>
    ''' Decodes the quoted-printable encoded words that Mono writes for a subject with non-ASCII text.
    ''' </summary>
    Private Shared Function DecodeWords(ByVal sHeader As String) As String
        Return Regex.Replace(Regex.Replace(sHeader, "\?=\s+=\?", "?==?"), "=\?([^?]+)\?[Qq]\?([^?]*)\?=",
            Function(w) Encoding.GetEncoding(w.Groups(1).Value).GetString(Encoding.GetEncoding(28591).GetBytes(
                Regex.Replace(w.Groups(2).Value.Replace("_", " "), "=([0-9A-Fa-f]{2})", Function(h) ChrW(Convert.ToInt32(h.Groups(1).Value, 16))))))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        server.Kill()
        server.WaitForExit()
    End Sub
End Class

<CollectionDefinition("Services")>
Public Class ServicesCollection
    Implements ICollectionFixture(Of MailServer)
End Class

''' <summary>
''' A working folder as mono-service gives a service: the config at the path the code names
''' (MONO_IOMAP=all), the event log under events/ and the watched services' pid files under
''' services/. It becomes the current folder.
''' </summary>
Public Class ServiceFolder
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "job1-svc-" & Guid.NewGuid().ToString("N"))
    Public Const CONFIGFOLDER As String = "c:/Program files/Common Files/Services"

    Public Sub New(ByVal sConfig As String)
        Directory.CreateDirectory(Path.Combine(Root, CONFIGFOLDER))
        Directory.CreateDirectory(Path.Combine(Root, "services"))
        Directory.CreateDirectory(Path.Combine(Root, "mon"))
        File.WriteAllText(Path.Combine(Root, CONFIGFOLDER, "Job1Service.cfg"), sConfig)
        Environment.CurrentDirectory = Root
        Environment.SetEnvironmentVariable("JOB1_SERVICES_DIR", Path.Combine(Root, "services"))
        Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" & Path.Combine(Root, "events"))
    End Sub

    ''' <summary>
    ''' A config with the given lines between the ID and IDEnd lines.
    ''' </summary>
    Public Shared Function Config(ByVal ParamArray sLines As String()) As String
        Return String.Join(vbLf, {"<ID>OBDANIA®--Job-1</ID>"}.Concat(sLines).Concat({"<IDEnd>OBDANIA®--Job-1</IDEnd>"})) & vbLf
    End Function

    ''' <summary>
    ''' The event numbers written so far, in order.
    ''' </summary>
    Public Function EventIds() As List(Of Integer)
        Dim sLogFolder As String = Path.Combine(Root, "events", "Application")
        If Not Directory.Exists(sLogFolder) Then Return New List(Of Integer)
        Return Directory.GetFiles(sLogFolder).OrderBy(Function(f) CInt(Path.GetFileNameWithoutExtension(f))).Select(
            Function(f) CInt(Regex.Match(File.ReadAllText(f), "InstanceID: (\d+)").Groups(1).Value)).ToList()
    End Function

    ''' <summary>
    ''' Starts a process standing for a running service and writes its pid file.
    ''' </summary>
    Public Function StartService(ByVal sName As String) As Process
        Dim p As Process = Process.Start(New ProcessStartInfo("sleep", "600") With {.UseShellExecute = False})
        File.WriteAllText(Path.Combine(Root, "services", sName & ".pid"), p.Id.ToString())
        Return p
    End Function

    Public Shared Sub EndService(ByVal p As Process)
        p.Kill()
        p.WaitForExit()
    End Sub

    ''' <summary>
    ''' Runs a service program under mono-service in a new folder with this config (none for
    ''' Nothing) until it ends by itself, and returns the events it wrote.
    ''' </summary>
    Public Shared Function EventsOfARunThatEnds(ByVal sExe As String, ByVal sConfig As String) As List(Of Integer)
        Dim folder As New ServiceFolder(If(sConfig, ""))
        If sConfig Is Nothing Then File.Delete(Path.Combine(folder.Root, CONFIGFOLDER, "Job1Service.cfg"))
        Dim psi As New ProcessStartInfo("mono-service", "--no-daemon -d:" & folder.Root & " -l:" & Path.Combine(folder.Root, "svc.lock") & " " & sExe) With {.UseShellExecute = False}
        Using p As Process = Process.Start(psi)
            If Not p.WaitForExit(60000) Then
                p.Kill()
                Throw New TimeoutException(sExe & " did not end")
            End If
        End Using
        Return folder.EventIds()
    End Function
End Class

''' <summary>
''' Calls the services' private members as their own timers and the service host do.
''' </summary>
Public Module Reflect
    Private Const ALL As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

    Public Function CallMember(ByVal target As Object, ByVal sName As String, ByVal ParamArray args As Object()) As Object
        Try
            Return target.GetType().GetMethod(sName, ALL).Invoke(target, args)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    Public Function FieldOf(ByVal target As Object, ByVal sName As String) As Object
        Return target.GetType().GetField(sName, ALL).GetValue(target)
    End Function

    Public Sub SetFieldOf(ByVal target As Object, ByVal sName As String, ByVal value As Object)
        target.GetType().GetField(sName, ALL).SetValue(target, value)
    End Sub

    ''' <summary>
    ''' Stops every timer of a service so that none fires during the other tests.
    ''' </summary>
    Public Sub StopTimers(ByVal service As Object)
        For Each f As FieldInfo In service.GetType().GetFields(ALL).Where(Function(x) x.FieldType Is GetType(Timers.Timer))
            Dim t As Timers.Timer = f.GetValue(service)
            If t IsNot Nothing Then t.Enabled = False
        Next
    End Sub
End Module
