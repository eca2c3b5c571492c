' Runs as a Windows service that watches up to 45 services on the local computer, keeps a state
' code for each slot, rewrites a status file after each poll and sends email when a watched
' service stops or restarts. OnStart reads the settings through LoadConfigurationFromFile and
' ParseConfigData into the shared ShowServices table and the setting fields. It then starts a
' startup-delay timer whose handler switches on the polling timer. Each poll runs ShowLights,
' which checks every slot with Lighting and then writes the status file. A running-to-stopped
' change calls HandleEmails, which also starts the escalation timer, and a stopped-to-running
' change calls CancelEmails. The fields nReportedSvc, bEscalated and bLastLightGreen carry this
' mail state between polls and the timer handlers.
Imports System.ServiceProcess
Imports System.Net.Mail

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class Job1Service
    Inherits System.ServiceProcess.ServiceBase

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Path of the settings file, read once by LoadConfigurationFromFile through file number 4. Its
    ''' first line must be the fixed ID header and its last line the matching IDEnd line.
    ''' </summary>
    Const CONFIGFILEPATH As String = "c:\Program files\Common Files\Services\Job1Service.cfg"
    ''' <summary>
    ''' Number of watched slots. Arrays declared with this value as upper bound get 46 elements, but
    ''' every loop runs 0 to 44. Tags that name slot 45 fill sServiceCheck instead of ShowServices.
    ''' </summary>
    Const MAXMONITORING As Short = 45
    Private bBetaDeath As Boolean = False
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    ''' <summary>
    ''' Poll timer. It runs once per start, and its own handler starts it again after each poll.
    ''' </summary>
    Private WithEvents MyATimer As Timers.Timer
    ''' <summary>
    ''' Escalation timer, started by HandleEmails and stopped by CancelEmails.
    ''' </summary>
    Private WithEvents MyBTimer As Timers.Timer
    ''' <summary>
    ''' Startup-delay timer. Its handler disposes it after the first firing.
    ''' </summary>
    Private WithEvents MyCTimer As Timers.Timer
    Private services As ServiceController()
    Private IHSwebsiteURL As String = "www.vendor.example"
    Private bResult As Boolean
    ''' <summary>
    ''' Per-slot table indexed (row, slot). Row 0 marks a slot as used, row 1 holds the service name
    ''' handed to ServiceController and row 2 the label shown in mails and in the status file. Row 4
    ''' holds the state code: 0 blank slot, 1 running or one of the skipped system services, 2
    ''' unknown or query failed, 3 stopped. Rows 0 to 2 come from the L tags of the settings file.
    ''' </summary>
    Private ShowServices(4, MAXMONITORING) As Object
    Private nShowThisNumber As Short
    Private nMaxToShow As Short = MAXMONITORING
    Private sMachineName As String
    Private bKillit As Boolean = False
    Private nServiceIndex As Integer = 0
    Private sBackupFilePath As String
    Private sBackupFilePathToLoad As String
    Private bWriteBackup As Boolean
    Private bReadBackup As Boolean
    Private bBetaDeathShown As Boolean
    Private bBetaVersion As Boolean
    Private sBetaDeathMonth As String
    Private sBetaDeathYear As String
    Private nMonitoring As Short = 0
    Private sServiceName As String
    Private shold As String
    Private sRegKey As String
    Private sAppName As String
    Private sSectionName As String
    Private B2T As Long
    Private B2L As Long
    Private B2TA As Long
    Private B2LA As Long
    Private bMoving As Boolean = False
    ''' <summary>
    ''' Poll period in seconds (TI tag). OnStart replaces zero or negative values with 30 before
    ''' multiplying by 1000.
    ''' </summary>
    Private nTimerInterval As Integer = 30
    Private bVerticalFormat As Boolean = False
    Private bRecenter As Boolean = False
    Private sEmailAddresses1 As String
    Private sEmailAddresses2 As String
    Private sEmailAddresses3 As String
    ''' <summary>
    ''' Per-slot mail switch, set from BECn tags. Only slots set True cause stop, restart and
    ''' escalation mail.
    ''' </summary>
    Private bECs(MAXMONITORING) As Boolean
    ''' <summary>
    ''' Minutes from the stop mail to the escalation mail (EI tag). It becomes 30 when zero or
    ''' negative.
    ''' </summary>
    Private nEscalateInterval As Short
    Private sEscalateEmailAddress As String = ""
    Private sEscalateEmailAddress2 As String = ""
    Private sEscalateEmailAddress3 As String = ""
    ''' <summary>
    ''' Whether the slot looked running on the previous good poll. Mail goes out only when this
    ''' flips, so a stop that lasts many polls is mailed once. OnStart sets every entry True, so a
    ''' service already stopped at the first poll also counts as a stop.
    ''' </summary>
    Private bLastLightGreen(MAXMONITORING) As Boolean
    ''' <summary>
    ''' Set by the escalation handler when it sends. CancelEmails reads it to decide whether the
    ''' escalation addresses also get the restart mail, and then clears it.
    ''' </summary>
    Private bEscalated As Boolean = False
    Private sFromEmailAddress As String = ""
    ''' <summary>
    ''' Minutes to wait after start before the first poll (SDL tag). It becomes 5 when zero or
    ''' negative.
    ''' </summary>
    Private nStartupDelay As Short = 5
    ''' <summary>
    ''' SMTP host handed to SmtpClient for every mail. The EIP tag replaces it.
    ''' </summary>
    Private sEmailServerIP As String = "127.127.127.0"
    ''' <summary>
    ''' Time text of the reported stop, quoted by the escalation mail as the stop time.
    ''' </summary>
    Private StoppedAt As String
    ''' <summary>
    ''' Slot whose stop was last mailed, or -1 when none. Only one slot is held at a time: a stop in
    ''' another mail-enabled slot overwrites it. CancelEmails and the escalation handler act only on
    ''' the slot held here.
    ''' </summary>
    Private nReportedSvc As Short = -1
    Private bLoading As Boolean
    Private nMyOpacity As Short
    Private bWriteBackupFile As Boolean
    Private bLoadBackupFile As Boolean
    Private sBackupFileToWrite As String
    Private bShowFullTechInfo As Boolean
    ''' <summary>
    ''' Text built up from CALL lines. The IT tag empties it, so IT has to come before CALL in the
    ''' file.
    ''' </summary>
    Private sCallSupportInfo As String
    Private sMaxMonitoring = MAXMONITORING
    Private bServicesStopped As Boolean
    ''' <summary>
    ''' Path of the status file rewritten after each poll (OPF tag). When it is empty, no file is
    ''' written.
    ''' </summary>
    Private sOutputFromServicePath As String = ""
    ''' <summary>
    ''' Receives the values of tags L0-45 and L1-45. OnStart ends the process unless element 0 holds
    ''' the expected marker text.
    ''' </summary>
    Private sServiceCheck(2) As String
    Private nBetaDeathMonth As Integer
    Private nBetaDeathYear As Integer
    Private bDemoVersion As Boolean
    ''' <summary>
    ''' Set when opening the status file fails. It makes the failure log once per outage, and the
    ''' recovery log once when writing works again.
    ''' </summary>
    Private bReportedNetwork As Boolean

    ''' <summary>
    ''' Builds the service object. InitializeComponent gives it its service name and enables pause,
    ''' continue and shutdown notices.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'UserService overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Releases the designer container only on an explicit Dispose, then lets ServiceBase
        ' release its own resources.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' The main entry point for the process
    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ServicesToRun = New System.ServiceProcess.ServiceBase() {New Job1Service}

        ' Run hands the single service instance to the service control manager and blocks until
        ' the service ends. OnStart and OnStop are called from there.
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'Job1Service
        '
        Me.AutoLog = False
        Me.CanPauseAndContinue = True
        Me.CanShutdown = True
        Me.ServiceName = "Job1Service"

    End Sub

    ''' <summary>
    ''' Runs one poll. It clears the any-stopped flag and checks slots 0 to 44 in order, which can
    ''' send mail and so take a while. Only after that does it rewrite the status file, so the file
    ''' shows this poll's states.
    ''' </summary>
    Private Sub ShowLights()
        bServicesStopped = False
        For n As Short = 0 To MAXMONITORING - 1
            Lighting(n)
        Next
        'write output file
        WriteOutputFile()
    End Sub
    ''' <summary>
    ''' Sets the state code in row 4 for one slot, and sends stop or restart mail when the slot's
    ''' running state differs from the last good poll. The slot starts at 2, so an early return or a
    ''' failed query leaves it as unknown.
    ''' </summary>
    Private Sub Lighting(ByVal nIndex As Short)
        ShowServices(4, nIndex) = 2
        If ShowServices(0, nIndex) <> "" And ShowServices(0, nIndex) <> Nothing Then
            Try
                ' sServiceName is the trimmed row 1 only. When row 1 is blank it is filled from row
                ' 0 below, but sServiceName stays empty, so the names in the Select are matched
                ' only against a non-blank row 1.
                sServiceName = Trim(ShowServices(1, nIndex))
                If sServiceName = "" Or sServiceName = Nothing Then
                    ShowServices(1, nIndex) = ShowServices(0, nIndex)
                    ShowServices(2, nIndex) = ShowServices(0, nIndex)
                    ShowServices(4, nIndex) = 2
                End If
                ' These five names are marked running without asking the service controller,
                ' whatever their real state. The match ignores case because of LCase$.
                Select Case LCase$(sServiceName)
                    Case "eventlog"
                        ShowServices(4, nIndex) = 1
                        Exit Sub
                    Case "plugplay"
                        ShowServices(4, nIndex) = 1
                        Exit Sub
                    Case "rpcss"
                        ShowServices(4, nIndex) = 1
                        Exit Sub
                    Case "samss"
                        ShowServices(4, nIndex) = 1
                        Exit Sub
                    Case "termservice"
                        ShowServices(4, nIndex) = 1
                        Exit Sub
                End Select
                ' Row 1 is read again because the block above may have just filled it from row 0.
                sServiceName = ShowServices(1, nIndex)
                ' Built from a name only, so the controller addresses the local computer. An
                ' unknown service name throws when Status is read and ends in the Catch with
                ' state 2.
                Dim sc As New ServiceController(sServiceName)
                ' Every state but Stopped counts as running, also for a service that does not
                ' accept stop requests.
                If sc.Status <> ServiceControllerStatus.Stopped Then
                    ShowServices(4, nIndex) = 1
                    ' Only a stopped-to-running change reaches CancelEmails. A slot that stays
                    ' running sends nothing.
                    If bLastLightGreen(nIndex) = False Then
                        If bLoading = False Then
                            CancelEmails(nIndex)
                        End If
                    End If
                    bLastLightGreen(nIndex) = True
                Else
                    ShowServices(4, nIndex) = 3
                    bServicesStopped = True
                    ' Example: four polls read running, running, stopped, stopped. Only the third
                    ' calls HandleEmails, because bLastLightGreen is True only at that point.
                    If bLastLightGreen(nIndex) = True Then
                        HandleEmails(nIndex)
                    End If
                    bLastLightGreen(nIndex) = False
                End If
                sc.Close()
            Catch ex As Exception
                ' A failed query leaves bLastLightGreen unchanged. The next good reading is then
                ' compared with the last good one, so the error alone causes no mail.
                ShowServices(4, nIndex) = 2
            End Try
        Else
            'this is for blank indexes
            ShowServices(4, nIndex) = 0
            ' Keeping a blank slot in the running state means it never counts as a change.
            bLastLightGreen(nIndex) = True
        End If
        Return
    End Sub

    ''' <summary>
    ''' Fires when the startup delay ends. It switches on the first poll and disposes its own timer,
    ''' so it does not fire again.
    ''' </summary>
    Private Sub myCtimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        MyATimer.Enabled = True
        PostEventToSystemLog(0, "OBDANIA® Job-1 Services Monitoring startup delay expired--monitoring begins. (This is normal & OK.)", 233)
        MyCTimer.Dispose()
    End Sub

    ''' <summary>
    ''' The order of steps matters. Handlers are attached and the last-state flags are set before
    ''' the settings are read. The settings are read before the intervals are computed. Only the
    ''' delay timer is started, so no poll runs before the delay ends.
    ''' </summary>
    Protected Overrides Sub OnStart(ByVal args() As String)
        ' Start this service to process server requests
        MyATimer = New Timers.Timer
        MyBTimer = New Timers.Timer
        MyCTimer = New Timers.Timer

        AddHandler MyATimer.Elapsed, AddressOf myAtimer_Elapsed
        AddHandler MyBTimer.Elapsed, AddressOf myBtimer_Elapsed
        AddHandler MyCTimer.Elapsed, AddressOf myCtimer_Elapsed
        For i As Short = 0 To MAXMONITORING - 1
            bLastLightGreen(i) = True
        Next
        PostEventToSystemLog(0, "OBDANIA® Job-1 Services Monitoring started", 70)
        LoadConfigurationFromFile()
        ' Logged after any return from the reader. A load that ends the process never reaches this
        ' line.
        PostEventToSystemLog(0, "OBDANIA® Job-1 Service Configuration file loaded OK. (This is a normal message.)" & vbCrLf & sServiceName & vbCrLf & Err.Description, 71)
        ' Element 0 is filled by the L0-45 tag. When it lacks the expected text, the service logs
        ' an error, disposes itself (which raises Disposed), and End stops the process. This
        ' includes the case where the header check made the reader return early.
        If sServiceCheck(0) <> "Wca" Then
            PostEventToSystemLog(2, "OBDANIA® Job-1 config file is corrupt...rerun your Job-1 Service Configuration file." & vbCrLf & sServiceName & vbCrLf & Err.Description, 319)
            Me.Dispose()
            End
        End If
        ' Val returns 0 for text that is not a number, so a bad value also falls back to the
        ' default. For example, TI "abc" gives 0 and then 30.
        If nStartupDelay <= 0 Then nStartupDelay = 5
        If nTimerInterval <= 0 Then nTimerInterval = 30
        If nEscalateInterval <= 0 Then nEscalateInterval = 30
        'set timer intervals
        ' Each poll turns MyATimer back on when it ends, so polls never overlap.
        MyATimer.AutoReset = False
        ' Example: TI 30 gives 30,000 ms. EI 30 gives 30 × 60 × 1000 = 1,800,000 ms. SDL 5 gives 5
        ' × 60 × 1000 = 300,000 ms for the delay timer.
        MyATimer.Interval = nTimerInterval * 1000
        MyBTimer.Interval = nEscalateInterval * 60 * 1000
        If nStartupDelay > 0 Then
            MyCTimer.Interval = nStartupDelay * 60 * 1000
        Else
            MyCTimer.Interval = 1
        End If
        PostEventToSystemLog(0, "OBDANIA® Job-1 Services Monitoring configuration complete. Startup delay of " & nStartupDelay.ToString & " minutes begins. (This is normal & OK.)", 72)
        ' A machine name that GetServices rejects is logged and cleared. Later mail bodies then
        ' show an empty computer name.
        If sMachineName = Nothing Then
            services = ServiceController.GetServices()
        Else
            Try
                services = ServiceController.GetServices(sMachineName)
            Catch
                services = ServiceController.GetServices()
                PostEventToSystemLog(0, "OBDANIA® Job-1 Services Monitoring--machine name in .cfg, " & sMachineName & " is invalid.", 103)
                sMachineName = Nothing
            End Try
        End If
        ' Only the delay timer starts here. Polling begins when its handler fires.
        MyCTimer.Enabled = True
    End Sub

    ''' <summary>
    ''' Closes the settings file number in case a read left it open, then logs the stop.
    ''' </summary>
    Protected Overrides Sub OnStop()
        ' Stop this service.
        FileClose(4)
        PostEventToSystemLog(0, "OBDANIA® Job-1 Services Monitoring stopped", 75)
        Me.Finalize()
    End Sub

    ''' <summary>
    ''' Because AutoReset is off, the next poll is timed from the end of this one. With a 30 s
    ''' interval and a poll that spends 20 s on mail, polls start about 50 s apart. The interval is
    ''' set again before each restart.
    ''' </summary>
    Private Sub myAtimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        ShowLights()
        'turn timer back on
        Try
            MyATimer.Interval = nTimerInterval * 1000
            MyATimer.Enabled = True
        Catch ex As Exception
            PostEventToSystemLog(0, "OBDANIA® Job-1 Services Monitoring stopped--Timer trouble", 775)
        End Try
    End Sub

    ''' <summary>
    ''' Raised whenever Dispose runs, including the marker-check path in OnStart, so that path also
    ''' logs a stop message.
    ''' </summary>
    Private Sub Job1Service_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        FileClose(4)
        PostEventToSystemLog(0, "OBDANIA® Job-1 Services Monitoring stopped", 75)
        Me.Finalize()
    End Sub

    ''' <summary>
    ''' Reads the settings file line by line and passes each body line to ParseConfigData in file
    ''' order. The header and IDEnd lines are checked but not parsed. Any read error, or a last line
    ''' that is not the IDEnd line, logs an error and ends the whole process.
    ''' </summary>
    Private Sub LoadConfigurationFromFile()
        Dim sLine As String = ""
        ' read in services to watch from file
        FileClose(4)
        Try
            ' FileOpen throws when the file cannot be opened. The Catch below logs that and ends
            ' the process.
            FileOpen(4, CONFIGFILEPATH, OpenMode.Input, OpenAccess.Read)
            sLine = LineInput(4)
            ' A wrong header logs an error and returns with the defaults in place. sServiceCheck
            ' then stays empty, so OnStart ends the process.
            If sLine <> "<ID>OBDANIA®--Job-1</ID>" Then
                PostEventToSystemLog(2, "OBDANIA® Job-1 configuration is invalid", 90)
                Exit Sub
            End If
            Do Until EOF(4)
                sLine = LineInput(4)
                ' EOF becomes true right after the last line is read. The IDEnd line must
                ' therefore be the final line of the file, and any other final line counts as
                ' corrupt.
                If EOF(4) Then
                    If sLine <> "<IDEnd>OBDANIA®--Job-1</IDEnd>" Then
                        PostEventToSystemLog(2, "OBDANIA® Job-1 configuration file is corrupt at line " & sLine, 100)
                        FileClose(4)
                        End
                    Else
                        Exit Do
                    End If
                End If
                ' Line order matters to the parser, because its open-tag state carries over from
                ' one call to the next.
                ParseConfigData(sLine)
            Loop
        Catch ex As Exception
            FileClose(4)
            PostEventToSystemLog(2, "OBDANIA® Job-1 unable to read config file " & CONFIGFILEPATH & vbCrLf & sLine & vbCrLf & Err.Description, 110)
            End
        End Try
        FileClose(4)
    End Sub
    ''' <summary>
    ''' Parses one config line of the form &lt;TAG&gt;value&lt;/TAG&gt;. The Static sOpenTag keeps
    ''' the name of a tag whose closing tag has not been seen yet, so a value can span lines; it is
    ''' empty between tag pairs. Each line of such a value reaches the Select below, with the text
    ''' it carries.
    ''' </summary>
    Private Sub ParseConfigData(ByVal sL As String)
        ' Keeps its value for the lifetime of the service object, not per call, and starts empty.
        Static sOpenTag As String
        Dim nIndex, nFirstGT, nTagLen, nEndTagLen As Short
        Dim sTagOnly As String = ""
        Dim sLine As String
        Dim sIgnored, sEndTag As String
        Try
            sLine = sL
            Dim sTagClose As String = Nothing

            ' A blank line outside a tag pair is skipped. Inside a pair, it is sent to the open
            ' tag as a line break, while non-blank middle lines are sent without one. So the CALL
            ' lines "a", "" and "b" add "a", a line break and "b".
            If sL = "" Or sL = Nothing Then
                If sOpenTag = "" Or sOpenTag = Nothing Then
                    Exit Sub
                End If
                sL = "" & vbCrLf
                nEndTagLen = Len(sL)
                sTagOnly = UCase$(sOpenTag)
                sTagClose = ""
                nTagLen = Len(sTagOnly)
            Else
                ' Closing line of a value that began on an earlier line. With sOpenTag = "CALL" and
                ' "more text</CALL>" (16 chars), the last 7 chars "</CALL>" are cut off and "more
                ' text" is dispatched. The name match is case-sensitive against the opening tag as
                ' it was written.
                If sOpenTag <> "" And sOpenTag <> Nothing Then
                    sTagClose = Mid$(sL, Len(sL) - Len(sOpenTag) - 2)
                    If Mid$(sTagClose, 1, 2) = "</" Then
                        sTagClose = Mid$(sTagClose, 3, Len(sTagClose) - 3)
                        If sTagClose = sOpenTag Then
                            'if here, then this is valid tag close
                            sL = Mid$(sL, 1, Len(sL) - Len(sTagClose) - 3)
                            sTagOnly = UCase$(sOpenTag)
                            sOpenTag = ""
                            nTagLen = Len(sTagOnly)
                            GoTo EndLTandGT
                        End If
                    End If
                End If
                ' if here, not an end-tag, so start parsing
                nFirstGT = InStr(sL, ">")
                ' A line with no ">" outside a tag pair is logged as corrupt and dropped. Loading
                ' carries on with the next line.
                If nFirstGT = 0 And (sOpenTag = "" Or sOpenTag = Nothing) Then
                    PostEventToSystemLog(2, "OBDANIA® Job-1 Services Monitoring config file is corrupt at line:" & vbCrLf & sLine, 160)
                    Exit Sub
                End If
                ' A middle line of a value that spans lines has no tag and goes to the open tag.
                If nFirstGT = 0 Then sTagOnly = UCase$(sOpenTag) : GoTo EndLTandGT
                ' Assumes the line starts with "<", so "<EMA>x" gives "EMA". Nothing checks that
                ' first character.
                sTagOnly = Mid$(sL, 2, nFirstGT - 2) 'removes < and ">"
                nTagLen = Len(sTagOnly)
                ' Reached when the tail check above did not match, for example "</call>" after an
                ' opening "<CALL>". Here the names match without regard to case, and the tag keeps
                ' the case of the opening tag. For that 7-character line, 7 − 5 − 2 = 0 characters
                ' are kept, so an empty string goes to the tag's case.
                If Mid$(sTagOnly, 1, 1) = "/" Then
                    'this is an end tag
                    If UCase$(Mid$(sTagOnly, 2, nTagLen - 1)) = UCase$(sOpenTag) Then
                        sTagOnly = sOpenTag  '</Tag>
                        sOpenTag = ""        'reset sOpenTag to indicate we're outside of the tag pair
                        sL = Mid$(sL, 1, Len(sL) - nTagLen - 2)
                        GoTo EndLTandGT
                    End If
                End If
                ' Single-line example "<TI>30</TI>": the first ">" is at 4, so the tag is "TI" and
                ' the rest is "30</TI>". With nEndTagLen = 5 the slice "/TI" is taken from that
                ' rest; it matches, sOpenTag is cleared and "30" is kept. Without a closing tag,
                ' sOpenTag stays set and the text after the opening tag is dispatched as a partial
                ' value.
                sOpenTag = sTagOnly
                sL = Mid$(sL, nFirstGT + 1, Len(sL) - nFirstGT)
                nEndTagLen = Len(sTagOnly) + 3
                sEndTag = UCase$(Mid$(sL, Len(sL) - nEndTagLen + 2, Len(sTagOnly) + 1))
                sTagOnly = UCase$(sTagOnly)
                If sEndTag <> ("/" & sTagOnly) Then
                Else
                    'if here, then this is an end tag and we pick up the text within the tags
                    sOpenTag = ""
                    sL = Mid$(sL, 1, Len(sL) - nEndTagLen)
                End If
            End If
EndLTandGT:
            ' Tags are matched in upper case. "Lr-i" stores the value in row r of slot i. L0-45
            ' and L1-45 go to sServiceCheck, and L2-45 is accepted and dropped. A value spread
            ' over several lines reaches its case once per line, so the last line wins for every
            ' tag except CALL, which appends.
            Select Case sTagOnly
                ' TOP, LEFT, NOP, BIF, BOF, IABC and IABB are accepted but only kept in a local
                ' variable, so they change nothing.
                Case "TOP"
                    sIgnored = sL
                Case "LEFT"
                    sIgnored = sL
                Case "L0-0"
                    ShowServices(0, 0) = sL
                Case "L1-0"
                    ShowServices(1, 0) = sL
                Case "L0-1"
                    ShowServices(0, 1) = sL
                Case "L1-1"
                    ShowServices(1, 1) = sL
                Case "L0-2"
                    ShowServices(0, 2) = sL
                Case "L1-2"
                    ShowServices(1, 2) = sL
                Case "L0-3"
                    ShowServices(0, 3) = sL
                Case "L1-3"
                    ShowServices(1, 3) = sL
                Case "L0-4"
                    ShowServices(0, 4) = sL
                Case "L1-4"
                    ShowServices(1, 4) = sL
                Case "L0-5"
                    ShowServices(0, 5) = sL
                Case "L1-5"
                    ShowServices(1, 5) = sL
                Case "L0-6"
                    ShowServices(0, 6) = sL
                Case "L1-6"
                    ShowServices(1, 6) = sL
                Case "L0-7"
                    ShowServices(0, 7) = sL
                Case "L1-7"
                    ShowServices(1, 7) = sL
                Case "L0-8"
                    ShowServices(0, 8) = sL
                Case "L1-8"
                    ShowServices(1, 8) = sL
                Case "L0-9"
                    ShowServices(0, 9) = sL
                Case "L1-9"
                    ShowServices(1, 9) = sL
                Case "L0-10"
                    ShowServices(0, 10) = sL
                Case "L1-10"
                    ShowServices(1, 10) = sL
                Case "L0-11"
                    ShowServices(0, 11) = sL
                Case "L1-11"
                    ShowServices(1, 11) = sL
                Case "L0-12"
                    ShowServices(0, 12) = sL
                Case "L1-12"
                    ShowServices(1, 12) = sL
                Case "L0-13"
                    ShowServices(0, 13) = sL
                Case "L1-13"
                    ShowServices(1, 13) = sL
                Case "L0-14"
                    ShowServices(0, 14) = sL
                Case "L1-14"
                    ShowServices(1, 14) = sL
                Case "L0-15"
                    ShowServices(0, 15) = sL
                Case "L1-15"
                    ShowServices(1, 15) = sL
                Case "L0-16"
                    ShowServices(0, 16) = sL
                Case "L1-16"
                    ShowServices(1, 16) = sL
                Case "L0-17"
                    ShowServices(0, 17) = sL
                Case "L1-17"
                    ShowServices(1, 17) = sL
                Case "L0-18"
                    ShowServices(0, 18) = sL
                Case "L1-18"
                    ShowServices(1, 18) = sL
                Case "L0-19"
                    ShowServices(0, 19) = sL
                Case "L1-19"
                    ShowServices(1, 19) = sL
                Case "L0-20"
                    ShowServices(0, 20) = sL
                Case "L1-20"
                    ShowServices(1, 20) = sL
                Case "L0-21"
                    ShowServices(0, 21) = sL
                Case "L1-21"
                    ShowServices(1, 21) = sL
                Case "L0-22"
                    ShowServices(0, 22) = sL
                Case "L1-22"
                    ShowServices(1, 22) = sL
                Case "L0-23"
                    ShowServices(0, 23) = sL
                Case "L1-23"
                    ShowServices(1, 23) = sL
                Case "L0-24"
                    ShowServices(0, 24) = sL
                Case "L1-24"
                    ShowServices(1, 24) = sL
                Case "L0-25"
                    ShowServices(0, 25) = sL
                Case "L1-25"
                    ShowServices(1, 25) = sL
                Case "L0-26"
                    ShowServices(0, 26) = sL
                Case "L1-26"
                    ShowServices(1, 26) = sL
                Case "L0-27"
                    ShowServices(0, 27) = sL
                Case "L1-27"
                    ShowServices(1, 27) = sL
                Case "L0-28"
                    ShowServices(0, 28) = sL
                Case "L1-28"
                    ShowServices(1, 28) = sL
                Case "L0-29"
                    ShowServices(0, 29) = sL
                Case "L1-29"
                    ShowServices(1, 29) = sL
                Case "L0-30"
                    ShowServices(0, 30) = sL
                Case "L1-30"
                    ShowServices(1, 30) = sL
                Case "L0-31"
                    ShowServices(0, 31) = sL
                Case "L1-31"
                    ShowServices(1, 31) = sL
                Case "L0-32"
                    ShowServices(0, 32) = sL
                Case "L1-32"
                    ShowServices(1, 32) = sL
                Case "L0-33"
                    ShowServices(0, 33) = sL
                Case "L1-33"
                    ShowServices(1, 33) = sL
                Case "L0-34"
                    ShowServices(0, 34) = sL
                Case "L1-34"
                    ShowServices(1, 34) = sL
                Case "L0-35"
                    ShowServices(0, 35) = sL
                Case "L1-35"
                    ShowServices(1, 35) = sL
                Case "L0-36"
                    ShowServices(0, 36) = sL
                Case "L1-36"
                    ShowServices(1, 36) = sL
                Case "L0-37"
                    ShowServices(0, 37) = sL
                Case "L1-37"
                    ShowServices(1, 37) = sL
                Case "L0-38"
                    ShowServices(0, 38) = sL
                Case "L1-38"
                    ShowServices(1, 38) = sL
                Case "L0-39"
                    ShowServices(0, 39) = sL
                Case "L1-39"
                    ShowServices(1, 39) = sL
                Case "L0-40"
                    ShowServices(0, 40) = sL
                Case "L1-40"
                    ShowServices(1, 40) = sL
                Case "L0-41"
                    ShowServices(0, 41) = sL
                Case "L1-41"
                    ShowServices(1, 41) = sL
                Case "L0-42"
                    ShowServices(0, 42) = sL
                Case "L1-42"
                    ShowServices(1, 42) = sL
                Case "L0-43"
                    ShowServices(0, 43) = sL
                Case "L1-43"
                    ShowServices(1, 43) = sL
                Case "L0-44"
                    ShowServices(0, 44) = sL
                Case "L1-44"
                    ShowServices(1, 44) = sL
                Case "L2-0"
                    ShowServices(2, 0) = sL
                Case "L2-1"
                    ShowServices(2, 1) = sL
                Case "L2-2"
                    ShowServices(2, 2) = sL
                Case "L2-3"
                    ShowServices(2, 3) = sL
                Case "L2-4"
                    ShowServices(2, 4) = sL
                Case "L2-5"
                    ShowServices(2, 5) = sL
                Case "L2-6"
                    ShowServices(2, 6) = sL
                Case "L2-7"
                    ShowServices(2, 7) = sL
                Case "L2-8"
                    ShowServices(2, 8) = sL
                Case "L2-9"
                    ShowServices(2, 9) = sL
                Case "L2-10"
                    ShowServices(2, 10) = sL
                Case "L2-11"
                    ShowServices(2, 11) = sL
                Case "L2-12"
                    ShowServices(2, 12) = sL
                Case "L2-13"
                    ShowServices(2, 13) = sL
                Case "L2-14"
                    ShowServices(2, 14) = sL
                Case "L2-15"
                    ShowServices(2, 15) = sL
                Case "L2-16"
                    ShowServices(2, 16) = sL
                Case "L2-17"
                    ShowServices(2, 17) = sL
                Case "L2-18"
                    ShowServices(2, 18) = sL
                Case "L2-19"
                    ShowServices(2, 19) = sL
                Case "L2-20"
                    ShowServices(2, 20) = sL
                Case "L2-21"
                    ShowServices(2, 21) = sL
                Case "L2-22"
                    ShowServices(2, 22) = sL
                Case "L2-23"
                    ShowServices(2, 23) = sL
                Case "L2-24"
                    ShowServices(2, 24) = sL
                Case "L2-25"
                    ShowServices(2, 25) = sL
                Case "L2-26"
                    ShowServices(2, 26) = sL
                Case "L2-27"
                    ShowServices(2, 27) = sL
                Case "L2-28"
                    ShowServices(2, 28) = sL
                Case "L2-29"
                    ShowServices(2, 29) = sL
                Case "L2-30"
                    ShowServices(2, 30) = sL
                Case "L2-31"
                    ShowServices(2, 31) = sL
                Case "L2-32"
                    ShowServices(2, 32) = sL
                Case "L2-33"
                    ShowServices(2, 33) = sL
                Case "L2-34"
                    ShowServices(2, 34) = sL
                Case "L2-35"
                    ShowServices(2, 35) = sL
                Case "L2-36"
                    ShowServices(2, 36) = sL
                Case "L2-37"
                    ShowServices(2, 37) = sL
                Case "L2-38"
                    ShowServices(2, 38) = sL
                Case "L2-39"
                    ShowServices(2, 39) = sL
                Case "L2-40"
                    ShowServices(2, 40) = sL
                Case "L2-41"
                    ShowServices(2, 41) = sL
                Case "L2-42"
                    ShowServices(2, 42) = sL
                Case "L2-43"
                    ShowServices(2, 43) = sL
                Case "L2-44"
                    ShowServices(2, 44) = sL
                Case "L0-45"
                    sServiceCheck(0) = sL
                Case "L1-45"
                    sServiceCheck(1) = sL
                Case "L2-45"
                Case "TI"
                    ' Val reads leading digits only: "45s" gives 45 and "abc" gives 0, which
                    ' OnStart turns into the default.
                    nTimerInterval = Val(sL)
                Case "FT"
                    bVerticalFormat = False
                    ' Any value other than "0", including an empty one, selects the vertical
                    ' format.
                    If sL <> "0" Then bVerticalFormat = True
                Case "MN"
                    sMachineName = sL
                Case "EMA"
                    sEmailAddresses1 = sL
                Case "EMA2"
                    sEmailAddresses2 = sL
                Case "EMA3"
                    sEmailAddresses3 = sL
                Case "EI"
                    nEscalateInterval = Val(sL)
                Case "EMMA"
                    sEscalateEmailAddress = sL
                Case "EMMA2"
                    sEscalateEmailAddress2 = sL
                Case "EMMA3"
                    sEscalateEmailAddress3 = sL
                Case "EFA"
                    sFromEmailAddress = sL
                Case "EIP"
                    sEmailServerIP = sL
                Case "NOP"
                    sIgnored = sL
                Case "BIF"
                    sIgnored = sL
                Case "BOF"
                    sIgnored = sL
                Case "IABC"
                    sIgnored = sL
                Case "IABB"
                    sIgnored = sL
                Case "IT"
                    ' Only the exact text "1" or "True" turns this on, so "true" or "yes" turn it
                    ' off. Clearing sCallSupportInfo here means CALL lines placed before IT are
                    ' lost.
                    If sL = "1" Or sL = "True" Then
                        bShowFullTechInfo = True
                    Else
                        bShowFullTechInfo = False
                    End If
                    sCallSupportInfo = ""
                Case "CALL"
                    ' Appends each piece as it is dispatched, so a multi-line value builds up as
                    ' traced at the blank-line branch above.
                    sCallSupportInfo = sCallSupportInfo & sL
                Case "OPF"
                    sOutputFromServicePath = sL
                Case "SDL"
                    nStartupDelay = Val(sL)
                Case Else
                    ' BECn sets the mail switch of slot n. "BEC12" gives Mid$ "12", Val 12 and
                    ' bECs(12), while a bare "BEC" gives Val("") = 0, which is slot 0. Only the
                    ' value "1" enables mail. An index above 45 throws, and the Catch below logs
                    ' the line.
                    If Mid$(sTagOnly, 1, 3) = "BEC" Then
                        nIndex = Val(Mid$(sTagOnly, 4, Len(sTagOnly) - 3))
                        bECs(nIndex) = False
                        If sL = "1" Then
                            bECs(nIndex) = True
                        End If
                        Exit Sub
                    End If
                    ' Unknown tags are logged and skipped. Parsing goes on with the next line.
                    PostEventToSystemLog(2, "OBDANIA® Job-1 Services Monitoring config file is corrupt at lineat line with tag <" & sTagOnly & ">" & sL, 540)
            End Select

        Catch ex As Exception
            ' Any error on a line is logged with its tag and value, and only that line is lost.
            PostEventToSystemLog(2, "OBDANIA® Job-1 Services Monitoring Config File processing error on line with tag <" & sTagOnly & ">" & sL & vbCrLf & Err.Description, 545)
        End Try
    End Sub

    ''' <summary>
    ''' Send type 0 mails the body as plain text through SMTPSendMail and returns its result. Type 1
    ''' writes the body to a fixed text file instead and returns True even when that write fails.
    ''' Any other type reaches the end of the function and returns False, the Boolean default. The
    ''' first-name argument is used only in the failure log.
    ''' </summary>
    Public Function SendTxtEmailNow(ByVal nSendType As Short, ByVal sSendToEmailAddress As String, ByVal sFromEmailAddress As String, ByVal sSendToFirstName As String, ByVal sSubjectLine As String, ByVal sMessageBody As String, ByVal sUseThisIP As String) As Boolean
        'value only to fool compiler into thinking bSendHTML is initiated
        Dim bSendHTML As Boolean = False
        If nSendType = 0 Then
            If Not SMTPSendMail(sFromEmailAddress, sSendToEmailAddress, sSubjectLine, sMessageBody, bSendHTML, sUseThisIP) Then
                PostEventToSystemLog(1, "OBDANIA® Job-1 Services Monitoring Send of email to " & sSendToEmailAddress & " failed" & vbCrLf & Err.Description, 582)
                Return False
            Else
                Return True
            End If
        ElseIf nSendType = 1 Then
            Try
                FileOpen(6, "c:\temp\TestEmailFile.txt", OpenMode.Output, OpenAccess.Write)
                Print(6, sMessageBody)
                FileClose(6)
            Catch ex As Exception
                PostEventToSystemLog(1, "OBDANIA® Job-1 Services Monitoring-Unable to send email to " & sSendToFirstName & vbCrLf & Err.Description, 595)
            End Try
            Return True
        End If
    End Function
    ''' <summary>
    ''' Sends one message through the given SMTP host, using the process's default credentials. A
    ''' bad address (FormatException) or a send failure (SmtpException) is logged as a warning and
    ''' returns False, which the mail loops count as a failed try. Any other exception goes to the
    ''' caller after the Finally block runs.
    ''' </summary>
    Private Function SMTPSendMail(ByVal sFromAddress As String, ByVal sToaddress As String, ByVal sSubjectLine As String, ByVal sbody As String, ByVal bDoingHtml As Boolean, ByVal sUseThisIP As String) As Boolean
        Dim smtp As SmtpClient
        Dim mail As MailMessage
        Try
            mail = New MailMessage(sFromAddress, sToaddress)

            With mail
                If bDoingHtml Then
                    .IsBodyHtml = True
                Else
                    .IsBodyHtml = False
                End If
                .Body = sbody
                .Subject = sSubjectLine
            End With
            smtp = New SmtpClient(sUseThisIP)
            smtp.UseDefaultCredentials = True
            smtp.Send(mail)

        Catch ex As FormatException
            PostEventToSystemLog(1, "OBDANIA® Job-1 Services Monitoring Format Exception " & ex.Message & Err.Description, 635)
            Return False

        Catch ex As SmtpException
            PostEventToSystemLog(1, "OBDANIA® Job-1 Services Monitoring SMTP Exception " & ex.Message & Err.Description, 640)
            Return False
        Finally
            ' smtp and mail stay Nothing when an earlier step threw, so both are checked before
            ' Dispose.
            If smtp IsNot Nothing Then smtp.Dispose()
            If mail IsNot Nothing Then mail.Dispose()
        End Try
        ' Reached only after Send returned, since both Catch blocks return.
        PostEventToSystemLog(0, "OBDANIA® Job-1 Services Monitoring-Email sent to " & sToaddress & Err.Description, 642)
        Return True
    End Function

    ''' <summary>
    ''' Writes one entry to the local Application log under a fixed source name. Type 0 is written
    ''' as Information, 1 as Warning, and 2 or any other value as Error, with nErrNum as the event
    ''' ID. A new EventLog is opened and closed for each entry.
    ''' </summary>
    Private Sub PostEventToSystemLog(ByVal eType As Short, ByVal sMessage As String, ByVal nErrNum As Integer)
        Dim EventLog As New System.Diagnostics.EventLog("Application", My.Computer.Name, "OBDANIA-Job-1SM")

        Select Case eType
            Case 0
                EventLog.WriteEntry(sMessage, EventLogEntryType.Information, nErrNum)
            Case 1
                EventLog.WriteEntry(sMessage, EventLogEntryType.Warning, nErrNum)
            Case 2
                EventLog.WriteEntry(sMessage, EventLogEntryType.Error, nErrNum)
            Case Else
                EventLog.WriteEntry(sMessage, EventLogEntryType.Error, nErrNum)
        End Select

        EventLog.Close()

        Return
    End Sub

    ''' <summary>
    ''' Sends the stop mail for one slot. When the slot's mail switch is off, it only writes a log
    ''' entry. When this slot is already the reported one, it does nothing. Otherwise it makes this
    ''' the reported slot, records the stop time, clears bEscalated and starts the escalation timer.
    ''' It then mails each non-empty regular address in turn, with up to four tries per address. The
    ''' sends run inside the poll, so failures make the poll longer.
    ''' </summary>
    Private Sub HandleEmails(ByVal nIndex As Short)
        Dim nAttempt As Short
        Dim bEmailSuccess As Boolean
        Dim sb As String = ""
        Dim sSubject As String = "OBDANIA® JOB-1 Monitored Service Has Stopped"

        nAttempt = 0
        If bECs(nIndex) = False Then
            PostEventToSystemLog(0, "OBDANIA® Job-1 Services Monitoring--" & ShowServices(2, nIndex) & " stopped, but send-eMail for this service=" & bECs(nIndex).ToString, 888)
            Exit Sub
        Else
            If nReportedSvc = nIndex Then Exit Sub
            PostEventToSystemLog(0, "OBDANIA® Job-1 Services Monitoring--" & "email send to " & sEmailAddresses1 & "--(index=" & nIndex.ToString & ") " & ShowServices(2, nIndex) & " stopped--Send Email=" & bECs(nIndex).ToString, 889)
            nReportedSvc = nIndex
            sb = "On computer " & sMachineName & "," & vbCrLf
            sb = sb & "Monitored service " & ShowServices(1, nIndex) & "=" & ShowServices(2, nIndex) & " stopped." & vbCrLf
            ' Hours and minutes are not padded, so 9:05 reads "9:5".
            sb = sb & "Date/time=" & Now.Date & " at " & Now.TimeOfDay.Hours & ":" & Now.TimeOfDay.Minutes & vbCrLf
            sb = sb & "Escalation will occur in " & nEscalateInterval.ToString & " minutes."

            ' Kept for the escalation mail, which quotes it as the stop time.
            StoppedAt = Today.Date & " at " & Now.TimeOfDay.Hours & ":" & Now.TimeOfDay.Minutes

            bEscalated = False
            ' Once started, the escalation timer fires every nEscalateInterval minutes. Its
            ' handler sends only while bEscalated is False, and sets it when it does.
            MyBTimer.Enabled = True
            nAttempt = 0

NextAttemptMgr1:
            If sEmailAddresses1 <> "" And sEmailAddresses1 <> Nothing Then
                nAttempt += 1
                'send email
                bEmailSuccess = SMTPSendMail(sFromEmailAddress, sEmailAddresses1, sSubject, sb, False, sEmailServerIP)

                If bEmailSuccess = True Then
                    PostEventToSystemLog(0, "OBDANIA® Job-1 Services Monitoring--" & "email was sent to " & sEmailAddresses1 & "--" & ShowServices(2, nIndex) & " stopped", 907)
                    nAttempt = 0
                Else
                    ' Tries are counted before each send. The fourth failure leaves nAttempt at 4,
                    ' which is more than 3, so that address is given up and the next one starts
                    ' from 0.
                    If nAttempt > 3 Then
                        nAttempt = 0
                        GoTo NextEmailTo
                    End If
                    GoTo NextAttemptMgr1
                End If
            End If
            nAttempt = 0
NextEmailTo:
            If sEmailAddresses2 <> "" And sEmailAddresses2 <> Nothing Then
                nAttempt += 1
                'send email
                bEmailSuccess = SMTPSendMail(sFromEmailAddress, sEmailAddresses2, sSubject, sb, False, sEmailServerIP)

                If bEmailSuccess = True Then
                    PostEventToSystemLog(0, "OBDANIA® Job-1 Services Monitoring--" & "email was sent to " & sEmailAddresses2 & "--" & ShowServices(2, nIndex) & " stopped", 882)
                    nAttempt = 0
                Else
                    ' The same four-try limit written the other way round: retry while nAttempt is
                    ' at most 3.
                    If nAttempt <= 3 Then
                        GoTo NextEmailTo
                    End If
                    nAttempt = 0
                End If
            Else
                nAttempt = 0
            End If

NextEmailTo3:
            If sEmailAddresses3 <> "" And sEmailAddresses3 <> Nothing Then
                nAttempt += 1
                bEmailSuccess = SMTPSendMail(sFromEmailAddress, sEmailAddresses3, sSubject, sb, False, sEmailServerIP)

                If bEmailSuccess = True Then
                    PostEventToSystemLog(0, "OBDANIA® Job-1 Services Monitoring--" & "email was sent to " & sEmailAddresses3 & "--" & ShowServices(2, nIndex) & " stopped", 897)
                Else
                    If nAttempt <= 3 Then
                        GoTo NextEmailTo3
                    End If
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Sends the restart mail, but only for the slot held in nReportedSvc; a restart of any other
    ''' slot returns at once. It stops the escalation timer, clears the reported slot and mails the
    ''' three regular addresses with up to four tries each. Only if escalation already happened does
    ''' it also mail the three escalation addresses. It then clears bEscalated.
    ''' </summary>
    Private Sub CancelEmails(ByVal nindex As Short)
        Dim nAttempt As Short
        Dim bEmailSuccess As Boolean
        Dim sb As String = ""
        Dim sSubject As String = "OBDANIA® JOB-1 Monitored Service Has Restarted"

        If Not nReportedSvc = nindex Then Exit Sub

        ' Stopped before any mail goes out, so the escalation cannot fire for a service that is
        ' running again.
        MyBTimer.Enabled = False

        nAttempt = 0
        If bECs(nindex) = False Then Exit Sub
        sb = "On computer " & sMachineName & "," & vbCrLf
        sb = sb & "Monitored service " & ShowServices(1, nindex) & "=" & ShowServices(2, nindex) & " restarted." & vbCrLf
        ' TimeString gives 24-hour "HH:mm:ss" text, unlike the unpadded hour and minute used in
        ' the stop mail.
        sb = sb & "Date/time=" & Today.Date & " at " & TimeString & vbCrLf
        StoppedAt = Today.Date & " at " & Now.TimeOfDay.Hours & ":" & Now.TimeOfDay.Minutes
        nReportedSvc = -1
        nAttempt = 0
NextAttemptMgr2:
        If sEmailAddresses1 <> "" And sEmailAddresses1 <> Nothing Then
            nAttempt += 1
            'send email
            bEmailSuccess = SMTPSendMail(sFromEmailAddress, sEmailAddresses1, sSubject, sb, False, sEmailServerIP)

            If bEmailSuccess = True Then
                PostEventToSystemLog(0, "OBDANIA® Job-1 Services Monitoring--" & "email was sent to " & sEmailAddresses1 & "--" & ShowServices(2, nindex) & " restarted", 972)
                nAttempt = 0
            Else
                If nAttempt <= 3 Then
                    GoTo NextAttemptMgr2
                End If
                nAttempt = 0
            End If
        Else
            nAttempt = 0
        End If
NextEmailTo2:
        If sEmailAddresses2 <> "" And sEmailAddresses2 <> Nothing Then
            nAttempt += 1
            bEmailSuccess = SMTPSendMail(sFromEmailAddress, sEmailAddresses2, sSubject, sb, False, sEmailServerIP)

            If bEmailSuccess = True Then
                PostEventToSystemLog(0, "OBDANIA® Job-1 Services Monitoring--" & "email was sent to " & sEmailAddresses2 & "--" & ShowServices(2, nindex) & " restarted", 882)
                nAttempt = 0
            Else
                If nAttempt <= 3 Then GoTo NextEmailTo2
                nAttempt = 0
            End If
        Else
            nAttempt = 0
        End If
NextEmailTo3:
        If sEmailAddresses3 <> "" And sEmailAddresses3 <> Nothing Then
            nAttempt += 1
            bEmailSuccess = SMTPSendMail(sFromEmailAddress, sEmailAddresses3, sSubject, sb, False, sEmailServerIP)

            If bEmailSuccess = True Then
                PostEventToSystemLog(0, "OBDANIA® Job-1 Services Monitoring--" & "email was sent to " & sEmailAddresses3 & "--" & ShowServices(2, nindex) & " restarted", 897)
            Else
                If nAttempt <= 3 Then
                    GoTo NextEmailTo3
                End If
            End If
        End If
        nAttempt = 0
NextEscEmailTo:
        ' When bEscalated is False, these three blocks send nothing. The attempt count still rises
        ' once here and is reset below.
        If sEscalateEmailAddress <> "" And sEscalateEmailAddress <> Nothing Then
            nAttempt += 1
            If bEscalated Then
                bEmailSuccess = SMTPSendMail(sFromEmailAddress, sEscalateEmailAddress, sSubject, sb, False, sEmailServerIP)

                If bEmailSuccess = True Then
                    PostEventToSystemLog(0, "OBDANIA® Job-1 Services Monitoring--" & "Cancel escalation email was sent to " & sEscalateEmailAddress & "--" & ShowServices(2, nindex) & " restarted", 1017)
                    nAttempt = 0
                    GoTo NextEscEmailTo2
                Else
                    If nAttempt <= 3 Then
                        GoTo NextEscEmailTo
                    End If
                    nAttempt = 0
                    GoTo NextEscEmailTo2
                End If
            End If
        End If
        nAttempt = 0
NextEscEmailTo2:
        If sEscalateEmailAddress2 <> "" And sEscalateEmailAddress2 <> Nothing Then
            If bEscalated Then
                nAttempt += 1
                bEmailSuccess = SMTPSendMail(sFromEmailAddress, sEscalateEmailAddress2, sSubject, sb, False, sEmailServerIP)

                If bEmailSuccess = True Then
                    PostEventToSystemLog(0, "OBDANIA® Job-1 Services Monitoring--" & "Cancel escalation email was sent to " & sEscalateEmailAddress2 & "--" & ShowServices(2, nindex) & " restarted", 882)
                    nAttempt = 0
                    GoTo NextEscEmailTo3
                Else
                    If nAttempt <= 3 Then GoTo NextEscEmailTo2
                    nAttempt = 0
                    GoTo NextEscEmailTo3
                End If
            End If
        End If
        nAttempt = 0
NextEscEmailTo3:
        If sEscalateEmailAddress3 <> "" And sEscalateEmailAddress3 <> Nothing Then
            If bEscalated Then
                nAttempt += 1
                bEmailSuccess = SMTPSendMail(sFromEmailAddress, sEscalateEmailAddress3, sSubject, sb, False, sEmailServerIP)

                If bEmailSuccess = True Then
                    PostEventToSystemLog(0, "OBDANIA® Job-1 Services Monitoring--" & "Cancel escalation email was sent to " & sEscalateEmailAddress3 & "--" & ShowServices(2, nindex) & " restarted", 897)
                Else
                    If nAttempt <= 3 Then GoTo NextEscEmailTo3
                End If
            End If
        End If
        nReportedSvc = -1
        bEscalated = False

    End Sub

    ''' <summary>
    ''' Runs on each firing of the escalation timer. It sends only when a slot is reported, that
    ''' slot has mail switched on and escalation has not already happened. bEscalated is set before
    ''' sending, so later firings return at once until CancelEmails or a new HandleEmails clears it.
    ''' The escalation addresses are mailed first, then the regular addresses get the same text.
    ''' </summary>
    Private Sub myBtimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        Dim nAttempt As Short
        Dim sb As String = ""
        Dim sSubject As String = "OBDANIA® JOB-1 ESCALATION!  A monitored service has stopped on " & sMachineName
        nAttempt = 0
        If nReportedSvc < 0 Then
            Exit Sub
        End If
        If bECs(nReportedSvc) = False Then
            Exit Sub
        End If
        If bEscalated Then Exit Sub
        sb = "On computer " & sMachineName & "," & vbCrLf
        sb = sb & "Monitored service " & ShowServices(1, nReportedSvc) & "=" & ShowServices(2, nReportedSvc) & " stopped." & vbCrLf
        sb = sb & "Stopped at " & StoppedAt & vbCrLf
        sb = sb & "Now=" & Today.Date & " at " & TimeString & vbCrLf
        ' Empty address fields still add their line breaks, so the list always has three lines.
        sb = sb & "Emails about this problem were sent to:" & vbCrLf & sEmailAddresses1 & vbCrLf & sEmailAddresses2 & vbCrLf & sEmailAddresses3 & vbCrLf
        sb = sb & vbCrLf & "This escalation is the last email Job-1 will send."
        bEscalated = True
        nAttempt = 0
NextEscEmailTo1:
        If sEscalateEmailAddress <> "" And sEscalateEmailAddress <> Nothing Then
            nAttempt += 1
            If SMTPSendMail(sFromEmailAddress, sEscalateEmailAddress, sSubject, sb, False, sEmailServerIP) Then
                PostEventToSystemLog(0, "OBDANIA® Job-1 Services Monitoring--" & "Escalation email was sent to " & sEscalateEmailAddress & "--" & ShowServices(2, nReportedSvc) & " stopped", 1079)
            Else
                ' A failed address is retried while nAttempt is at most 3.
                If nAttempt <= 3 Then GoTo NextEscEmailTo1
                nAttempt = 0
            End If
        Else
            nAttempt = 0
        End If
NextEscEmailTo2:
        If sEscalateEmailAddress2 <> "" And sEscalateEmailAddress2 <> Nothing Then
            nAttempt += 1
            If SMTPSendMail(sFromEmailAddress, sEscalateEmailAddress2, sSubject, sb, False, sEmailServerIP) Then
                PostEventToSystemLog(0, "OBDANIA® Job-1 Services Monitoring--" & "escalation email was sent to " & sEscalateEmailAddress2 & "--" & ShowServices(2, nReportedSvc) & " stopped", 882)
            Else
                If nAttempt <= 3 Then GoTo NextEscEmailTo2
                nAttempt = 0
            End If
        Else
            nAttempt = 0
        End If
NextEscEmailTo3:
        If sEscalateEmailAddress3 <> "" And sEscalateEmailAddress3 <> Nothing Then
            nAttempt += 1
            If SMTPSendMail(sFromEmailAddress, sEscalateEmailAddress3, sSubject, sb, False, sEmailServerIP) Then
                PostEventToSystemLog(0, "OBDANIA® Job-1 Services Monitoring--" & "escalation email was sent to " & sEscalateEmailAddress3 & "--" & ShowServices(2, nReportedSvc) & " stopped", 897)
            Else
                If nAttempt <= 3 Then GoTo NextEscEmailTo3
            End If
        End If
        nAttempt = 0
NextEmailTo:
        If sEmailAddresses1 <> "" And sEmailAddresses1 <> Nothing Then
            nAttempt += 1
            If SMTPSendMail(sFromEmailAddress, sEmailAddresses1, sSubject, sb, False, sEmailServerIP) Then
                PostEventToSystemLog(0, "OBDANIA® Job-1 Services Monitoring--" & "email was sent to " & sEmailAddresses1 & "--" & ShowServices(2, nReportedSvc) & " stopped", 1124)
                ' The timer is switched off only after the first regular address accepts the mail.
                ' Otherwise it keeps firing, and each firing returns at the bEscalated check.
                MyBTimer.Enabled = False
                nAttempt = 0
            Else
                If nAttempt <= 3 Then GoTo NextEmailTo
                nAttempt = 0
            End If
        Else
            nAttempt = 0
        End If
NextEmailTo2:
        If sEmailAddresses2 <> "" And sEmailAddresses2 <> Nothing Then
            nAttempt += 1
            If SMTPSendMail(sFromEmailAddress, sEmailAddresses2, sSubject, sb, False, sEmailServerIP) Then
                PostEventToSystemLog(0, "OBDANIA® Job-1 Services Monitoring--" & "email was sent to " & sEmailAddresses2 & "--" & ShowServices(2, nReportedSvc) & " stopped", 882)
                nAttempt = 0
            Else
                If nAttempt <= 3 Then GoTo NextEmailTo2
                nAttempt = 0
            End If
        Else
            nAttempt = 0
        End If
NextEmailTo3:
        If sEmailAddresses3 <> "" And sEmailAddresses3 <> Nothing Then
            nAttempt += 1
            If SMTPSendMail(sFromEmailAddress, sEmailAddresses3, sSubject, sb, False, sEmailServerIP) Then
                PostEventToSystemLog(0, "OBDANIA® Job-1 Services Monitoring--" & "email was sent to " & sEmailAddresses3 & "--" & ShowServices(2, nReportedSvc) & " stopped", 897)
            Else
                If nAttempt <= 3 Then GoTo NextEmailTo3
            End If
        End If
    End Sub
    ''' <summary>
    ''' Rewrites the status file after every poll when a path is set. Opening is retried at once,
    ''' with no pause, up to 1024 times. If the last try fails, the problem is logged once per
    ''' outage and this poll's states are not written. When the file opens again after an outage, a
    ''' recovery entry is logged.
    ''' </summary>
    Private Sub WriteOutputFile()
        Dim nRecCount As Long = 0
        'first test to see if there is a path to write the output file

        If sOutputFromServicePath = "" Or sOutputFromServicePath = Nothing Then Exit Sub
tryagain:
        ' Closes file number 6 in case an earlier write left it open, before opening it again.
        FileClose(6)
        Try
            ' Output mode replaces the previous contents. LockWrite keeps other processes from
            ' writing while the file is open.
            FileOpen(6, sOutputFromServicePath, OpenMode.Output, OpenAccess.Write, OpenShare.LockWrite)
            If bReportedNetwork Then
                PostEventToSystemLog(0, "OBDANIA® Job-1 Services Monitoring -- network connection is back working" & vbCrLf, 1096)
            End If
            bReportedNetwork = False
        Catch ex As Exception
            nRecCount += 1
            ' nRecCount counts failed opens. The 1024th failure makes it 1024, which is not below
            ' 1024, so the method gives up.
            If nRecCount < 1024 Then
                GoTo tryagain
            End If
            If Not bReportedNetwork Then
                PostEventToSystemLog(2, "OBDANIA® Job-1 Services Monitoring Unable to write output file " & sOutputFromServicePath & vbCrLf & Err.Description, 1097)
            End If
            bReportedNetwork = True
            FileClose(6)
            Exit Sub

        End Try
        Try
            Print(6, "<ID>OBDANIA®--Job-1</ID>" & vbCrLf)
            Print(6, "<MN>" & sMachineName & "</MN>" & vbCrLf)
            ' Date and time parts are not padded. The fifth of March is written as 3/5 followed by
            ' the year, and the next line writes 9:05:07 as 9:5:7.
            Print(6, "<DA>" & Today.Date.Month.ToString & "/" & Today.Date.Day.ToString & "/" & Today.Date.Year.ToString & "</DA>" & vbCrLf)
            Print(6, "<TOD>" & DateAndTime.TimeOfDay.Hour.ToString & ":" & DateAndTime.TimeOfDay.Minute.ToString & ":" & DateAndTime.TimeOfDay.Second.ToString & "</TOD>" & vbCrLf)
            Print(6, "<TI>" & nTimerInterval.ToString & "</TI>" & vbCrLf)
            ' nRecCount is reused here as the slot counter. Each line holds the label from row 2
            ' and the state code from row 4, so slot 3 labelled "Web" and stopped gives "<3>Web =
            ' 3</3>".
            For nRecCount = 0 To MAXMONITORING - 1
                Print(6, "<" & nRecCount.ToString & ">" & ShowServices(2, nRecCount) & " = " & ShowServices(4, nRecCount) & "</" & nRecCount.ToString & ">" & vbCrLf)
            Next
            Print(6, "<IDEnd>OBDANIA®--Job-1</IDEnd>" & vbCrLf)

            FileClose(6)
        Catch
            ' A write error after a good open is logged every time, unlike failed opens, which are
            ' logged once per outage.
            PostEventToSystemLog(2, "OBDANIA® Job-1 Services Monitoring Unable to write output file " & sOutputFromServicePath & vbCrLf & Err.Description, 1115)
            FileClose(6)
        End Try
        FileClose(6)

    End Sub
End Class
