' Runs as a Windows service that watches status files dropped by remote machines and emails people
' when a machine stops reporting. SetupService reads the fixed configuration file through
' LoadConfigurationFromFile and ParseConfigData. A one-shot startup timer then enables the scan
' timer, whose handler walks the output folder in GetFilesInPath and parses each file with
' ParseJob1Data. A machine whose last report is more than three of its intervals old is alerted
' through HandleEmails and recorded in sReported, and a later fresh report sends the cleared
' notice through HandleCCEmails. Two more timers send escalation mail, one for silent machines and
' one for unreadable files.
Imports System.ComponentModel
Imports System.ServiceProcess
Imports System.IO
Imports System.Security
Imports System.Security.Permissions

Imports System.Timers


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class Job1SrvrMonSvc
    Inherits System.ServiceProcess.ServiceBase

    'configuration variables
    Const CONFIGFILEPATH As String = "c:\Program files\Common Files\Services\Job1Service.cfg"
    Const PRODUCTNAMEIS As String = "Job-1"
    ''' <summary>
    ''' Upper index for the ShowServices columns and for bECs and bLastLightGreen, so each of these
    ''' holds 46 entries, 0 to 45.
    ''' </summary>
    Const MAXMONITORING As Short = 45
    Private bBetaDeath As Boolean = False
    Private nBetaDeathMonth As Integer
    Private nBetaDeathYear As Integer
    Private IHSwebsiteURL As String = "www.OBDANIA.example"
    Private nTimerInterval As Integer = 30000
    Private bDemoVersion As Boolean
    Private bReportedNetwork As Boolean
    Dim bFailureEmailSent As Boolean
    Private sWorkPath As String
    Private sInputFileNameExt As String
    Private sInputFilePath As String
    ''' <summary>
    ''' Text of the last file-open failure in GetFilesInPath. The header-failure alert, the
    ''' file-fail log lines, HandleCCEmails' log line and myBtimer_Elapsed read it as it stands, so
    ''' it can describe an earlier failure.
    ''' </summary>
    Private sErrorIs As String
    Dim bResult As Boolean
    ''' <summary>
    ''' Untyped table of 5 rows by 46 columns. ParseConfigData fills rows 0 to 2, columns 0 to 44,
    ''' from the L0-n, L1-n and L2-n tags.
    ''' </summary>
    Dim ShowServices(4, MAXMONITORING)
    Dim nShowThisNumber As Short
    Dim nMaxToShow As Short = MAXMONITORING
    Dim sMachineName As String
    Dim bKillit As Boolean = False
    Dim nServiceIndex As Integer = 0
    Dim sBackupFilePath As String
    Dim sBackupFilePathToLoad As String
    Dim bWriteBackup As Boolean
    Dim bReadBackup As Boolean
    Dim nMonitoring As Short = 0
    Dim sK As String
    Dim shold As String
    Private sRegKey As String
    Private sAppName As String
    Private sSectionName As String
    Private B2T As Long
    Private B2L As Long
    Private B2TA As Long
    Private B2LA As Long
    Dim bMoving As Boolean = False
    Dim bVerticalFormat As Boolean = False
    Dim bRecenter As Boolean = False
    Dim sEmailAddresses1 As String
    Dim sEmailAddresses2 As String
    Dim sEmailAddresses3 As String
    ''' <summary>
    ''' Set per index by the BECn config tags, and True only when the value is exactly "1".
    ''' </summary>
    Dim bECs(MAXMONITORING) As Boolean
    Dim nEscalateInterval As Short
    ''' <summary>
    ''' Escalation contacts used by both escalation timers and by the second cleared notice. A blank
    ''' entry skips that address's send loop.
    ''' </summary>
    Dim sEscalateEmailAddress As String = ""
    Dim sEscalateEmailAddress2 As String = ""
    Dim sEscalateEmailAddress3 As String = ""
    Dim bLastLightGreen(MAXMONITORING) As Boolean
    Dim bEscalated As Boolean = False
    Dim sFromEmailAddress As String = ""
    ''' <summary>
    ''' Minutes to wait after start before scanning. The SDL tag overrides it, and SetupService
    ''' turns 0 back into 5.
    ''' </summary>
    Dim nStartupDelay As Short = 5
    ''' <summary>
    ''' Host handed to SmtpClient for every message until the EIP tag replaces it.
    ''' </summary>
    Dim sEmailServerIP As String = "127.127.127.0"
    ''' <summary>
    ''' Date and time text stamped by HandleEmails, HandleEmailsFileFail and HandleCCEmails;
    ''' myBtimer_Elapsed and the second cleared notice quote it.
    ''' </summary>
    Dim StoppedAt As String
    Dim nReportedSvc As Short
    Dim bLoading As Boolean
    Dim nMyOpacity As Short
    Dim bWriteBackupFile As Boolean
    Dim bLoadBackupFile As Boolean
    Dim sBackupFileToWrite As String
    Dim bShowFullTechInfo As Boolean
    Dim sCallSupportInfo As String
    Dim sMaxMonitoring = MAXMONITORING  'default to autoset only
    Dim bServicesStopped As Boolean
    ''' <summary>
    ''' Set from the OPF tag. Only its folder part, up to the last backslash, is used to find status
    ''' files.
    ''' </summary>
    Dim sOutputFromServicePath As String = ""

    'work variables--common to all threads
    Dim sFindFilesInThisPath As String = ""
    ''' <summary>
    ''' The sThere fields hold the status file being scanned and are filled by ParseJob1Data. They
    ''' are not reset between files, so a file that lacks a tag keeps the previous file's value.
    ''' myDtimer_Elapsed also overwrites sThereMachineName with the machine it escalates.
    ''' </summary>
    Dim sThereMachineName As String
    Dim sThereDate As String
    Dim sThereTOD As String
    Dim nHourThen As Short
    Dim nMinuteThen As Short
    Dim nSecondsThen As Short
    Dim nMonthThen As Short
    Dim nDayThen As Short
    Dim nYearThen As Short
    ''' <summary>
    ''' The reporting machine's TI value, counted in seconds: GetFilesInPath adds three of them to
    ''' the report's seconds to set the deadline.
    ''' </summary>
    Dim nThereTimerInterval As Short
    Dim sErrorMessage As String = ""
    ''' <summary>
    ''' Alert table. Column 0 holds a machine name; column 1 holds "0" until that machine is
    ''' escalated and "1" after. HandleEmails appends, myDtimer_Elapsed flags, and HandleCCEmails
    ''' with ClearReported removes.
    ''' </summary>
    Dim sReported(100, 2) As String
    ''' <summary>
    ''' Index of the last used sReported row; -1 means no machine is under alert, so loops over 0 To
    ''' nReported do nothing.
    ''' </summary>
    Dim nReported As Short = -1
    ''' <summary>
    ''' Filled from the L0-45 and L1-45 config tags. SetupService requires element 0 to equal a
    ''' fixed literal and otherwise stops the process.
    ''' </summary>
    Dim sServiceCheck(2) As String


    ''' <summary>
    ''' Built once in Main, before ServiceBase.Run hands control to the service controller.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        '
        ' This call is required by the Component Designer.
        '
        InitializeComponent()
    End Sub

    ' The main entry point for the process
    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ServicesToRun = New System.ServiceProcess.ServiceBase() {New Job1SrvrMonSvc()}

        ' Run blocks for the life of the process and dispatches start and stop requests to OnStart
        ' and OnStop.
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    ' Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.  Do not modify it
    ' using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.AutoLog = False
        Me.CanPauseAndContinue = True
        Me.CanShutdown = True
        Me.ServiceName = "Job1SrvrMonSvc"
    End Sub

    ' Dispose of objects that need it here.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' components is never assigned in this class, so in practice only MyBase.Dispose does work
        ' here.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If

        Call MyBase.Dispose(disposing)
    End Sub

    ' Start this service.

    Protected Overrides Sub OnStart(ByVal args() As String)
        ' OnStart returns once the startup timer is armed, so the service controller sees the
        ' start complete before any scan runs.
        SetupService()
    End Sub

    Protected Overrides Sub OnStop()
        ' CloseService writes the stop entry; AutoLog is off, so the service controller does not
        ' write one.
        CloseService()
    End Sub

    ''' <summary>
    ''' MyATimer drives the scans, MyBTimer escalates file failures, MyCTimer waits out the startup
    ''' delay and MyDTimer escalates silent machines. They are declared WithEvents but wired by
    ''' AddHandler in SetupService.
    ''' </summary>
    Private WithEvents MyATimer As System.Timers.Timer
    Private WithEvents MyBTimer As System.Timers.Timer
    Private WithEvents MyCTimer As System.Timers.Timer
    Private WithEvents MyDTimer As System.Timers.Timer


    Public Sub SetupService()
        MyATimer = New Timers.Timer()
        MyBTimer = New Timers.Timer()
        MyCTimer = New Timers.Timer
        MyDTimer = New Timers.Timer
        ' Handlers are attached before any timer is enabled, so no Elapsed event can arrive
        ' unhandled.
        AddHandler MyATimer.Elapsed, AddressOf Me.myAtimer_Elapsed
        AddHandler MyBTimer.Elapsed, AddressOf Me.myBtimer_Elapsed
        AddHandler MyCTimer.Elapsed, AddressOf Me.myCtimer_Elapsed
        AddHandler MyDTimer.Elapsed, AddressOf Me.myDtimer_Elapsed
        ' Written before the configuration is read, so it appears even when the service then stops
        ' for a bad config file.
        PostEventToSystemLog(0, "OBDANIA® Job1 Server Monitor Service started--this is a normal, OK event.", 70)


        MyATimer.Interval = 60000
        ' Each scan turns MyATimer back on when it ends, so scans never overlap.
        MyATimer.AutoReset = False
        ' The configuration must load before the intervals below are set, since SDL and EI come
        ' from it. A bad header returns with sServiceCheck unset; an unreadable or truncated file
        ' ends the process inside the loader.
        LoadConfigurationFromFile()
        ' The L0-45 value must equal this literal. Anything else, including no value at all, logs
        ' an error and ends the process through Dispose and End before any timer starts.
        If sServiceCheck(0) <> "Wca" Then 'also did it load at all?
            PostEventToSystemLog(2, "OBDANIA® Job-1 Server Monitor Service--config file is corrupt...rerun your Job-1 Service Configuration." & vbCrLf & sK & vbCrLf & Err.Description, 319)
            Me.Dispose()
            End
        End If

        If nStartupDelay = 0 Then
            nStartupDelay = 5
        End If
        ' A missing, zero or negative EI falls back to 30 minutes, as in Job1Service.
        If nEscalateInterval <= 0 Then nEscalateInterval = 30
        ' Both settings are in minutes. Example: the default 5 gives 300000 ms before the first
        ' scan, and an EI of 15 gives 900000 ms between escalations, of silent machines and of
        ' file failures alike.
        MyCTimer.Interval = nStartupDelay * 60 * 1000
        ' MyDTimer and MyBTimer keep AutoReset at its default, so once enabled they fire every EI
        ' minutes until a successful send to the first primary address turns them off.
        MyDTimer.Interval = nEscalateInterval * 60 * 1000
        MyBTimer.Interval = nEscalateInterval * 60 * 1000

        ' Only the startup timer starts here; the scan timer waits for myCtimer_Elapsed.
        MyCTimer.Enabled = True

    End Sub

    Private Sub CloseService()
        PostEventToSystemLog(0, "OBDANIA® Job1 Server Monitor Service stopped", 75)
        Me.Finalize()
    End Sub

    ''' <summary>
    ''' One-shot startup handler: disposing MyCTimer after its first Elapsed keeps it from firing
    ''' again. Enabling MyATimer starts its 60000 ms countdown, so the first scan comes one minute
    ''' after the delay ends. Example: SDL 5 puts the first scan about 6 minutes after start.
    ''' </summary>
    Private Sub myCtimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        MyATimer.Enabled = True
        PostEventToSystemLog(0, "OBDANIA® Job-1 Services Monitoring startup delay expired--monitoring begins. (This is normal & OK.)", 233)
        MyCTimer.Dispose()
    End Sub

    ''' <summary>
    ''' eType picks the entry kind: 0 gives Information, 1 Warning, 2 Error, and any other value
    ''' also Error. nErrNum becomes the entry's event ID. A new EventLog object is opened and closed
    ''' on each call.
    ''' </summary>
    Private Sub PostEventToSystemLog(ByVal eType As Short, ByVal sMessage As String, ByVal nErrNum As Integer)
        Dim EventLog As New System.Diagnostics.EventLog("Application", My.Computer.Name, "OBDANIA® Job1 Server Monitor Service")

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

    End Sub


    Private Sub myAtimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        Dim nLastBackslash As Integer
        ' The folder is derived again from the OPF path on every tick. Example: "D:\Mon\out.txt"
        ' gives "D:\Mon\", keeping the trailing backslash that GetFilesInPath joins to file names.
        ' A path without a backslash leaves the previous folder in place.
        nLastBackslash = InStrRev(sOutputFromServicePath, "\")
        If nLastBackslash > 0 Then sFindFilesInThisPath = Mid(sOutputFromServicePath, 1, nLastBackslash)
        ' The timer is turned back on even after a scan that throws.
        Try
            GetFilesInPath()
        Finally
            Try
                MyATimer.Enabled = True  'triggers self next time

            Catch ex As Exception
                ' If re-enabling throws, no further scan is scheduled, and this entry is the only
                ' trace of it.
                PostEventToSystemLog(0, "OBDANIA® Job1 Server Monitor Service stopped--Timer trouble", 775)

            End Try
        End Try


    End Sub

    ''' <summary>
    ''' Scans every file in sFindFilesInThisPath once per tick. Each file is opened on channel 4,
    ''' checked for the header and read line by line into the sThere fields. The report time plus
    ''' three intervals is then compared with now, to alert a silent machine or clear a recovered
    ''' one.
    ''' </summary>
    Private Function GetFilesInPath() As Int64

        Dim lWorking As Int64
        Dim lWorking2 As Int64
        Dim lF As Int64
        Dim i As Short
        Dim sLine As String
        Dim x As String
        Dim j As Integer
        Dim nCounter As Short = 0

        ' Now is read here, before the loop, so every file in one pass is judged against the same
        ' minute.
        Dim nNowHR As Short = Now.TimeOfDay.Hours
        Dim nNowMIN As Short = Now.TimeOfDay.Minutes
        Dim nNowMO As Short = Today.Date.Month
        Dim nNowD As Short = Today.Date.Day
        Dim nNowY As Short = Today.Date.Year
        Dim nIndex As Integer
        sErrorMessage = ""
        ' Month lengths, indexed 0 for January through 11 for December, used by the date carry
        ' below.
        Dim days_in_month(12) As Object
        days_in_month(0) = 31
        days_in_month(1) = 28
        days_in_month(2) = 31
        days_in_month(3) = 30
        days_in_month(4) = 31
        days_in_month(5) = 30
        days_in_month(6) = 31
        days_in_month(7) = 31
        days_in_month(8) = 30
        days_in_month(9) = 31
        days_in_month(10) = 30
        days_in_month(11) = 31
        Dim nLeapYear As Integer
        ' Example: 2024 Mod 4 = 0 gives February 29 days, and 2023 gives 28. The year tested is
        ' the current year, nNowY, not the report's year.
        nLeapYear = nNowY Mod 4
        If nLeapYear = 0 Then
            days_in_month(1) = 29
        End If

        bFailureEmailSent = False

        ' GetFiles lists only the top folder, not subfolders. Every file there is treated as a
        ' status file, and one that fails the header check raises a file-failure alert.
        For Each sFileName As String In My.Computer.FileSystem.GetFiles(sFindFilesInThisPath)

            sInputFileNameExt = My.Computer.FileSystem.GetName(sFileName)

            'avoid trying to read a file still being written
            nCounter = 0
over:
            ' Each failed open retries at once through GoTo over, with no pause. On the 5001st
            ' failure the file-failure alert goes out, and Exit For abandons the rest of this
            ' scan, including files not yet read.
            Try
                nCounter += 1
                ' Channel 4 is shared with the config loader. It may still hold the previous file
                ' if that file was skipped after the header check, so it is closed before every
                ' open.
                FileClose(4)
                FileOpen(4, sFindFilesInThisPath & sInputFileNameExt, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
            Catch ex As Exception
                ' Closing again in the Catch keeps channel 4 free for the retry.
                FileClose(4)
                If nCounter > 5000 Then
                    sErrorIs = "The Job1 Server Monitoring Service failed to open the monitoring file from the servers. ERROR:" & Err.Description
                    HandleEmailsFileFail(sInputFileNameExt, sErrorIs)
                    Exit For 'don't continue
                End If
                GoTo over
            End Try


            'Input Statement and File Header checks
            sLine = LineInput(4)
            ' The first line must be exactly this header. On a mismatch the scan goes on with the
            ' next file. The file stays open on channel 4 until the FileClose that precedes the
            ' next FileOpen.
            If sLine <> "<ID>OBDANIA®--Job-1</ID>" Then  'bogus file, skip it and move on (in this thread)
                PostEventToSystemLog(2, "OBDANIA® Job-1 Server Monitoring Service -- File " & sInputFileNameExt & " is not a valid Job1 File. (268)", 90)
                ' The alert body takes sErrorIs as the last open failure left it. Each call also
                ' re-enables MyBTimer for a file-failure escalation.
                HandleEmailsFileFail(sInputFileNameExt, sErrorIs & " (268)")
                Continue For
            End If

            ' Lines after the header are parsed until the end marker; a file without the marker is
            ' read to end of file instead. The marker itself never reaches ParseJob1Data.
            While Not EOF(4)
                sLine = LineInput(4)
                If sLine = "<IDEnd>OBDANIA®--Job-1</IDEnd>" Then
                    ' The end marker closes the file here and jumps past the fallback close below.
                    FileClose(4)
                    GoTo FileClosed
                End If

                ' ParseJob1Data keeps an open tag across calls, so one value can span several
                ' lines.
                ParseJob1Data(sLine)


            End While
            FileClose(4)

FileClosed:

            ' sThereTOD is split on colons. Example: "14:05:05" has its first colon at 3, giving
            ' hour 14; the next colon at 6 gives minute Mid(4, 2) = 5; the rest from position 7
            ' gives second 5. Val turns a non-numeric piece into 0.
            lF = InStr(sThereTOD, ":")
            nHourThen = Val(Mid(sThereTOD, 1, lF - 1))
            lWorking = lF + 1
            nIndex = lWorking
            lF = InStr(nIndex, sThereTOD, ":")
            If lF <= 0 Then
                lF = Len(sThereTOD) + 1 'no seconds component
            End If
            nMinuteThen = Val(Mid(sThereTOD, lWorking, lF - lWorking))
            lWorking = lF + 1
            lF = Len(sThereTOD)
            nSecondsThen = Val(Mid(sThereTOD, lWorking, lF - lWorking + 1))


            ' The date is read as month/day/year. Example: "3/7/2024" gives month 3, and the rest,
            ' "7/2024", gives day 7 and year 2024. The month is converted implicitly rather than
            ' through Val, so a non-numeric month throws instead of becoming 0.
            lF = InStr(sThereDate, "/")
            nMonthThen = Mid(sThereDate, 1, lF - 1)
            x = Mid(sThereDate, lF + 1, Len(sThereDate) - lF)
            lF = InStr(x, "/")
            nDayThen = Val(Mid(x, 1, lF - 1))
            nYearThen = Val(Mid(x, lF + 1, Len(x) - lF))

            ' The deadline is the report time plus three of the machine's intervals, counted in
            ' seconds. Example: a report at 14:05:05 with TI 80 gives i = 5 + 240 = 245; the loop
            ' below takes 60 four times, leaving i = 5 and minute 9, so the deadline is 14:09:05.
            i = nSecondsThen + (nThereTimerInterval * 3)
            Dim nFutureMin As Short
            nFutureMin = nMinuteThen
            Dim nFutureHr As Short
            nFutureHr = nHourThen


            'now make sure timer interval plus padding (60 seconds) is correct
            While i > 60
                i -= 60
                nFutureMin += 1
            End While

            ' Minutes carry into hours the same way. Because the tests use > rather than >=, a
            ' value left at exactly 60 goes to t2's TimeSpan, which carries it into the next unit.
            While nFutureMin > 60
                nFutureMin -= 60
                nFutureHr += 1
            End While

            ' The date parts start from the report's date, and only the carries below move them.
            Dim nFutureDay As Short = nDayThen
            Dim nFutureMonth As Short = nMonthThen
            Dim nFutureYear As Short = nYearThen
            While nFutureHr > 24
                nFutureHr -= 24
                nFutureDay += 1
            End While

            ' Days carry into months using the current year's table. Example: day 32 of month 12
            ' subtracts 31 to give day 1, adds 12 \ 12 = 1 to the year and sets month 12 Mod 12 +
            ' 1 = 1. For months 1 to 11, month \ 12 is 0, so the year stays.
            While nFutureDay > days_in_month(nFutureMonth - 1)
                nFutureDay -= days_in_month(nFutureMonth - 1)
                nFutureYear += nFutureMonth \ 12
                nFutureMonth = nFutureMonth Mod 12 + 1
            End While

            ' The deadline's date and time are compared with now, truncated to the minute. With
            ' the 14:09:05 deadline, a scan at 14:09 that day still counts as fresh and the one
            ' at 14:10 flags the machine.
            Dim t1 As DateTime = DateSerial(nNowY, nNowMO, nNowD) + New TimeSpan(nNowHR, nNowMIN, 0)
            Dim t2 As DateTime = DateSerial(nFutureYear, nFutureMonth, nFutureDay) + New TimeSpan(nFutureHr, nFutureMin, i)

            ' A stale machine goes to HandleEmails, which alerts only a machine not already in
            ' sReported, so a silent machine gets one alert per outage, not one per scan.
            If t2 < t1 Then
                sErrorMessage = "Job1 Services Monitor on computer " & sThereMachineName & " has stopped reporting. This could mean that Job1 has stopped, that the network link from " _
                & sThereMachineName & " is down, or that " & sThereMachineName & " is down.  You need to investigate."

                'posts, too

                HandleEmails()
            Else
                ' A fresh machine found in sReported has recovered, so HandleCCEmails sends the
                ' clear notice and drops its row. HandleEmails never stores a name twice, so at
                ' most one row matches.
                If nReported >= 0 Then  'only if one is reported
                    For j = 0 To nReported
                        If sReported(j, 0) = sThereMachineName Then
                            HandleCCEmails()
                        End If
                    Next
                End If
            End If


        Next
        Return lWorking2

    End Function

    ''' <summary>
    ''' Raises the first alert for sThereMachineName. It records the machine in sReported with flag
    ''' "0", stamps StoppedAt, starts MyDTimer for escalation, then mails up to three primary
    ''' addresses.
    ''' </summary>
    Private Sub HandleEmails()

        Dim i As Short
        Dim sSendAlert As String = ""
        Dim sSubject As String = "OBDANIA® JOB-1 Srvr Mon Svc Err On " & sThereMachineName

        i = 0
        'has email already gone
        If nReported >= 0 Then
            For i = 0 To nReported

                If sReported(i, 0) = sThereMachineName Then  ' event needs to be recorded--cleared event will remove it
                    Exit Sub  'don't send email (again)
                End If

            Next
            PostEventToSystemLog(0, "OBDANIA® Job-1 Server Monitoring Service--email send to " & sEmailAddresses1 & "--File: " & _
            sInputFileNameExt, 744)
        End If

        nReported += 1

        If nReported < 100 Then  'safety catch
            sReported(nReported, 0) = sThereMachineName
            sReported(nReported, 1) = "0" 'not logged yet
        End If

        ' Times in the body are plain numbers joined by colons, with no zero padding. Example:
        ' hour 14, minute 5 and second 5 print as 14:5:5.
        sSendAlert = "Job1 Server Monitor Service Running On computer " & sMachineName & vbCrLf & vbCrLf
        sSendAlert &= "Reporting trouble on computer " & sThereMachineName & vbCrLf
        sSendAlert &= "Job1 File: " & sInputFileNameExt & vbCrLf & sErrorMessage & vbCrLf & "(Message# 427)" & vbCrLf
        sSendAlert &= "Date/time now = " & Now.Date & " at " & Now.TimeOfDay.Hours & ":" & Now.TimeOfDay.Minutes & vbCrLf

        sSendAlert &= "Last report by " & sThereMachineName & " was at " & nHourThen & ":" & nMinuteThen & ":" & nSecondsThen & vbCrLf
        sSendAlert &= "Escalation will occur in " & nEscalateInterval.ToString & " minutes." & vbCrLf


        StoppedAt = Today.Date & " at " & Now.TimeOfDay.Hours & ":" & Now.TimeOfDay.Minutes
        bEscalated = False
        ' Set on every new alert; myDtimer_Elapsed then escalates one unescalated row per tick.
        MyDTimer.Enabled = True   'start the 'from here to escalate' timer

        i = 0
        ' Each address gets up to four attempts: i counts them, and a failure with i above 3 gives
        ' up. Either a success or giving up leaves the loop, so an address is never mailed twice
        ' for one alert. The loop runs only when that address is configured.
        While sEmailAddresses1 <> "" And sEmailAddresses1 <> Nothing
            i += 1
            If SMTPSendMail(sFromEmailAddress, sEmailAddresses1, sSubject, sSendAlert, False, sEmailServerIP) Then
                PostEventToSystemLog(0, "OBDANIA® Job-1 Server Monitoring Service--email was sent to " & sEmailAddresses1 & "--Input file: " & _
                sInputFileNameExt, 907)
                i = 0   'reset failure counter on successful send
                Exit While
            Else
                If i > 3 Then
                    i = 0
                    Exit While
                Else
                    Continue While   'try again--same address
                End If
            End If
        End While

        While sEmailAddresses2 <> "" And sEmailAddresses2 <> Nothing
            i += 1
            If SMTPSendMail(sFromEmailAddress, sEmailAddresses2, sSubject, sSendAlert, False, sEmailServerIP) Then
                PostEventToSystemLog(0, "OBDANIA® Job-1 Server Monitoring Service--email was sent to " & sEmailAddresses2 & "--Input file: " & _
                sInputFileNameExt, 882)
                i = 0   'reset failure counter on successful send
                Exit While
            Else
                If i > 3 Then
                    i = 0
                    Exit While
                Else
                    Continue While   'try again--same address
                End If
            End If
        End While

        While sEmailAddresses3 <> "" And sEmailAddresses3 <> Nothing
            i += 1
            If SMTPSendMail(sFromEmailAddress, sEmailAddresses3, sSubject, sSendAlert, False, sEmailServerIP) Then
                PostEventToSystemLog(0, "OBDANIA® Job-1 Server Monitoring Service--email was sent to " & sEmailAddresses3 & "--Input file: " & _
                sInputFileNameExt, 897)
                Exit While 'not really necessary as it's the last, but here for adding more lines
            Else
                If i > 3 Then
                    Exit While
                Else
                    Continue While   'try again--same address
                End If
            End If
        End While

    End Sub

    ''' <summary>
    ''' Fires every EI minutes while enabled. Each tick escalates only the first sReported row still
    ''' flagged "0" and marks it "1", so no row is escalated twice. With no such row, or an empty
    ''' table, it returns without sending mail.
    ''' </summary>
    Private Sub myDtimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        'if this routine is called, send coworkers escalation emails

        Dim sSendAlert As String = ""
        Dim sSubject As String
        Dim i As Short
        i = 0
        For i = 0 To nReported
            If sReported(i, 1) = "0" Then
                sThereMachineName = sReported(i, 0)
                sReported(i, 1) = "1" 'is escalated
                GoTo SendEscalation
            End If
        Next
        Exit Sub


SendEscalation:

        ' The machine name was copied from the flagged row into the shared sThereMachineName just
        ' above, and that is the name used here.
        sSubject = "OBDANIA® JOB-1 Srvr Mon Svc ESCALATION! Monitoring services has reported a problem on " & sThereMachineName

        sSendAlert = "Job1 Server Monitor Service Running On computer " & sMachineName & vbCrLf & vbCrLf
        sSendAlert &= "Reporting trouble on computer " & sThereMachineName & vbCrLf
        sSendAlert &= "Computer " & sThereMachineName & " has stopped reporting. This could mean that the computer is down, the network to it is down, or the Job1 Service is stopped." & vbCrLf

        sSendAlert &= "Now=" & Today.Date & " at " & TimeString & vbCrLf & "(Message# 507)" & vbCrLf
        sSendAlert &= "Emails about this problem were sent to:" & vbCrLf & sEmailAddresses1 & vbCrLf

        If sEmailAddresses2 <> "" And sEmailAddresses2 <> Nothing Then
            sSendAlert &= sEmailAddresses2 & vbCrLf
        End If
        If sEmailAddresses3 <> "" And sEmailAddresses3 <> Nothing Then
            sSendAlert &= sEmailAddresses3 & vbCrLf
        End If

        sSendAlert &= "NOTE: This escalation is the last email Job-1 will send about this problem."

        ' Escalation contacts are mailed first, then the primary addresses get the same text, each
        ' address with the same four-attempt rule.
        i = 0
        While sEscalateEmailAddress <> "" And sEscalateEmailAddress <> Nothing
            i += 1
            If SMTPSendMail(sFromEmailAddress, sEscalateEmailAddress, sSubject, sSendAlert, False, sEmailServerIP) Then
                PostEventToSystemLog(0, "OBDANIA® Job-1 Server Monitoring Service--Escalation email was sent to " & sEscalateEmailAddress, 1079)
                Exit While 'don't resend
            Else
                If i > 3 Then
                    i = 0
                    Exit While
                Else
                    Continue While   'try again
                End If
            End If
        End While

        ' With no second escalation address the counter is reset, so the third address still gets
        ' its full four tries.
        If sEscalateEmailAddress2 = "" Or sEscalateEmailAddress2 = Nothing Then i = 0
        While sEscalateEmailAddress2 <> "" And sEscalateEmailAddress2 <> Nothing
            i += 1
            If SMTPSendMail(sFromEmailAddress, sEscalateEmailAddress2, sSubject, sSendAlert, False, sEmailServerIP) Then
                PostEventToSystemLog(0, "OBDANIA® Job-1 Server Monitoring Service--escalation email was sent to " & sEscalateEmailAddress2, 882)
                Exit While 'don't resend to the same one!
            Else
                If i > 3 Then
                    i = 0
                    Exit While
                Else
                    Continue While   'try again
                End If
            End If
        End While

        While sEscalateEmailAddress3 <> "" And sEscalateEmailAddress3 <> Nothing
            i += 1
            If SMTPSendMail(sFromEmailAddress, sEscalateEmailAddress3, sSubject, sSendAlert, False, sEmailServerIP) Then
                PostEventToSystemLog(0, "OBDANIA® Job-1 Server Monitoring Service--escalation email was sent to " & sEscalateEmailAddress3, 897)
                Exit While
            Else
                If i > 3 Then
                    Exit While
                Else
                    Continue While   'try again
                End If
            End If
        End While

        i = 0

        While sEmailAddresses1 <> "" And sEmailAddresses1 <> Nothing
            i += 1
            If SMTPSendMail(sFromEmailAddress, sEmailAddresses1, sSubject, sSendAlert, False, sEmailServerIP) Then
                PostEventToSystemLog(0, "OBDANIA® Job-1 Server Monitoring Service--email was sent to " & sEmailAddresses1, 1124)
                ' Only a successful send to the first primary address disables MyDTimer. While
                ' that send keeps failing, the timer goes on firing, but rows already flagged "1"
                ' are not escalated again. Rows still flagged "0" when the timer is disabled wait
                ' until HandleEmails enables it again.
                MyDTimer.Enabled = False
                i = 0   'reset failure counter on successful send
                Exit While
            Else
                If i > 3 Then
                    i = 0
                    Exit While
                Else
                    Continue While   'try again--same address
                End If
            End If
        End While

        While sEmailAddresses2 <> "" And sEmailAddresses2 <> Nothing
            i += 1
            If SMTPSendMail(sFromEmailAddress, sEmailAddresses2, sSubject, sSendAlert, False, sEmailServerIP) Then
                PostEventToSystemLog(0, "OBDANIA® Job-1 Server Monitoring Service--email was sent to " & sEmailAddresses2, 882)
                i = 0   'reset failure counter on successful send
                Exit While
            Else
                If i > 3 Then
                    i = 0
                    Exit While
                Else
                    Continue While   'try again--same address
                End If
            End If
        End While

        While sEmailAddresses3 <> "" And sEmailAddresses3 <> Nothing
            i += 1
            If SMTPSendMail(sFromEmailAddress, sEmailAddresses3, sSubject, sSendAlert, False, sEmailServerIP) Then
                PostEventToSystemLog(0, "OBDANIA® Job-1 Server Monitoring Service--email was sent to " & sEmailAddresses3, 897)
                Exit While
            Else
                If i > 3 Then
                    Exit While
                Else
                    Continue While   'try again--same address
                End If
            End If
        End While

        Exit Sub
    End Sub

    ''' <summary>
    ''' Compacts sReported by removing each row whose name HandleCCEmails blanked. After a removal
    ''' it restarts from row 0 through GoTo over, since the For bound was fixed when the loop began.
    ''' Example: rows A, blank, B with nReported 2 shift B into row 1 and leave nReported 1; a blank
    ''' last row only lowers nReported.
    ''' </summary>
    Private Sub ClearReported()

        Dim i As Short
        Dim j As Short
        'remove this machine name from repeated entries list
over:
        If nReported < 0 Then Exit Sub

        For i = 0 To nReported
            If sReported(i, 0) = "" Then

                If i = nReported Then
                    nReported -= 1  'remove last one
                    GoTo done
                End If

                For j = i + 1 To nReported
                    sReported(j - 1, 0) = sReported(j, 0)
                    sReported(j - 1, 1) = sReported(j, 1)
                Next
                nReported -= 1


                GoTo over

            End If

        Next

done:

    End Sub

    ''' <summary>
    ''' Sends the trouble-cleared notice. It blanks this machine's name in sReported and removes
    ''' its row. If that row was escalated ("1"), it sets bNotify. The escalation contacts get a
    ''' second notice only when bNotify is set.
    ''' </summary>
    Private Sub HandleCCEmails()

        'clears list
        'sends clear message

        Dim sSendAlert As String = ""
        Dim sSubject As String
        Dim i As Short

        i = 0

        If i < 0 Then Exit Sub
        Dim bNotify As Boolean
        bNotify = False

        ' Each row naming this machine is blanked here. An escalated flag "1" is cleared and
        ' remembered in bNotify for the second notice below.
        For i = 0 To nReported
            If sReported(i, 0) = sThereMachineName Then
                sReported(i, 0) = ""

                If sReported(i, 1) = "1" Then ' if this one is escalated
                    bNotify = True
                    sReported(i, 1) = "" ' return to false
                End If
            End If

        Next
        ' Must follow the blanking loop, since ClearReported removes only rows whose name is
        ' already empty.
        ClearReported()

        PostEventToSystemLog(0, "OBDANIA® Job-1 Server Monitoring Service--trble-cleared email send to " & sEmailAddresses1 & "--File: " & sInputFileNameExt & " Error:" & sErrorIs, 731)
        sSubject = "OBDANIA® JOB-1 Srvr Mon Svc Err Cleared On " & sThereMachineName

        sSendAlert = "Job1 Server Monitor Service Running On computer " & sMachineName & vbCrLf
        sSendAlert &= "Job1 File: " & sInputFileNameExt & vbCrLf & "Reported trouble has cleared on " & sThereMachineName & vbCrLf
        ' The clear time uses the same unpadded number format as the alert, for example 9:7 for
        ' 09:07.
        sSendAlert &= "Date/time=" & Now.Date & " at " & Now.TimeOfDay.Hours & ":" & Now.TimeOfDay.Minutes & vbCrLf & "(Message# 644)" & vbCrLf

        If bNotify Then
            sSendAlert &= "Escalation has occurred and those people will be notified of this trouble clearance." & vbCrLf
        End If

        StoppedAt = Today.Date & " at " & Now.TimeOfDay.Hours & ":" & Now.TimeOfDay.Minutes

        i = 0
        ' The primaries are mailed in order with the same four-attempt rule as in HandleEmails.
        While sEmailAddresses1 <> "" And sEmailAddresses1 <> Nothing
            i += 1
            If SMTPSendMail(sFromEmailAddress, sEmailAddresses1, sSubject, sSendAlert, False, sEmailServerIP) Then
                PostEventToSystemLog(0, "OBDANIA® Job-1 Server Monitoring Service--trbl-cleared email was sent to " & sEmailAddresses1 & "--File: " & sInputFileNameExt, 937)
                i = 0   'reset failure counter on successful send
                Exit While
            Else
                If i > 3 Then
                    i = 0
                    Exit While
                Else
                    Continue While   'try again--same address
                End If
            End If
        End While

        While sEmailAddresses2 <> "" And sEmailAddresses2 <> Nothing
            i += 1
            If SMTPSendMail(sFromEmailAddress, sEmailAddresses2, sSubject, sSendAlert, False, sEmailServerIP) Then
                PostEventToSystemLog(0, "OBDANIA® Job-1 Server Monitoring Service--trbl-cleared email was sent to " & sEmailAddresses2 & "--File: " & sInputFileNameExt, 938)
                i = 0   'reset failure counter on successful send
                Exit While
            Else
                If i > 3 Then
                    i = 0
                    Exit While
                Else
                    Continue While   'try again--same address
                End If
            End If
        End While

        While sEmailAddresses3 <> "" And sEmailAddresses3 <> Nothing
            i += 1
            If SMTPSendMail(sFromEmailAddress, sEmailAddresses3, sSubject, sSendAlert, False, sEmailServerIP) Then
                PostEventToSystemLog(0, "OBDANIA® Job-1 Server Monitoring Service--trbl-cleared email was sent to " & sEmailAddresses3 & "--File: " & sInputFileNameExt, 939)
                Exit While
            Else
                If i > 3 Then
                    Exit While
                Else
                    Continue While   'try again--same address
                End If
            End If
        End While

        If bNotify = False Then

            Exit Sub
        End If

        'send tell those who were told problem escalation (if they were) that it has cleared

        sSubject = "OBDANIA® JOB-1 Server Monitoring Service -- Trouble has cleared on " & sThereMachineName
        i = 0
        sSendAlert = "Job1 Server Monitor Service Runing On computer " & sMachineName & vbCrLf
        sSendAlert &= "Job1 File: " & sInputFileNameExt & vbCrLf & "Trouble has cleared on machine " & sThereMachineName & vbCrLf
        ' StoppedAt was re-stamped a few lines above, so it holds the time of this clearance.
        sSendAlert &= "Error was reported at " & StoppedAt & vbCrLf & "(Message# 701)" & vbCrLf
        sSendAlert &= "Now=" & Today.Date & " at " & TimeString & vbCrLf
        sSendAlert &= "Emails about this problem were sent to:" & vbCrLf & sEmailAddresses1 & vbCrLf

        If sEmailAddresses2 <> "" And sEmailAddresses2 <> Nothing Then
            sSendAlert &= sEmailAddresses2 & vbCrLf
        End If
        If sEmailAddresses3 <> "" And sEmailAddresses3 <> Nothing Then
            sSendAlert &= sEmailAddresses3 & vbCrLf
        End If

        If sEscalateEmailAddress2 <> "" And sEscalateEmailAddress2 <> Nothing Then
            sSendAlert &= sEscalateEmailAddress2 & vbCrLf
        End If

        If sEscalateEmailAddress3 <> "" And sEscalateEmailAddress3 <> Nothing Then
            sSendAlert &= sEscalateEmailAddress3 & vbCrLf
        End If

        bEscalated = True

        i = 0
        ' The second notice goes only to escalation contacts; the primaries already received the
        ' first notice above.
        While sEscalateEmailAddress <> "" And sEscalateEmailAddress <> Nothing
            i += 1
            If SMTPSendMail(sFromEmailAddress, sEscalateEmailAddress, sSubject, sSendAlert, False, sEmailServerIP) Then
                PostEventToSystemLog(0, "OBDANIA® Job-1 Server Monitoring Service--Escalation trouble-cleared email was sent to " & sEscalateEmailAddress, 1079)
                Exit While
            Else
                If i > 3 Then
                    i = 0
                    Exit While
                Else
                    Continue While   'try again
                End If
            End If
        End While

        If sEscalateEmailAddress2 = "" Or sEscalateEmailAddress2 = Nothing Then i = 0
        While sEscalateEmailAddress2 <> "" And sEscalateEmailAddress2 <> Nothing
            i += 1
            If SMTPSendMail(sFromEmailAddress, sEscalateEmailAddress2, sSubject, sSendAlert, False, sEmailServerIP) Then
                PostEventToSystemLog(0, "OBDANIA® Job-1 Server Monitoring Service--escalation trouble-cleared email was sent to " & sEscalateEmailAddress2, 882)
                Exit While
            Else
                If i > 3 Then
                    i = 0
                    Exit While
                Else
                    Continue While   'try again
                End If
            End If
        End While

        While sEscalateEmailAddress3 <> "" And sEscalateEmailAddress3 <> Nothing
            i += 1
            If SMTPSendMail(sFromEmailAddress, sEscalateEmailAddress3, sSubject, sSendAlert, False, sEmailServerIP) Then
                PostEventToSystemLog(0, "OBDANIA® Job-1 Server Monitoring Service--escalation trouble-cleared email was sent to " & sEscalateEmailAddress3, 897)
                Exit While
            Else
                If i > 3 Then
                    Exit While
                Else
                    Continue While   'try again
                End If
            End If
        End While
    End Sub

    ''' <summary>
    ''' Alerts the primary addresses that a status file could not be opened or failed the header
    ''' check; both callers pass the file name as sBMsg. There is no table or duplicate check, so a
    ''' file that keeps failing is reported again on every scan and re-enables MyBTimer each time.
    ''' </summary>
    Private Sub HandleEmailsFileFail(ByVal sBMsg As String, ByVal sErrorMsg As String)
        Dim i As Short
        Dim sSendAlert As String = ""
        Dim sSubject As String = "OBDANIA® JOB-1 Server Monitoring Service File Error"

        i = 0

        PostEventToSystemLog(0, "OBDANIA® Job-1 Server Monitoring Service--email send to " & sEmailAddresses1 & "--File: " & _
sInputFileNameExt & " Error:" & sErrorIs, 7411)

        sSendAlert = "OBDANIA® JOB-1 Server Monitor Service Running On computer " & sMachineName & "," & vbCrLf
        ' sThereMachineName here is whatever the last successfully read file set, not necessarily
        ' the owner of the failing file.
        sSendAlert &= "Reporting trouble with computer " & sThereMachineName & vbCrLf

        sSendAlert &= sBMsg & vbCrLf & "File:  on Job1 file " & sInputFileNameExt & vbCrLf
        sSendAlert &= "Date/time=" & Now.Date & " at " & Now.TimeOfDay.Hours & ":" & Now.TimeOfDay.Minutes & vbCrLf
        sSendAlert &= "Escalation will occur in " & nEscalateInterval.ToString & " minutes." & vbCrLf


        StoppedAt = Today.Date & " at " & Now.TimeOfDay.Hours & ":" & Now.TimeOfDay.Minutes
        bEscalated = False
        ' Enabling an already running MyBTimer keeps it running; it keeps escalating every EI
        ' minutes until its own first-address send succeeds.
        MyBTimer.Enabled = True   'start the 'from here to escalate' timer

        i = 0
        While sEmailAddresses1 <> "" And sEmailAddresses1 <> Nothing
            i += 1
            If SMTPSendMail(sFromEmailAddress, sEmailAddresses1, sSubject, sSendAlert, False, sEmailServerIP) Then
                PostEventToSystemLog(0, "OBDANIA® Job-1 Services Monitoring--email was sent to " & sEmailAddresses1 & "--File: " & _
                sInputFileNameExt & " Error:" & sErrorIs, 9070)
                i = 0   'reset failure counter on successful send
                Exit While
            Else
                If i > 3 Then
                    Exit While
                Else
                    Continue While   'try again--same address
                End If
            End If
        End While
        ' i is reset before the second address, so that address gets its own four attempts
        ' whatever the first loop did.
        i = 0
nextaddress:
        If sEmailAddresses2 = "" Or sEmailAddresses2 = Nothing Then i = 0
        While sEmailAddresses2 <> "" And sEmailAddresses2 <> Nothing
            i += 1
            If SMTPSendMail(sFromEmailAddress, sEmailAddresses2, sSubject, sSendAlert, False, sEmailServerIP) Then
                PostEventToSystemLog(0, "OBDANIA® Job-1 Services Monitoring--email was sent to " & sEmailAddresses2 & "--File: " & _
                sInputFileNameExt & " Error:" & sErrorIs, 8820)

                i = 0   'reset failure counter on successful send
                Exit While
            Else
                If i > 3 Then
                    Exit While
                Else
                    Continue While   'try again--same address
                End If
            End If
        End While

        While sEmailAddresses3 <> "" And sEmailAddresses3 <> Nothing
            i += 1
            If SMTPSendMail(sFromEmailAddress, sEmailAddresses3, sSubject, sSendAlert, False, sEmailServerIP) Then
                PostEventToSystemLog(0, "OBDANIA® Job-1 Services Monitoring--email was sent to " & sEmailAddresses3 & "--File: " & _
                sInputFileNameExt & " Error:" & sErrorIs, 8973)
                Exit While
            Else
                If i > 3 Then
                    Exit While
                Else
                    Continue While   'try again--same address
                End If
            End If
        End While

    End Sub

    ''' <summary>
    ''' Escalates the most recent file failure. The text uses sInputFileNameExt, sErrorIs and
    ''' StoppedAt as they stand when it fires. It mails the escalation contacts, then the primaries,
    ''' and stops itself only when the first primary address accepts the message; otherwise it
    ''' repeats every EI minutes.
    ''' </summary>
    Private Sub myBtimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        'the monitoring file could not be read--escalate

        Dim sSendAlert As String = ""
        Dim sSubject As String
        Dim i As Short
        sSendAlert = ""
        sSubject = "OBDANIA® JOB-1 Server Monitor Service ESCALATION!  Monitoring services has reported a problem on " & sMachineName
        i = 0
        sSendAlert = "On computer " & sMachineName & "," & vbCrLf
        sSendAlert &= "The Job1 Server Monitoring Service failed to open the monitoring file from the servers." & vbCrLf & "File: " & sInputFileNameExt & " Error:" & sErrorIs & vbCrLf
        sSendAlert &= "Error was reported at " & StoppedAt & vbCrLf
        sSendAlert &= "Now=" & Today.Date & " at " & TimeString & vbCrLf
        ' All three primary addresses are appended even when unset, which leaves blank lines for
        ' the missing ones.
        sSendAlert &= "Emails about this problem were sent to:" & vbCrLf & sEmailAddresses1 & vbCrLf & sEmailAddresses2 & vbCrLf & sEmailAddresses3 & vbCrLf
        sSendAlert &= vbCrLf & "This escalation is the last email Job-1 will send about this problem."

        bEscalated = True

        i = 0

        While sEscalateEmailAddress <> "" And sEscalateEmailAddress <> Nothing
            i += 1
            If SMTPSendMail(sFromEmailAddress, sEscalateEmailAddress, sSubject, sSendAlert, False, sEmailServerIP) Then
                PostEventToSystemLog(0, "OBDANIA® Job-1 Server Monitor Service--Escalation email was sent to " & sEscalateEmailAddress, 1079)
                Exit While
            Else
                If i > 3 Then
                    i = 0
                    Exit While
                Else
                    Continue While   'try again
                End If
            End If
        End While

        ' With no second escalation address the counter is reset, so the third address gets its
        ' full four tries.
        If sEscalateEmailAddress2 = "" Or sEscalateEmailAddress2 = Nothing Then i = 0
        While sEscalateEmailAddress2 <> "" And sEscalateEmailAddress2 <> Nothing
            i += 1
            If SMTPSendMail(sFromEmailAddress, sEscalateEmailAddress2, sSubject, sSendAlert, False, sEmailServerIP) Then
                PostEventToSystemLog(0, "OBDANIA® Job-1 Services Monitoring--escalation email was sent to " & sEscalateEmailAddress2, 868)
                Exit While
            Else
                If i > 3 Then
                    i = 0
                    Exit While
                Else
                    Continue While   'try again
                End If
            End If
        End While

        While sEscalateEmailAddress3 <> "" And sEscalateEmailAddress3 <> Nothing
            i += 1
            If SMTPSendMail(sFromEmailAddress, sEscalateEmailAddress3, sSubject, sSendAlert, False, sEmailServerIP) Then
                PostEventToSystemLog(0, "OBDANIA® Job-1 Services Monitoring--escalation email was sent to " & sEscalateEmailAddress3, 869)
                Exit While
            Else
                If i > 3 Then
                    Exit While
                Else
                    Continue While   'try again
                End If
            End If
        End While

        i = 0

        While sEmailAddresses1 <> "" And sEmailAddresses1 <> Nothing
            i += 1
            If SMTPSendMail(sFromEmailAddress, sEmailAddresses1, sSubject, sSendAlert, False, sEmailServerIP) Then
                PostEventToSystemLog(0, "OBDANIA® Job-1 Services Monitoring--email was sent to " & sEmailAddresses1, 894)
                MyBTimer.Enabled = False
                i = 0   'reset failure counter on successful send
                Exit While
            Else
                If i > 3 Then
                    i = 0
                    Exit While
                Else
                    Continue While   'try again--same address
                End If
            End If
        End While

        While sEmailAddresses2 <> "" And sEmailAddresses2 <> Nothing
            i += 1
            If SMTPSendMail(sFromEmailAddress, sEmailAddresses2, sSubject, sSendAlert, False, sEmailServerIP) Then
                PostEventToSystemLog(0, "OBDANIA® Job-1 Services Monitoring--email was sent to " & sEmailAddresses2, 909)
                i = 0   'reset failure counter on successful send
                Exit While
            Else
                If i > 3 Then
                    Exit While
                Else
                    Continue While   'try again--same address
                End If
            End If
        End While

        While sEmailAddresses3 <> "" And sEmailAddresses3 <> Nothing
            i += 1
            If SMTPSendMail(sFromEmailAddress, sEmailAddresses3, sSubject, sSendAlert, False, sEmailServerIP) Then
                PostEventToSystemLog(0, "OBDANIA® Job-1 Services Monitoring--email was sent to " & sEmailAddresses3, 923)
                Exit While
            Else
                If i > 3 Then
                    Exit While
                Else
                    Continue While   'try again--same address
                End If
            End If
        End While


    End Sub

    ''' <summary>
    ''' Parses one status-file line into the sThere fields and always returns an empty string. Tag
    ''' names are upper-cased before the match, so their case does not matter. The Static sLastTag
    ''' holds a tag opened without its closing tag and makes the following lines its value. It
    ''' survives across calls, so an unclosed tag at the end of one file carries into the next file
    ''' scanned.
    ''' </summary>
    Private Function ParseJob1Data(ByVal sL As String) As String
        Static sLastTag As String
        Dim sTag As String = ""
        Dim sWorking As String
        Dim nStart As Short
        Dim nTagLen As Short
        Dim sClosingTag As String
        Dim sHold As String
        Dim nEnd As Short

        Try
            sHold = sL
            sWorking = Nothing


            ' An empty line inside an open tag becomes the value vbCrLf for that tag; with no open
            ' tag the line is skipped.
            If sL = "" Or sL = Nothing Then   'look if for close tag on a previous open tag
                If sLastTag = "" Or sLastTag = Nothing Then
                    Return ""
                Else
                    sL = vbCrLf
                    nTagLen = Len(sL)
                    sTag = UCase(sLastTag)
                    sWorking = ""
                    nEnd = Len(sTag)
                End If
            Else
                ' With a tag still open, the end of the line is checked for its closing form.
                ' Example: with sLastTag "CALL", "line two</CALL>" (length 15) takes sWorking from
                ' position 15 - 4 - 2 = 9, giving "</CALL>". The inner "CALL" matches exactly, so
                ' the value becomes the first 15 - 4 - 3 = 8 characters, "line two", and the tag
                ' closes. This check is case-sensitive.
                If sLastTag <> "" And sLastTag <> Nothing Then
                    'last tag didn't have a value so value is next line
                    sWorking = Mid(sL, Len(sL) - Len(sLastTag) - 2)
                    If Mid(sWorking, 1, 2) = "</" Then
                        sWorking = Mid(sWorking, 3, Len(sWorking) - 3)
                        If sWorking = sLastTag Then 'have a match
                            sL = Mid(sL, 1, Len(sL) - Len(sWorking) - 3) 'value is residual sL
                            sTag = UCase(sLastTag) 'pass this tag value value back
                            sLastTag = ""
                            nEnd = Len(sTag)
                            GoTo over
                        End If
                    End If
                End If
                nStart = InStr(sL, ">") 'if nstart>1 a new tag is starting
                ' A line with no ">" and no open tag cannot be placed, so it is logged as corrupt
                ' and dropped.
                If nStart = 0 And (sLastTag = "" Or sLastTag = Nothing) Then
                    PostEventToSystemLog(2, "OBDANIA® Job-1 Server Monitoring Service -- File " & sInputFileNameExt & " is corrupt at line:" & vbCrLf & sHold, 160)
                    Return ""
                End If
                ' A middle line of a value that spans lines has no tag and goes to the open tag.
                If nStart = 0 Then sTag = UCase(sLastTag) : GoTo over
                ' The tag name is taken from position 2 up to the first ">", so it assumes the
                ' line starts with "<".
                sTag = Mid(sL, 2, nStart - 2)
                nEnd = Len(sTag)

                ' A line that starts with a closing tag matching the open one, ignoring case, ends
                ' that value. Any other tag opens in place of the current one at the sLastTag
                ' assignment below.
                If Mid(sTag, 1, 1) = "/" Then
                    If UCase(Mid(sTag, 2, nEnd - 1)) = UCase(sLastTag) Then 'found closing tag on same line
                        sTag = sLastTag
                        sLastTag = ""
                        sL = Mid(sL, 1, Len(sL) - nEnd - 2) 'chop oof closing tag, leaving residual value
                        'now we have value
                        GoTo over
                    End If
                End If

                sLastTag = sTag
                sL = Mid(sL, nStart + 1, Len(sL) - nStart)


                ' Example: for "<MN>SERVER1</MN>", nStart is 4 and the tag is "MN". The rest,
                ' "SERVER1</MN>" (length 12), with nTagLen 5 reads characters 9 to 11 as "/MN", so
                ' the closing tag matches and the value is the first 7 characters, "SERVER1".
                nTagLen = Len(sTag) + 3 'leaves space to chop of closing tag when present
                sClosingTag = UCase(Mid(sL, Len(sL) - nTagLen + 2, Len(sTag) + 1))
                sTag = UCase(sTag)
                ' Without the closing tag, sLastTag stays set, so the text after ">" is this
                ' line's value and later lines continue it.
                If sClosingTag <> "/" & sTag Then
                Else 'close tag is present and will chop off
                    sLastTag = "" 'erases 'check for closing tag' flag
                    sL = Mid(sL, 1, Len(sL) - nTagLen) 'chops last tag,, leaves residual value
                    sWorking = sL 'gets value
                End If

over:
            End If

            ' Only MN, DA, TOD and TI reach the scan fields; any other tag is ignored without a
            ' log entry.
            Select Case sTag
                Case "MN"
                    sThereMachineName = sL
                Case "DA"
                    sThereDate = sL
                Case "TOD"
                    sThereTOD = sL
                Case "TI"
                    nThereTimerInterval = Val(sL)


                Case Else
                    Return ""


            End Select

        Catch ex As Exception

            ' Any exception while parsing is logged and the line dropped; sLastTag keeps whatever
            ' state it had reached.
            PostEventToSystemLog(2, "OBDANIA® Job-1 Server Monitoring Service -- File " & sInputFileNameExt & " processing error on line with tag <" _
            & sTag & ">" & sL & vbCrLf & Err.Description, 545)
        End Try

        Return ""
    End Function
    ''' <summary>
    ''' Reads the config file line by line on channel 4 and passes every line except the header and
    ''' the last to ParseConfigData. The last line must be the end marker. If it is not, or if the
    ''' file cannot be opened or read, the event is logged and End stops the whole process at once.
    ''' </summary>
    Private Sub LoadConfigurationFromFile()
        Dim sLine As String = ""

        ' Channel 4 is also used for status files, so it is closed first in case it is still open.
        FileClose(4)

        Try

            FileOpen(4, CONFIGFILEPATH, OpenMode.Input, OpenAccess.Read)

            'Input Statement and File Header checks
            sLine = LineInput(4)
            ' A wrong header logs and returns without parsing, which leaves sServiceCheck unset,
            ' so SetupService then stops the service.
            If sLine <> "<ID>OBDANIA®--Job-1</ID>" Then
                PostEventToSystemLog(2, "OBDANIA® Job-1 configuration is invalid", 90)
                Exit Sub
            End If

            While Not EOF(4)
                sLine = LineInput(4)
                ' EOF right after a read means this was the last line, which is checked instead of
                ' parsed. Example: a header, two tag lines and the marker give two ParseConfigData
                ' calls.
                If EOF(4) Then
                    If sLine <> "<IDEnd>OBDANIA®--Job-1</IDEnd>" Then
                        PostEventToSystemLog(2, "OBDANIA® Job-1 configuration file is corrupt at line " & sLine, 100)

                        FileClose(4)
                        End
                    Else
                        GoTo theend
                    End If
                End If
                'Process Data
                ParseConfigData(sLine)

            End While

theend:
        Catch ex As Exception
            FileClose(4)

            PostEventToSystemLog(2, "OBDANIA® Job-1 unable to read config file " & CONFIGFILEPATH & vbCrLf & sLine & vbCrLf & Err.Description, 110)
            End

        End Try

        ' Reached after the end marker jump or the end of the loop, so the file is closed on both
        ' paths.
        FileClose(4)


    End Sub


    ''' <summary>
    ''' Applies the same tag parsing as ParseJob1Data, with its own Static sLastTag, but writes the
    ''' configuration fields. A tag outside the list that does not start with BEC is logged as
    ''' corrupt, and the following lines are still processed.
    ''' </summary>
    Private Sub ParseConfigData(ByVal sL As String)
        Static sLastTag As String
        Dim sTag As String = ""
        Dim sWorking As String
        Dim nStart As Short
        Dim nTagLen As Short
        Dim sClosingTag As String
        Dim sHold As String
        Dim nEnd As Short
        Dim sIgnored As String

        Try
            sHold = sL
            sWorking = Nothing


            If sL = "" Or sL = Nothing Then   'look if for close tag on a previous open tag
                If sLastTag = "" Or sLastTag = Nothing Then
                    Exit Sub
                Else
                    sL = vbCrLf
                    nTagLen = Len(sL)
                    sTag = UCase(sLastTag)
                    sWorking = ""
                    nEnd = Len(sTag)
                End If
            Else
                If sLastTag <> "" And sLastTag <> Nothing Then
                    'last tag didn't have a value so value is next line
                    sWorking = Mid(sL, Len(sL) - Len(sLastTag) - 2)
                    If Mid(sWorking, 1, 2) = "</" Then
                        sWorking = Mid(sWorking, 3, Len(sWorking) - 3)
                        If sWorking = sLastTag Then 'have a match
                            sL = Mid(sL, 1, Len(sL) - Len(sWorking) - 3) 'value is residual sL
                            sTag = UCase(sLastTag) 'pass this tag value value back
                            sLastTag = ""
                            nEnd = Len(sTag)
                            GoTo over
                        End If
                    End If
                End If
                nStart = InStr(sL, ">") 'if nstart>1 a new tag is starting
                If nStart = 0 And (sLastTag = "" Or sLastTag = Nothing) Then
                    PostEventToSystemLog(2, "OBDANIA® Job-1 Services Monitoring config file is corrupt at line:" & vbCrLf & sHold, 160)
                    Exit Sub
                End If
                ' A middle line of a value that spans lines has no tag and goes to the open tag.
                If nStart = 0 Then sTag = UCase(sLastTag) : GoTo over
                sTag = Mid(sL, 2, nStart - 2)
                nEnd = Len(sTag)

                If Mid(sTag, 1, 1) = "/" Then
                    If UCase(Mid(sTag, 2, nEnd - 1)) = UCase(sLastTag) Then 'found closing tag on same line
                        sTag = sLastTag
                        sLastTag = ""
                        ' Example: with open tag "CALL", the line "</call>" fails the
                        ' case-sensitive check above, gives sTag "/call" and nEnd 5, and keeps
                        ' Mid(1, 7 - 5 - 2), an empty value that closes the tag.
                        sL = Mid(sL, 1, Len(sL) - nEnd - 2) 'chop oof closing tag, leaving residual value
                        'now we have value
                        GoTo over
                    End If
                End If

                sLastTag = sTag
                sL = Mid(sL, nStart + 1, Len(sL) - nStart)


                nTagLen = Len(sTag) + 3 'leaves space to chop of closing tag when present
                sClosingTag = UCase(Mid(sL, Len(sL) - nTagLen + 2, Len(sTag) + 1))
                sTag = UCase(sTag)
                If sClosingTag <> "/" & sTag Then
                Else 'close tag is present and will chop off
                    sLastTag = "" 'erases 'check for closing tag' flag
                    sL = Mid(sL, 1, Len(sL) - nTagLen) 'chops last tag,, leaves residual value
                End If

over:
            End If

            Select Case sTag

                ' TOP and LEFT, like NOP, BIF, BOF, IABC and IABB below, are read and discarded so
                ' they do not reach the corrupt-line log.
                Case "TOP"
                    sIgnored = sL
                Case "LEFT"
                    sIgnored = sL
                ' Each Lx-n tag stores its value in row x, column n of ShowServices, for n from 0
                ' to 44.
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


                ' Column 45 is not stored in ShowServices: L0-45 and L1-45 fill sServiceCheck,
                ' which SetupService tests, and L2-45 returns without any action or log.
                Case "L0-45"
                    sServiceCheck(0) = sL
                Case "L1-45"
                    sServiceCheck(1) = sL
                Case "L2-45"
                    Exit Sub  'when the is no service, this  stops processing and no error is generated
                Case "TI"
                    nTimerInterval = Val(sL)
                Case "FT"
                    ' Any value other than "0", including an empty one, turns the vertical format
                    ' on.
                    bVerticalFormat = False
                    If sL <> "0" Then
                        bVerticalFormat = True
                    End If


                Case "MN"
                    sMachineName = sL
                Case "EMA"
                    sEmailAddresses1 = sL
                Case "EMA2"
                    sEmailAddresses2 = sL
                Case "EMA3"
                    sEmailAddresses3 = sL
                Case "EI"
                    ' Val gives 0 for a non-numeric value, and SetupService then falls back to 30
                    ' minutes.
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
                    ' The value is used as given, as a host name or address for SmtpClient.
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
                ' IT also clears sCallSupportInfo, so CALL lines take effect only when they come
                ' after IT in the file.
                Case "IT"
                    If sL = "1" Or sL = "True" Then
                        bShowFullTechInfo = True
                    Else
                        bShowFullTechInfo = False
                    End If
                    sCallSupportInfo = ""
                Case "CALL"
                    ' Values are appended with no separator. Example: "<CALL>line one" then "line
                    ' two</CALL>" give "line oneline two"; an empty line between them adds vbCrLf.
                    sCallSupportInfo &= sL
                Case "OPF"
                    sOutputFromServicePath = sL
                Case "SDL"
                    ' Counted in minutes; 0 or a non-numeric value becomes 0, which SetupService
                    ' turns into 5.
                    nStartupDelay = Val(sL)

                Case Else
                    Dim nIndex As Short
                    ' Example: tag BEC12 with value "1" sets bECs(12) to True, and any other value
                    ' sets it to False. A suffix above 45 throws an index error, which the Catch
                    ' below logs.
                    If Mid(sTag, 1, 3) = "BEC" Then
                        nIndex = Val(Mid(sTag, 4, Len(sTag) - 3))
                        bECs(nIndex) = False
                        If sL = "1" Then
                            bECs(nIndex) = True
                        End If
                        Exit Sub
                    End If

                    ' The line is logged and dropped, but sLastTag keeps its state for the next
                    ' line.
                    PostEventToSystemLog(2, "OBDANIA® Job-1 Services Monitoring config file is corrupt at lineat line with tag <" & sTag & ">" & sL, 540)


            End Select

        Catch ex As Exception


            PostEventToSystemLog(2, "OBDANIA® Job-1 Services Monitoring Config File processing error on line with tag <" _
            & sTag & ">" & sL & vbCrLf & Err.Description, 545)
        End Try
    End Sub

    ''' <summary>
    ''' Sends one message through the host in sUseThisIP, using the service account's default
    ''' credentials. It returns True on success. Format and SMTP errors are logged as warnings and
    ''' return False, which drives the callers' retry loops; other exception types are not caught
    ''' here and reach the caller.
    ''' </summary>
    Private Function SMTPSendMail(ByVal sFromAddress As String, ByVal sToaddress As String, ByVal sSubjectLine As String, _
    ByVal sbody As String, ByVal bDoingHtml As Boolean, ByVal sUseThisIP As String) As Boolean

        Try
            ' A malformed sender or recipient address makes this constructor throw
            ' FormatException, which the first Catch turns into False.
            Dim emsg As System.Net.Mail.MailMessage = New System.Net.Mail.MailMessage(sFromAddress, sToaddress)

            With emsg
                If bDoingHtml = True Then
                    .IsBodyHtml = True
                Else
                    .IsBodyHtml = False
                End If

                .Body = sbody
                .Subject = sSubjectLine
            End With

            ' A new client is built for each message, so each retry in the callers starts over
            ' with a fresh client.
            Dim smtpc As SmtpClient = New SmtpClient(sUseThisIP)
            smtpc.UseDefaultCredentials = True

            smtpc.Send(emsg)
            smtpc.Dispose()
            emsg.Dispose()
        Catch FormatExcep As FormatException
            PostEventToSystemLog(1, "OBDANIA® Job-1 Server Monitoring Serivce Format Exception " & FormatExcep.Message & Err.Description, 635)
            Return False
        Catch SmtpExcep As System.Net.Mail.SmtpException
            ' Failures are logged as warnings (eType 1) and not as errors, since the callers retry
            ' and log their own outcome.
            PostEventToSystemLog(1, "OBDANIA® Job-1 Server Monitoring Serivce SMTP Exception " & SmtpExcep.Message & Err.Description, 640)
            Return False
        End Try

        Return True
    End Function


End Class
