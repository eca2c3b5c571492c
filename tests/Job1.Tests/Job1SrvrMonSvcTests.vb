Imports System.IO

''' <summary>
''' Job1SrvrMonSvc scanning the status files in mon/ of a working folder of its own, its timers'
''' handlers called rather than waited for, its mail sent to aiosmtpd.
''' </summary>
<Collection("Services")>
Public Class Job1SrvrMonSvcTests
    Implements IDisposable
    ''' <summary>
    ''' One MailServer serves every test in the "Services" collection, so messages from earlier
    ''' tests stay in its Maildir until Clear is called.
    ''' </summary>
    Private ReadOnly mail As MailServer
    Private folder As ServiceFolder
    Private service As Job1SrvrMonSvc.Job1SrvrMonSvc
    ''' <summary>
    ''' The tests send alerts to the EMA and EMA2 addresses and escalations to EMMA. The expected
    ''' 2-minute startup timer and 30-minute escalation timer line up with SDL 2 and EI 30.
    ''' </summary>
    Private Shared ReadOnly GOODCONFIG As String = ServiceFolder.Config("<L0-45>Wca</L0-45>", "<MN>MONITOR</MN>",
        "<EMA>admin1@localhost</EMA>", "<EMA2>admin2@localhost</EMA2>", "<EMMA>boss@localhost</EMMA>", "<EFA>job1@localhost</EFA>",
        "<EIP>127.0.0.1</EIP>", "<EI>30</EI>", "<SDL>2</SDL>", "<TI>30</TI>", "<OPF>mon\status.txt</OPF>")
    ''' <summary>
    ''' Alert and clear mails go to both admins. Escalation mails go to the EMMA address and to the
    ''' admins.
    ''' </summary>
    Private Const ALERT As String = "OBDANIA® JOB-1 Srvr Mon Svc Err On SERVER-A"
    Private Const ESCALATION As String = "OBDANIA® JOB-1 Srvr Mon Svc ESCALATION! Monitoring services has reported a problem on SERVER-A"
    Private Const CLEARED As String = "OBDANIA® JOB-1 Srvr Mon Svc Err Cleared On SERVER-A"

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own folder and service. The
    ''' folder must exist before SetupService runs, because it sets the current directory and the
    ''' event-log variable that the service uses.
    ''' </summary>
    Public Sub New(ByVal mailServer As MailServer)
        mail = mailServer
        ' This empties the shared mailbox so SubjectsTo only sees this test's mail.
        mail.Clear()
        folder = New ServiceFolder(GOODCONFIG)
        service = New Job1SrvrMonSvc.Job1SrvrMonSvc()
        service.SetupService()
    End Sub

    ''' <summary>
    ''' Writes a server's status file as Job1Service does, last reported at the given time.
    ''' </summary>
    Private Sub Report(ByVal sServer As String, ByVal dWhen As DateTime, Optional ByVal nInterval As Integer = 30)
        ' Date and time parts are written unpadded; for example, 9:05:07 becomes <TOD>9:5:7</TOD>.
        ' The trailing empty string ends the file with a CRLF. The tests treat TI as seconds: with
        ' the default 30, a report 3 minutes old is past three intervals (90 s).
        File.WriteAllText(Path.Combine(folder.Root, "mon", sServer & ".txt"), String.Join(vbCrLf, "<ID>OBDANIA®--Job-1</ID>",
            "<MN>" & sServer & "</MN>", "<DA>" & dWhen.Month & "/" & dWhen.Day & "/" & dWhen.Year & "</DA>",
            "<TOD>" & dWhen.Hour & ":" & dWhen.Minute & ":" & dWhen.Second & "</TOD>", "<TI>" & nInterval & "</TI>", "<0>Spooler = 1</0>", "<IDEnd>OBDANIA®--Job-1</IDEnd>", ""))
    End Sub

    ''' <summary>
    ''' This calls the scan timer's handler directly with no sender or arguments, instead of waiting
    ''' the minute for it to fire.
    ''' </summary>
    Private Sub Scan()
        CallMember(service, "myAtimer_Elapsed", Nothing, Nothing)
    End Sub

    Private Sub Escalate()
        CallMember(service, "myDtimer_Elapsed", Nothing, Nothing)
    End Sub

    <Fact>
    Public Sub StartLoadsTheConfigAndScanningBeginsAfterTheStartupDelay()
        ' Setup alone has logged exactly one event so far.
        Assert.Equal({70}, folder.EventIds())
        Assert.Equal(2 * 60 * 1000.0, CType(FieldOf(service, "_MyCTimer"), Timers.Timer).Interval)
        Assert.Equal(30 * 60 * 1000.0, CType(FieldOf(service, "_MyDTimer"), Timers.Timer).Interval)
        Assert.Equal(60 * 1000.0, CType(FieldOf(service, "_MyATimer"), Timers.Timer).Interval)
        Assert.True(CType(FieldOf(service, "_MyCTimer"), Timers.Timer).Enabled)
        ' Firing the startup timer by hand logs 233 and switches scanning on.
        CallMember(service, "myCtimer_Elapsed", Nothing, Nothing)
        Assert.Equal(233, folder.EventIds().Last())
        Assert.True(CType(FieldOf(service, "_MyATimer"), Timers.Timer).Enabled)
        ' Each scan turns the timer back on itself, so a slow scan is not overlapped by the next.
        Assert.False(CType(FieldOf(service, "_MyATimer"), Timers.Timer).AutoReset)
        ' Without EI the service still starts, and escalates after 30 minutes.
        StopTimers(service)
        ' The old service's timers were stopped first so they cannot fire into the new folder,
        ' which now becomes the current directory.
        folder = New ServiceFolder(GOODCONFIG.Replace("<EI>30</EI>", ""))
        service = New Job1SrvrMonSvc.Job1SrvrMonSvc()
        service.SetupService()
        Assert.Equal(30 * 60 * 1000.0, CType(FieldOf(service, "_MyDTimer"), Timers.Timer).Interval)
    End Sub

    <Fact>
    Public Sub ServerSilentForThreeIntervalsIsReportedOnce()
        ' SERVER-B's fresh report must raise nothing. The second scan must not repeat SERVER-A's
        ' alert, and nothing reaches EMMA before an escalation tick.
        Report("SERVER-A", Now.AddMinutes(-3))
        Report("SERVER-B", Now)
        Scan()
        Scan()
        Assert.Equal({ALERT}, mail.SubjectsTo("admin1@localhost"))
        Assert.Equal({ALERT}, mail.SubjectsTo("admin2@localhost"))
        Assert.Empty(mail.SubjectsTo("boss@localhost"))
    End Sub

    <Fact>
    Public Sub ServerSilentSinceAnEarlierDayIsReported()
        ' This report's time of day is 5 minutes after now, so only its date shows that it is
        ' overdue.
        Report("SERVER-A", Now.AddDays(-1).AddMinutes(5))
        Scan()
        Assert.Equal({ALERT}, mail.SubjectsTo("admin1@localhost"))
    End Sub

    <Fact>
    Public Sub DeadlinePastTheYearsEndCarriesIntoJanuary()
        ' The deadline is 23:00 plus 3 × 3600 s, which is 02:00 on the first of January. The day,
        ' month and year must all roll over for the report to count as late.
        Report("SERVER-A", New DateTime(Today.Year - 1, 12, 31, 23, 0, 0), 3600)
        Scan()
        Assert.Equal({ALERT}, mail.SubjectsTo("admin1@localhost"))
    End Sub

    <Fact>
    Public Sub EscalationTickMailsTheEscalationContactsAndAdminsOnce()
        Report("SERVER-A", Now.AddMinutes(-3))
        Scan()
        Escalate()
        ' A second escalation tick for the same trouble sends nothing more.
        Escalate()
        Assert.Equal({ESCALATION}, mail.SubjectsTo("boss@localhost"))
        Assert.Equal({ALERT, ESCALATION}, mail.SubjectsTo("admin1@localhost"))
    End Sub

    <Fact>
    Public Sub FreshReportClearsTheTroubleAndTellsEscalationContactsOnlyIfEscalated()
        ' Clearing before any escalation tick tells only the admins.
        Report("SERVER-A", Now.AddMinutes(-3))
        Scan()
        Report("SERVER-A", Now)
        Scan()
        Assert.Equal({ALERT, CLEARED}, mail.SubjectsTo("admin1@localhost"))
        Assert.Empty(mail.SubjectsTo("boss@localhost"))
        Report("SERVER-A", Now.AddMinutes(-3))
        Scan()
        ' Once escalated, clearing also mails EMMA under its own subject. The extra scan after the
        ' clear sends nothing.
        Escalate()
        Report("SERVER-A", Now)
        Scan()
        Scan()
        Assert.Equal({ALERT, CLEARED, ALERT, ESCALATION, CLEARED}, mail.SubjectsTo("admin1@localhost"))
        Assert.Equal({ESCALATION, "OBDANIA® JOB-1 Server Monitoring Service -- Trouble has cleared on SERVER-A"}, mail.SubjectsTo("boss@localhost"))
        ' Another server clearing leaves SERVER-A's escalation standing.
        mail.Clear()
        ' SERVER-B goes silent only after the escalation tick, so it is never escalated and its
        ' clearing sends EMMA nothing.
        Report("SERVER-A", Now.AddMinutes(-3))
        Scan()
        Escalate()
        Report("SERVER-B", Now.AddMinutes(-3))
        Scan()
        Report("SERVER-B", Now)
        Scan()
        Report("SERVER-A", Now)
        Scan()
        Assert.Equal({ESCALATION, "OBDANIA® JOB-1 Server Monitoring Service -- Trouble has cleared on SERVER-A"}, mail.SubjectsTo("boss@localhost"))
    End Sub

    <Fact>
    Public Sub FileWithoutTheHeaderIsReportedThenEscalated()
        ' The folder's first file lacks the header; the scan goes on to the server's file after it.
        Report("SERVER-A", Now.AddMinutes(-3))
        Report("SERVER-B", Now.AddMinutes(-3))
        ' Directory.GetFiles gives no set order, so the expected alert below depends on which
        ' server's file was overwritten.
        Dim sFirst As String = Directory.GetFiles(Path.Combine(folder.Root, "mon"))(0)
        File.WriteAllText(sFirst, "not a status file" & vbCrLf)
        Scan()
        ' The file error mail comes before the alert for the server whose file is still readable.
        Assert.Equal({"OBDANIA® JOB-1 Server Monitoring Service File Error", If(sFirst.EndsWith("SERVER-A.txt"), "OBDANIA® JOB-1 Srvr Mon Svc Err On SERVER-B", ALERT)}, mail.SubjectsTo("admin1@localhost"))
        ' The file error arms this separate 30-minute timer. Its tick escalates under the
        ' monitor's own MN name, MONITOR.
        Dim escalation As Timers.Timer = FieldOf(service, "_MyBTimer")
        Assert.True(escalation.Enabled)
        Assert.Equal(30 * 60 * 1000.0, escalation.Interval)
        CallMember(service, "myBtimer_Elapsed", Nothing, Nothing)
        Assert.Equal({"OBDANIA® JOB-1 Server Monitor Service ESCALATION!  Monitoring services has reported a problem on MONITOR"}, mail.SubjectsTo("boss@localhost"))
    End Sub

    <Fact>
    Public Sub CorruptOrMissingConfigLogsItsEventAndEndsTheProcess()
        Dim sExe As String = GetType(Job1SrvrMonSvc.Job1SrvrMonSvc).Assembly.Location
        ' This runs the real program under mono-service; each run must end by itself within 60 s.
        ' A config holding only EI gives 70 then 319, and no config file at all gives 70 then 110.
        Assert.Equal({70, 319}, ServiceFolder.EventsOfARunThatEnds(sExe, ServiceFolder.Config("<EI>30</EI>")))
        Assert.Equal({70, 110}, ServiceFolder.EventsOfARunThatEnds(sExe, Nothing))
    End Sub

    <Fact>
    Public Sub StopLogsEvent75()
        ' OnStop is called as the service host would call it.
        CallMember(service, "OnStop")
        Assert.Equal(75, folder.EventIds().Last())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stopping the timers keeps them from firing during later tests. The current directory is
        ' then moved out of this test's folder.
        StopTimers(service)
        Environment.CurrentDirectory = Path.GetTempPath()
    End Sub
End Class
