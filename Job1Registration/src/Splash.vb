''' <summary>
''' Collects and stores a customer's registration details. Button1_Click runs the whole flow:
''' ReadMainConfig streams the config file line by line into ParseCFGData, which decrypts each
''' tagged value into the sCust* fields. Those fields are copied into a RegForm2 dialog, read back
''' once it closes, and saved by WriteMainConfig as one encrypted tagged line per non-empty field.
''' The sCust* fields are the only state passed from reading to the dialog to writing, so the file
''' must be read before the dialog opens. Button2 runs the same flow with the restore flag set, and
''' Button3 quits without saving.
''' </summary>
Public Class Splash
    Dim fMain As Splash
    Dim IHSwebsiteURL As String = "http://www.OBDANIA.example"
    Dim sStartControl As String = "1"
    Dim sHold As String
    Const sPRODUCTNAME As String = "OBDANIA® Job-1 Service"
    Const PRODUCTID As String = "Job1S"
    Const P3IS As String = "021"
    Const THISPRODUCTVER As String = "1.1.1"
    Const LICENSES As String = "1"
    Const WEARE As String = "GARRALIN, Incorporated"
    ''' <summary>
    ''' Both are used through IHSSEC, which WriteMainConfig and ParseCFGData create anew before
    ''' every use, so nothing is carried between calls.
    ''' </summary>
    Public fsc As SN_Check2008.SNCheck2008_online
    Public IHSSEC As SN_Check2008.IHSsecurityClass
    ''' <summary>
    ''' Key passed to every Encrypt and Decrypt call below. The read and write paths must keep using
    ''' the same field, or saved values will not decrypt back.
    ''' </summary>
    Dim sHerePwd As String = "CONFIG_KEY_PLACEHOLDER"
    ''' <summary>
    ''' Built in SplashForm_Load. ReadMainConfig reads only this file, while WriteMainConfig saves
    ''' to it and also to a second copy.
    ''' </summary>
    Dim sMainConfiguration As String
    ''' <summary>
    ''' Customer fields. ParseCFGData fills them from the file, Button1_Click moves them into and
    ''' out of the dialog, and WriteMainConfig saves each non-empty one under its own two-letter
    ''' tag.
    ''' </summary>
    Dim sCustTitle As String
    Dim sCustFirstName As String
    Dim sCustMI As String
    Dim sCustLastName As String
    Dim sCustAddr1 As String
    Dim sCustAddr2 As String
    Dim sCustCity As String
    Dim sCustStateCode As String
    Dim sCustZIPCode As String
    Dim sCustCountry As String
    Dim sCustPhone As String
    Dim sCustEmailAddress As String
    Dim sCustCompanyName As String
    Dim sCustJobTitle As String
    Dim sImageOutputFolder As String
    Dim sCustOS As String
    ''' <summary>
    ''' These three flag fields hold "1" or "0". ReadMainConfig defaults them to "1" when the file
    ''' holds none.
    ''' </summary>
    Dim sCustNLOK As String
    Dim sCustOurInfoOk As String
    Dim sCustOtherInfoOK As String
    Dim sCustID As String
    Dim sCustPwd As String
    ''' <summary>
    ''' Set by Button2 and handed to the dialog as DoRestore. It is then cleared before ShowDialog
    ''' so that a later plain Button1 path does not inherit it.
    ''' </summary>
    Dim bRestoreSN As Boolean = False
    Dim bRestoreAllCFG As Boolean = False

    ''' <summary>
    ''' Sets the title and version label, builds the config path and centres a fixed 478 x 596
    ''' window on the primary screen's working area.
    ''' </summary>
    Private Sub SplashForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = sPRODUCTNAME & " Registration"
        fMain = New Splash
        sMainConfiguration = Application.StartupPath & "/" & "Job1S.cfg"
        sHold = GetSetting(sPRODUCTNAME, "Register", "Top", "")
        sHold = GetSetting(sPRODUCTNAME, "Register", "Left", "")
        Me.Height = 596
        Me.Width = 478
        ' Centring example: a working area 1040 high gives (1040 - 596) / 2 = 222 for Top. The
        ' Double result is rounded into the Integer property.
        Me.Top = (Screen.PrimaryScreen.WorkingArea.Height - Me.Height) / 2
        Me.Left = (Screen.PrimaryScreen.WorkingArea.Width - Me.Width) / 2
        Label2.Text = sPRODUCTNAME & " Ver. " & THISPRODUCTVER
        Try
        Catch
            MsgBox("Your installation is not correct.  Reload/repair the software installation on your machine before going on.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, Me.Text & "--Installation error!")
        End Try
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ' Opens the URL field with the shell's default handler for web links.
        Process.Start(IHSwebsiteURL)
    End Sub

    ''' <summary>
    ''' Loads the saved details, shows RegForm2 modally with them, then saves what the user entered.
    ''' Every path through here ends the process with End, so this form is never shown again
    ''' afterwards.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim bNoSave As Boolean = False

        ' File number 7 is shared with WriteMainConfig. If the file cannot be opened or its header
        ' is wrong, a message is shown and the fields keep their current values (Nothing on a
        ' first run).
        ReadMainConfig(7)
        Dim regf As New RegForm2
        regf.SetProductName = PRODUCTID
        regf.SetThisProductVer = THISPRODUCTVER
        regf.SetFriendlyName = sPRODUCTNAME
        regf.PictureBox1.Image = MyBase.Icon.ToBitmap
        regf.setP3 = P3IS
        ' P3IS is passed through both setters.
        regf.SetProductID = P3IS
        regf.ShowInTaskbar = False
        regf.SetTitle = sCustTitle
        regf.TextBox8.Text = sCustFirstName
        regf.TextBox7.Text = sCustMI
        regf.TextBox6.Text = sCustLastName
        regf.TextBox9.Text = sCustAddr1
        regf.TextBox10.Text = sCustAddr2
        regf.TextBox11.Text = sCustCity
        regf.SetState = sCustStateCode
        regf.TextBox12.Text = sCustZIPCode
        ' In VB a Nothing string compares equal to "", so either test alone catches both. A
        ' country that was never stored shows as "USA".
        If sCustCountry = "" Or sCustCountry = Nothing Then
            sCustCountry = "USA"
        End If
        regf.TextBox14.Text = sCustCountry
        regf.TextBox15.Text = sCustPhone
        regf.TextBox13.Text = sCustEmailAddress
        ' Email, ID and password each fill two boxes, but only TextBox13, TextBox41 and TextBox43
        ' are read back after the dialog.
        regf.TextBox2.Text = sCustEmailAddress
        regf.TextBox16.Text = sCustCompanyName
        regf.TextBox17.Text = sCustJobTitle
        regf.DoRestore = bRestoreSN
        regf.SetOS = sCustOS
        ' Only an exact "1" checks the box. "0" or any other value leaves it cleared.
        If sCustNLOK = "1" Then regf.CheckBox21.Checked = True Else regf.CheckBox21.Checked = False
        If sCustOurInfoOk = "1" Then regf.CheckBox22.Checked = True Else regf.CheckBox22.Checked = False
        If sCustOtherInfoOK = "1" Then regf.CheckBox23.Checked = True Else regf.CheckBox23.Checked = False
        regf.TextBox41.Text = sCustID
        regf.TextBox42.Text = sCustID
        regf.TextBox43.Text = sCustPwd
        regf.TextBox44.Text = sCustPwd

        regf.Icon = Me.Icon

        regf.FormLeft = ((Screen.PrimaryScreen.WorkingArea.Width - regf.Width) / 2)
        regf.FormTop = ((Screen.PrimaryScreen.WorkingArea.Height - regf.Height) / 2)
        ' The dialog has already received the flag through DoRestore, so clearing it here does not
        ' affect this run.
        bRestoreSN = False
        regf.ShowDialog()
        ' On cancel the user chooses. No jumps past both writes, while Yes saves as usual and then
        ' reaches NoSave because bNoSave is True.
        If regf.Cancelled Then
            bNoSave = True
            Dim Msg2 As Integer = MsgBox("Shall I keep your registration data as entered so far?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, Me.Text & " (2767)")
            If Msg2 = vbNo Then
                GoTo NoSave
            End If
        End If
        ' Now we are exiting
        sCustTitle = regf.ComboBox5.Text
        ' Values are trimmed on the way back. The title is taken untrimmed from ComboBox5, not
        ' from the SetTitle value passed in.
        sCustFirstName = Trim(regf.TextBox8.Text)
        sCustMI = Trim(regf.TextBox7.Text)
        sCustLastName = Trim(regf.TextBox6.Text)
        sCustAddr1 = Trim(regf.TextBox9.Text)
        sCustAddr2 = Trim(regf.TextBox10.Text)
        sCustCity = Trim(regf.TextBox11.Text)
        ' Keeps only the first two characters of the combo text, so a text of "OH Ohio" is stored
        ' as "OH".
        sCustStateCode = Mid(regf.ComboBox1.Text, 1, 2)
        sCustZIPCode = Trim(regf.TextBox12.Text)
        sCustCountry = Trim(regf.TextBox14.Text)
        sCustPhone = Trim(regf.TextBox15.Text)
        sCustEmailAddress = Trim(regf.TextBox13.Text)
        sCustCompanyName = Trim(regf.TextBox16.Text)
        sCustJobTitle = Trim(regf.TextBox17.Text)
        sCustOS = Trim(regf.ComboBox24.Text)
        If regf.CheckBox21.Checked Then
            sCustNLOK = "1"
        Else
            sCustNLOK = "0"
        End If
        If regf.CheckBox22.Checked Then
            sCustOurInfoOk = "1"
        Else
            sCustOurInfoOk = "0"
        End If
        If regf.CheckBox23.Checked Then
            sCustOtherInfoOK = "1"
        Else
            sCustOtherInfoOK = "0"
        End If
        sCustID = Trim(regf.TextBox41.Text)
        sCustPwd = Trim(regf.TextBox43.Text)

        ' The same content goes to the main file and to BUCFG.cfg, one after the other on file
        ' number 7. Only the main file is read back by ReadMainConfig.
        WriteMainConfig(7, sMainConfiguration)
        WriteMainConfig(7, Application.StartupPath & "/" & "BUCFG.cfg")
        ' A normal save ends the process at once. A kept-after-cancel save falls through to
        ' NoSave, which hides the form and then ends.
        If bNoSave Then
        Else
            End
        End If
NoSave:
        regf = Nothing
        Me.Hide()

        End
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' Sets the restore flag and then runs Button1's handler, so loading, the dialog and saving
        ' follow exactly the Button1 path with DoRestore True.
        bRestoreSN = True
        Button1.PerformClick()
    End Sub

    ''' <summary>
    ''' Writes the root tag line, one line per non-empty field such as "&lt;RF&gt;" + Encrypt(first
    ''' name) + "&lt;/RF&gt;", and then the closing root tag. Lines end with CR LF so that LineInput
    ''' in ReadMainConfig returns one tag pair per call.
    ''' </summary>
    Private Sub WriteMainConfig(ByVal nFC As Short, ByVal sFilePath As String)
        IHSSEC = New SN_Check2008.IHSsecurityClass()
        Try
            ' Closes the number first so a file left open by an earlier call on number 7 is
            ' released before it is reopened.
            FileClose(nFC)
            ' Output mode replaces any earlier content, so a field that is now empty drops its tag
            ' from the file entirely. If the open fails, nothing is written and the caller carries
            ' on.
            FileOpen(nFC, sFilePath, OpenMode.Output, OpenAccess.Write, OpenShare.Default)
        Catch ex As Exception
            MsgBox("Main configuration file cannot be written--check your configuration and permissions.", MsgBoxStyle.Critical, Me.Text & " Error 61")
            Exit Sub
        End Try
        Print(nFC, "<" & PRODUCTID & ">" & Chr(13) & Chr(10))
        If sCustTitle <> "" And sCustTitle <> Nothing Then
            Print(nFC, "<RT>" & IHSSEC.Encrypt(sCustTitle, sHerePwd) & "</RT>" & Chr(13) & Chr(10))
        End If
        If sCustFirstName <> "" And sCustFirstName <> Nothing Then
            Print(nFC, "<RF>" & IHSSEC.Encrypt(sCustFirstName, sHerePwd) & "</RF>" & Chr(13) & Chr(10))
        End If
        If sCustMI <> "" And sCustMI <> Nothing Then
            Print(nFC, "<RM>" & IHSSEC.Encrypt(sCustMI, sHerePwd) & "</RM>" & Chr(13) & Chr(10))
        End If
        If sCustLastName <> "" And sCustLastName <> Nothing Then
            Print(nFC, "<RL>" & IHSSEC.Encrypt(sCustLastName, sHerePwd) & "</RL>" & Chr(13) & Chr(10))
        End If
        If sCustAddr1 <> "" And sCustAddr1 <> Nothing Then
            Print(nFC, "<R1>" & IHSSEC.Encrypt(sCustAddr1, sHerePwd) & "</R1>" & Chr(13) & Chr(10))
        End If
        If sCustAddr2 <> "" And sCustAddr2 <> Nothing Then
            Print(nFC, "<R2>" & IHSSEC.Encrypt(sCustAddr2, sHerePwd) & "</R2>" & Chr(13) & Chr(10))
        End If
        If sCustCity <> "" And sCustCity <> Nothing Then
            Print(nFC, "<RC>" & IHSSEC.Encrypt(sCustCity, sHerePwd) & "</RC>" & Chr(13) & Chr(10))
        End If
        If sCustStateCode <> "" And sCustStateCode <> Nothing Then
            ' The state is cut to two characters again, matching what Button1_Click stores.
            Print(nFC, "<RS>" & IHSSEC.Encrypt(Mid(sCustStateCode, 1, 2), sHerePwd) & "</RS>" & Chr(13) & Chr(10))
        End If
        If sCustZIPCode <> "" And sCustZIPCode <> Nothing Then
            Print(nFC, "<RZ>" & IHSSEC.Encrypt(sCustZIPCode, sHerePwd) & "</RZ>" & Chr(13) & Chr(10))
        End If
        If sCustCountry <> "" And sCustCountry <> Nothing Then
            Print(nFC, "<RN>" & IHSSEC.Encrypt(sCustCountry, sHerePwd) & "</RN>" & Chr(13) & Chr(10))
        End If
        If sCustPhone <> "" And sCustPhone <> Nothing Then
            Print(nFC, "<RP>" & IHSSEC.Encrypt(sCustPhone, sHerePwd) & "</RP>" & Chr(13) & Chr(10))
        End If
        If sCustEmailAddress <> "" And sCustEmailAddress <> Nothing Then
            Print(nFC, "<RE>" & IHSSEC.Encrypt(sCustEmailAddress, sHerePwd) & "</RE>" & Chr(13) & Chr(10))
        End If
        If sCustCompanyName <> "" And sCustCompanyName <> Nothing Then
            Print(nFC, "<RB>" & IHSSEC.Encrypt(sCustCompanyName, sHerePwd) & "</RB>" & Chr(13) & Chr(10))
        End If
        If sCustJobTitle <> "" And sCustJobTitle <> Nothing Then
            Print(nFC, "<RJ>" & IHSSEC.Encrypt(sCustJobTitle, sHerePwd) & "</RJ>" & Chr(13) & Chr(10))
        End If
        If sCustOS <> "" And sCustOS <> Nothing Then
            Print(nFC, "<RO>" & IHSSEC.Encrypt(sCustOS, sHerePwd) & "</RO>" & Chr(13) & Chr(10))
        End If
        If sCustNLOK <> "" And sCustNLOK <> Nothing Then
            Print(nFC, "<RW>" & IHSSEC.Encrypt(sCustNLOK, sHerePwd) & "</RW>" & Chr(13) & Chr(10))
        End If
        If sCustOurInfoOk <> "" And sCustOurInfoOk <> Nothing Then
            Print(nFC, "<RX>" & IHSSEC.Encrypt(sCustOurInfoOk, sHerePwd) & "</RX>" & Chr(13) & Chr(10))
        End If
        If sCustOtherInfoOK <> "" And sCustOtherInfoOK <> Nothing Then
            Print(nFC, "<RY>" & IHSSEC.Encrypt(sCustOtherInfoOK, sHerePwd) & "</RY>" & Chr(13) & Chr(10))
        End If
        If sCustID <> "" And sCustID <> Nothing Then
            Print(nFC, "<RI>" & IHSSEC.Encrypt(sCustID, sHerePwd) & "</RI>" & Chr(13) & Chr(10))
        End If
        If sCustPwd <> "" And sCustPwd <> Nothing Then
            Print(nFC, "<RQ>" & IHSSEC.Encrypt(sCustPwd, sHerePwd) & "</RQ>" & Chr(13) & Chr(10))
        End If
        ' ReadMainConfig stops reading when it reaches this closing root tag.
        Print(nFC, "</" & PRODUCTID & ">" & Chr(13) & Chr(10))
        FileClose(nFC)
    End Sub

    ''' <summary>
    ''' Reads the config file into the customer fields. The first line must equal "&lt;Job1S&gt;",
    ''' ignoring case, or nothing is parsed. Each later line up to the matching closing tag or end
    ''' of file is passed to ParseCFGData.
    ''' </summary>
    Private Sub ReadMainConfig(ByVal nFC As Short)
        Dim sData As String = ""
        Try
            FileClose(nFC)
            FileOpen(nFC, sMainConfiguration, OpenMode.Input, OpenAccess.Read)
        Catch ex As Exception
            MsgBox("Main configuration file not found--installation is not correct.", MsgBoxStyle.Critical, Me.Text & " Error 60")
            Exit Sub
        End Try
        ' An empty file leaves sData as "", so the header check below fails and the error message
        ' is shown.
        If EOF(nFC) = False Then sData = LineInput(nFC)
        If LCase(sData) <> LCase("<" & PRODUCTID & ">") Then
            MsgBox("Your main configuration file is missing--installation is corrupt. Reconfigure or reinstall now.", MsgBoxStyle.Critical, Me.Text & " Error (1053)")
        Else
            Do While (1 = 1)
                If EOF(nFC) = False Then
                    sData = LineInput(nFC)
                Else
                    Exit Do
                End If
                If LCase(sData) = LCase("</" & PRODUCTID & ">") Then
                    FileClose(nFC)
                    Exit Do
                Else
                    ParseCFGData(sData)
                End If
            Loop
            FileClose(nFC)
            ' These defaults only run after a valid header, so a first run with a missing file
            ' leaves the flags as Nothing, and Button1_Click then shows their boxes cleared.
            If sCustNLOK = "" Or sCustNLOK = Nothing Then sCustNLOK = "1"
            If sCustOurInfoOk = "" Or sCustOurInfoOk = Nothing Then sCustOurInfoOk = "1"
            If sCustOtherInfoOK = "" Or sCustOtherInfoOK = Nothing Then sCustOtherInfoOK = "1"
        End If
    End Sub

    ''' <summary>
    ''' Parses one config line and stores its decrypted value in the field its tag names. The usual
    ''' line "&lt;TAG&gt;value&lt;/TAG&gt;" opens and closes on the same line. A line that opens a
    ''' tag without closing it leaves the tag name in the Static sOpenTag, so later calls treat
    ''' following lines as belonging to that tag until a "&lt;/TAG&gt;" line closes it.
    ''' </summary>
    Private Sub ParseCFGData(ByVal sL As String)
        Static sOpenTag As String
        Dim nFirstGT As Short
        Dim nEndTagLen As Short
        Dim nTagLen As Short
        Dim sClosingTag As String
        Dim sTemp As String
        Dim sHere As String = sL
        Dim sTag As String
        Dim sKey As String
        IHSSEC = New SN_Check2008.IHSsecurityClass()
        Try

            ' An empty line with no tag open is ignored. Inside an open tag, the empty line
            ' becomes a CR LF value for that tag.
            If sL = "" Or sL = Nothing Then
                If sOpenTag = "" Or sOpenTag = Nothing Then Exit Sub
                ' We have a closing tag but it is not in the file read
                sL = vbCrLf : nEndTagLen = Len(sL) : sTag = UCase(sOpenTag) : nTagLen = Len(sTag)
            Else
                If sOpenTag <> "" And sOpenTag <> Nothing Then
                    ' Checks whether the line ends with the closing form of the still-open tag.
                    ' For "abc</RF>" with "RF" open, Mid starts at 8 - 2 - 2 = 4, giving "</RF>",
                    ' and the value becomes "abc".
                    sClosingTag = Mid(sL, Len(sL) - Len(sOpenTag) - 2)
                    If Mid(sClosingTag, 1, 2) = "</" Then
                        sClosingTag = Mid(sClosingTag, 3, Len(sClosingTag) - 3)
                        If sClosingTag = sOpenTag Then
                            ' We have a double terminator
                            sL = Mid(sL, 1, Len(sL) - Len(sClosingTag) - 3)
                            sTag = UCase(sOpenTag) : sOpenTag = "" : nTagLen = Len(sTag)
                            GoTo ParseData
                        End If
                    End If
                End If
                nFirstGT = InStr(sL, ">") : If nFirstGT = 0 And (sOpenTag = "" Or sOpenTag = Nothing) Then MsgBox("CAUTION: your config file is corrupt at line:" & vbCrLf & sHere, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "OBDANIA®--Job-1 (1319)") : Exit Sub
                ' Tag name between "<" and the first ">". For "<RF>abc</RF>", nFirstGT is 4 and
                ' sTag is "RF". A line with no ">" inside an open tag gives Mid a negative length,
                ' which throws, and the Catch below reports the line.
                sTag = Mid(sL, 2, nFirstGT - 2) : nTagLen = Len(sTag)
                ' A line that starts with "</" plus the open tag name, in any case, closes that
                ' tag. For "</RF>" the remaining value is empty, so nothing is stored.
                If Mid(sTag, 1, 1) = "/" Then
                    If UCase(Mid(sTag, 2, nTagLen - 1)) = UCase(sOpenTag) Then
                        sTag = sOpenTag : sOpenTag = ""
                        sL = Mid(sL, 1, Len(sL) - nTagLen - 2)
                        GoTo ParseData
                    End If
                End If
                sOpenTag = sTag
                sL = Mid(sL, nFirstGT + 1, Len(sL) - nFirstGT)
                nEndTagLen = Len(sTag) + 3
                ' Takes the "/TAG" part of a trailing "</TAG>". With sL "abc</RF>" (length 8) and
                ' nEndTagLen 5, Mid(sL, 5, 3) is "/RF", so sL becomes "abc" and the tag closes on
                ' this same line.
                sClosingTag = UCase(Mid(sL, Len(sL) - nEndTagLen + 2, Len(sTag) + 1))
                sTag = UCase(sTag)
                If sClosingTag = "/" & sTag Then
                    sOpenTag = "" : sL = Mid(sL, 1, Len(sL) - nEndTagLen)
                End If
            End If
ParseData:
            ' An empty value leaves the field as it was.
            If sL = "" Then Exit Sub
            sKey = sTag
            ' Each case decrypts the value with the shared key. A result of "ERR" leaves the field
            ' unchanged, so a bad entry keeps the earlier value rather than blanking it.
            Select Case sKey
                Case "RT"
                    sTemp = IHSSEC.Decrypt(sL, sHerePwd)
                    If sTemp <> "ERR" Then sCustTitle = sTemp
                Case "RF"
                    sTemp = IHSSEC.Decrypt(sL, sHerePwd)
                    If sTemp <> "ERR" Then sCustFirstName = sTemp
                Case "RM"
                    sTemp = IHSSEC.Decrypt(sL, sHerePwd)
                    If sTemp <> "ERR" Then sCustMI = sTemp
                Case "RL"
                    sTemp = IHSSEC.Decrypt(sL, sHerePwd)
                    If sTemp <> "ERR" Then sCustLastName = sTemp
                Case "R1"
                    sTemp = IHSSEC.Decrypt(sL, sHerePwd)
                    If sTemp <> "ERR" Then sCustAddr1 = sTemp
                Case "R2"
                    sTemp = IHSSEC.Decrypt(sL, sHerePwd)
                    If sTemp <> "ERR" Then sCustAddr2 = sTemp
                Case "RC"
                    sTemp = IHSSEC.Decrypt(sL, sHerePwd)
                    If sTemp <> "ERR" Then sCustCity = sTemp
                Case "RS"
                    sTemp = IHSSEC.Decrypt(sL, sHerePwd)
                    If sTemp <> "ERR" Then sCustStateCode = sTemp
                Case "RZ"
                    sTemp = IHSSEC.Decrypt(sL, sHerePwd)
                    If sTemp <> "ERR" Then sCustZIPCode = sTemp
                Case "RN"
                    sTemp = IHSSEC.Decrypt(sL, sHerePwd)
                    If sTemp <> "ERR" Then sCustCountry = sTemp
                Case "RP"
                    sTemp = IHSSEC.Decrypt(sL, sHerePwd)
                    If sTemp <> "ERR" Then sCustPhone = sTemp
                Case "RE"
                    sTemp = IHSSEC.Decrypt(sL, sHerePwd)
                    If sTemp <> "ERR" Then sCustEmailAddress = sTemp
                Case "RB"
                    sTemp = IHSSEC.Decrypt(sL, sHerePwd)
                    If sTemp <> "ERR" Then sCustCompanyName = sTemp
                Case "RJ"
                    sTemp = IHSSEC.Decrypt(sL, sHerePwd)
                    If sTemp <> "ERR" Then sCustJobTitle = sTemp
                Case "RO"
                    sTemp = IHSSEC.Decrypt(sL, sHerePwd)
                    If sTemp <> "ERR" Then sCustOS = sTemp
                Case "RW"
                    sTemp = IHSSEC.Decrypt(sL, sHerePwd)
                    If sTemp <> "ERR" Then sCustNLOK = sTemp
                Case "RX"
                    sTemp = IHSSEC.Decrypt(sL, sHerePwd)
                    If sTemp <> "ERR" Then sCustOurInfoOk = sTemp
                Case "RY"
                    sTemp = IHSSEC.Decrypt(sL, sHerePwd)
                    If sTemp <> "ERR" Then sCustOtherInfoOK = sTemp
                Case "RI"
                    sTemp = IHSSEC.Decrypt(sL, sHerePwd)
                    If sTemp <> "ERR" Then sCustID = sTemp
                Case "RQ"
                    sTemp = IHSSEC.Decrypt(sL, sHerePwd)
                    If sTemp <> "ERR" Then sCustPwd = sTemp
                ' Unknown tags are reported but parsing carries on with the next line.
                Case Else
                    MsgBox("Caution--your configuration file has an entry for " & sKey & " that is not valid in this version of the Workshop or is corrupt", MsgBoxStyle.Critical, Me.Text & " (6109)")
            End Select

        Catch
            ' Any exception while parsing, such as the negative Mid length noted above, is
            ' reported by the tag still open. The line is then skipped.
            MsgBox("Caution--your configuration file has an entry for " & sOpenTag & " that is not valid in this version of the Workshop or is corrupt", MsgBoxStyle.Critical, Me.Text & " (6109)")
        End Try

    End Sub

    Private Sub Button3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' Quits without reading or writing the config.
        Me.Hide()
        End
    End Sub
End Class
