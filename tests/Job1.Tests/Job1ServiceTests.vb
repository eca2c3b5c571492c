Imports System.IO

''' <summary>
''' Job1Service run in a working folder of its own, its timers' handlers called rather than waited
''' for, its mail sent to aiosmtpd.
''' </summary>
<Collection("Services")>
Public Class Job1ServiceTests
    Implements IDisposable
    ''' <summary>
    ''' xUnit builds a new instance for each test, and the constructor clears the shared server, so
    ''' Received and SubjectsTo only see mail sent by the current test.
    ''' </summary>
    Private ReadOnly mail As MailServer
    Private folder As ServiceFolder
    Private service As Job1Service.Job1Service
    Private ReadOnly running As New List(Of Process)
    ''' <summary>
    ''' These settings are appended after each test's slot tags. OPF names the status file that the
    ''' poll test reads under mon, and TI 30 matches the 30-second poll interval the tests expect.
    ''' </summary>
    Private Shared ReadOnly MAILSETTINGS As String() = {"<L0-45>Wca</L0-45>", "<EMA>admin1@localhost</EMA>", "<EMA2>admin2@localhost</EMA2>",
        "<EMA3>admin3@localhost</EMA3>", "<EMMA>boss@localhost</EMMA>", "<EFA>job1@localhost</EFA>", "<EIP>127.0.0.1</EIP>",
        "<EI>60</EI>", "<SDL>60</SDL>", "<TI>30</TI>", "<OPF>mon\status.txt</OPF>"}

    Public Sub New(ByVal mailServer As MailServer)
        mail = mailServer
        mail.Clear()
    End Sub

    ''' <summary>
    ''' The config is built from the slot tags followed by MAILSETTINGS, and then OnStart is called
    ''' by reflection. The empty array is wrapped in CObj so that it reaches OnStart as its single
    ''' args argument.
    ''' </summary>
    Private Sub StartWith(ByVal ParamArray sSlots As String())
        folder = New ServiceFolder(ServiceFolder.Config(sSlots.Concat(MAILSETTINGS).ToArray()))
        service = New Job1Service.Job1Service()
        CallMember(service, "OnStart", CObj(New String() {}))
    End Sub

    ''' <summary>
    ''' Calls the A timer's Elapsed handler directly with no sender or event args, so a poll runs at
    ''' once and on this thread instead of after the interval.
    ''' </summary>
    Private Sub Poll()
        CallMember(service, "myAtimer_Elapsed", Nothing, Nothing)
    End Sub

    Private Function StartService(ByVal sName As String) As Process
        Dim p As Process = folder.StartService(sName)
        running.Add(p)
        Return p
    End Function

    ''' <summary>
    ''' Slot 0 watches svc-a with mail on, and it is running and polled once.
    ''' </summary>
    Private Function StartWatchingRunningService() As Process
        StartWith("<L0-0>svc-a</L0-0>", "<L1-0>svc-a</L1-0>", "<L2-0>Service A</L2-0>", "<BEC0>1</BEC0>")
        Dim p As Process = StartService("svc-a")
        Poll()
        Return p
    End Function

    ''' <summary>
    ''' Calling the C timer's handler by hand stands in for the end of the startup delay. The A
    ''' timer is expected to be off after OnStart and on after that tick, with event 233 logged.
    ''' </summary>
    <Fact>
    Public Sub StartLoadsTheConfigAndPollingBeginsAfterTheStartupDelay()
        StartWith("<L0-0>svc-a</L0-0>")
        Assert.Equal({70, 71, 72}, folder.EventIds())
        Assert.Equal(60 * 60 * 1000.0, CType(FieldOf(service, "_MyCTimer"), Timers.Timer).Interval)
        Assert.Equal(30 * 1000.0, CType(FieldOf(service, "_MyATimer"), Timers.Timer).Interval)
        Assert.False(CType(FieldOf(service, "_MyATimer"), Timers.Timer).Enabled)
        CallMember(service, "myCtimer_Elapsed", Nothing, Nothing)
        Assert.Equal(233, folder.EventIds().Last())
        Assert.True(CType(FieldOf(service, "_MyATimer"), Timers.Timer).Enabled)
        ' Each poll turns the timer back on itself, so a slow poll is not overlapped by the next.
        Assert.False(CType(FieldOf(service, "_MyATimer"), Timers.Timer).AutoReset)
        ' Without TI the polls are 30 seconds apart, and each line of a value that spans lines is kept.
        StopTimers(service)
        ' This config has neither TI nor mail settings. The CALL lines are expected to be joined
        ' with nothing between them, so the leading space of each continuation line provides the
        ' word gap: "...weekdays" + " or mail..." gives "...weekdays or mail...".
        folder = New ServiceFolder(ServiceFolder.Config("<L0-45>Wca</L0-45>", "<CALL>Call the help desk", " at 555-0100 on weekdays", " or mail help@localhost</CALL>"))
        service = New Job1Service.Job1Service()
        CallMember(service, "OnStart", CObj(New String() {}))
        Assert.Equal(30 * 1000.0, CType(FieldOf(service, "_MyATimer"), Timers.Timer).Interval)
        Assert.Equal("Call the help desk at 555-0100 on weekdays or mail help@localhost", FieldOf(service, "sCallSupportInfo"))
        Assert.Equal({70, 71, 72}, folder.EventIds())
    End Sub

    <Fact>
    Public Sub PollWritesEachSlotsStateToTheStatusFile()
        ' There are three slots: svc-a is left running, svc-b is started and then ended, and
        ' svc-unknown never gets a pid file. svc-b's slot sets BEC1 to 0, and the test expects no
        ' mail from its stop.
        StartWith("<L0-0>svc-a</L0-0>", "<L1-0>svc-a</L1-0>", "<L2-0>Service A</L2-0>",
                  "<L0-1>svc-b</L0-1>", "<L1-1>svc-b</L1-1>", "<L2-1>Service B</L2-1>", "<BEC1>0</BEC1>",
                  "<L0-2>svc-unknown</L0-2>", "<L1-2>svc-unknown</L1-2>", "<L2-2>Service C</L2-2>")
        StartService("svc-a")
        ServiceFolder.EndService(StartService("svc-b"))
        Poll()
        Dim sLines As String() = File.ReadAllLines(Path.Combine(folder.Root, "mon", "status.txt"))
        Assert.Equal("<ID>OBDANIA®--Job-1</ID>", sLines(0))
        Assert.Equal("<TI>30</TI>", sLines(4))
        Assert.Equal({"<0>Service A = 1</0>", "<1>Service B = 3</1>", "<2>Service C = 2</2>", "<3> = 0</3>"}, sLines.Skip(5).Take(4))
        Assert.Equal("<IDEnd>OBDANIA®--Job-1</IDEnd>", sLines.Last())
        Assert.Contains(888, folder.EventIds())
        Assert.Empty(mail.Received())
    End Sub

    <Fact>
    Public Sub StoppedServiceMailsEachAdminOnce()
        ' Two polls follow the stop, yet each admin is expected to get exactly one Stopped mail,
        ' so a service that stays stopped is not reported again. boss is not mailed before
        ' escalation.
        ServiceFolder.EndService(StartWatchingRunningService())
        Poll()
        Poll()
        For Each sAdmin As String In {"admin1@localhost", "admin2@localhost", "admin3@localhost"}
            Assert.Equal({"OBDANIA® JOB-1 Monitored Service Has Stopped"}, mail.SubjectsTo(sAdmin))
        Next
        Assert.Empty(mail.SubjectsTo("boss@localhost"))
    End Sub

    <Fact>
    Public Sub ServiceRunningAgainMailsTheRestart()
        ServiceFolder.EndService(StartWatchingRunningService())
        Poll()
        StartService("svc-a")
        Poll()
        Assert.Equal({"OBDANIA® JOB-1 Monitored Service Has Stopped", "OBDANIA® JOB-1 Monitored Service Has Restarted"}, mail.SubjectsTo("admin1@localhost"))
        ' After the restart is seen, the escalation timer is expected to be off again.
        Assert.False(CType(FieldOf(service, "_MyBTimer"), Timers.Timer).Enabled)
        Assert.Empty(mail.SubjectsTo("boss@localhost"))
        ' Once escalated, the escalation contacts are told of the restart too.
        ServiceFolder.EndService(StartService("svc-a"))
        Poll()
        CallMember(service, "myBtimer_Elapsed", Nothing, Nothing)
        StartService("svc-a")
        Poll()
        Assert.Equal({"OBDANIA® JOB-1 ESCALATION!  A monitored service has stopped on ", "OBDANIA® JOB-1 Monitored Service Has Restarted"}, mail.SubjectsTo("boss@localhost"))
    End Sub

    <Fact>
    Public Sub EscalationTickMailsTheEscalationContactsAndAdminsOnce()
        ' The poll that sees the stop enables the B timer. Two ticks still give boss a single
        ' escalation mail, and the timer is off afterwards.
        ServiceFolder.EndService(StartWatchingRunningService())
        Poll()
        Assert.True(CType(FieldOf(service, "_MyBTimer"), Timers.Timer).Enabled)
        CallMember(service, "myBtimer_Elapsed", Nothing, Nothing)
        CallMember(service, "myBtimer_Elapsed", Nothing, Nothing)
        Dim sEscalation As String = "OBDANIA® JOB-1 ESCALATION!  A monitored service has stopped on "
        Assert.Equal({sEscalation}, mail.SubjectsTo("boss@localhost"))
        Assert.Contains(sEscalation, mail.SubjectsTo("admin1@localhost"))
        Assert.False(CType(FieldOf(service, "_MyBTimer"), Timers.Timer).Enabled)
    End Sub

    <Fact>
    Public Sub CorruptOrMissingConfigLogsItsEventAndEndsTheProcess()
        ' Each of these cases ends the process, so the service assembly is run as a separate
        ' process: a config with only a slot, an ID header with EI 1, and no config file at all.
        Dim sExe As String = GetType(Job1Service.Job1Service).Assembly.Location
        Assert.Equal({70, 71, 319}, ServiceFolder.EventsOfARunThatEnds(sExe, ServiceFolder.Config("<L0-0>svc-a</L0-0>")).Take(3))
        Assert.Equal({70, 100}, ServiceFolder.EventsOfARunThatEnds(sExe, "<ID>OBDANIA®--Job-1</ID>" & vbLf & "<L0-45>Wca</L0-45>" & vbLf & "<EI>1</EI>" & vbLf))
        Assert.Equal({70, 110}, ServiceFolder.EventsOfARunThatEnds(sExe, Nothing))
    End Sub

    <Fact>
    Public Sub SendTxtEmailNowMailsOrWritesTheTestFile()
        StartWith("<L0-0>svc-a</L0-0>")
        Assert.True(service.SendTxtEmailNow(0, "someone@localhost", "job1@localhost", "Someone", "Test mail", "Body text", "127.0.0.1"))
        Assert.Equal({"Test mail"}, mail.SubjectsTo("someone@localhost"))
        ' The test expects the file under folder.Root, so the service's c:/temp path, which is not
        ' rooted on this machine, is resolved against the working folder.
        Directory.CreateDirectory(Path.Combine(folder.Root, "c:/temp"))
        Assert.True(service.SendTxtEmailNow(1, "someone@localhost", "job1@localhost", "Someone", "Test mail", "Body text", "127.0.0.1"))
        Assert.Equal("Body text", File.ReadAllText(Path.Combine(folder.Root, "c:/temp/TestEmailFile.txt")))
        ' Mode 1 is expected to write the file instead of sending, so only the mail from mode 0
        ' arrives.
        Assert.Single(mail.Received())
    End Sub

    <Fact>
    Public Sub StopLogsEvent75()
        StartWith("<L0-0>svc-a</L0-0>")
        CallMember(service, "OnStop")
        Assert.Equal(75, folder.EventIds().Last())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If service IsNot Nothing Then StopTimers(service)
        For Each p As Process In running
            If Not p.HasExited Then ServiceFolder.EndService(p)
        Next
        Environment.CurrentDirectory = Path.GetTempPath()
    End Sub
End Class
