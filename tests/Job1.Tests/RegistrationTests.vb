Imports System.IO
Imports System.Windows.Forms
Imports Job1Registration

''' <summary>
''' The registration program's windows, shown under Xvfb; Splash's own private members are called
''' as its buttons call them, since Register Now and Exit end the process.
''' </summary>
Public Class RegistrationTests
    ''' <summary>
    ''' Each test instance gets its own GUID-named folder.
    ''' </summary>
    Private ReadOnly sFolder As String = Path.Combine(Path.GetTempPath(), "job1-reg-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(sFolder)
    End Sub

    <Fact>
    Public Sub SplashOpensWithItsTitleVersionLinkAndButtons()
        Using splash As New Splash()
            splash.Show()
            Assert.Equal("OBDANIA® Job-1 Service Registration", splash.Text)
            Assert.Equal("OBDANIA® Job-1 Service Ver. 1.1.1", splash.Controls("Label2").Text)
            Assert.Equal("www.OBDANIA.example", splash.Controls("LinkLabel1").Text)
            ' Buttons are looked up by control name and compared in Button1 to Button3 order.
            Assert.Equal({"Register Now", "Restore corrupt S/N", "Exit / End Program"}, {"Button1", "Button2", "Button3"}.Select(Function(b) splash.Controls(b).Text))
            Assert.NotNull(splash.Icon)
        End Using
    End Sub

    ''' <summary>
    ''' The test command puts the URL opener's stand-in, stubs/xdg-open, on the PATH.
    ''' </summary>
    <Fact>
    Public Sub LinkOpensTheSiteThroughTheURLOpener()
        Dim sOpened As String = Path.Combine(sFolder, "opened-urls.txt")
        ' The URL opener found on the PATH records each URL it is given in the file named here.
        Environment.SetEnvironmentVariable("JOB1_OPENED_URLS", sOpened)
        Using splash As New Splash()
            ' The URL opens in another process, so the file may appear only after the handler
            ' returns.
            CallMember(splash, "LinkLabel1_LinkClicked", Nothing, Nothing)
        End Using
        ' This polls for up to 50 × 100 ms = 5 s. If the file never appears, ReadAllLines throws
        ' and the test fails.
        For nTry As Integer = 1 To 50
            If File.Exists(sOpened) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.Equal({"http://www.OBDANIA.example"}, File.ReadAllLines(sOpened))
    End Sub

    <Fact>
    Public Sub RegistrationIsSavedEncryptedToBothFilesAndReadBack()
        Dim sMain As String = Path.Combine(sFolder, "Job1S.cfg")
        Dim sBackup As String = Path.Combine(sFolder, "BUCFG.cfg")
        Using splash As New Splash()
            ' The customer fields are set directly rather than typed into a form.
            SetFieldOf(splash, "sCustFirstName", "Jane")
            SetFieldOf(splash, "sCustLastName", "Doe")
            SetFieldOf(splash, "sCustMI", "")
            SetFieldOf(splash, "sCustStateCode", "CA")
            SetFieldOf(splash, "sCustNLOK", "0")
            ' The same data and the same Short argument 7 go to both files. ReadMainConfig below
            ' is given that same 7.
            CallMember(splash, "WriteMainConfig", CShort(7), sMain)
            CallMember(splash, "WriteMainConfig", CShort(7), sBackup)
        End Using
        For Each sFile As String In {sMain, sBackup}
            Dim sLines As String() = File.ReadAllLines(sFile)
            Assert.Equal("<Job1S>", sLines.First())
            Assert.Equal("</Job1S>", sLines.Last())
            ' Mid is 1-based, so characters 2–3 of each inner line are its tag, as in "RF" from
            ' "<RF>...". Exactly these four tags must appear, in this order.
            Assert.Equal({"RF", "RL", "RS", "RW"}, sLines.Skip(1).Take(sLines.Length - 2).Select(Function(l) Mid(l, 2, 2)))
            Assert.DoesNotContain("Jane", File.ReadAllText(sFile))
            Using splash As New Splash()
                SetFieldOf(splash, "sMainConfiguration", sFile)
                CallMember(splash, "ReadMainConfig", CShort(7))
                ' sCustOurInfoOk is never set before writing, yet reads back as "1". sCustMI,
                ' written as "", reads back as Nothing.
                Assert.Equal({"Jane", "Doe", "CA", "0", "1"}, {"sCustFirstName", "sCustLastName", "sCustStateCode", "sCustNLOK", "sCustOurInfoOk"}.Select(Function(f) FieldOf(splash, f)))
                Assert.Null(FieldOf(splash, "sCustMI"))
            End Using
        Next
        ' A folder that cannot be written gives Error 61, and the program goes on.
        Using splash As New Splash()
            ' The subfolder does not exist, so the write fails. The failure shows a box whose
            ' title ends in "Error 61" instead of throwing.
            Assert.EndsWith("Error 61", TitleOfMessageBoxShownBy(Sub() CallMember(splash, "WriteMainConfig", CShort(7), Path.Combine(sFolder, "missing", "Job1S.cfg"))))
        End Using
    End Sub

    ''' <summary>
    ''' Runs an action that shows a message box, closes the box, and returns its title.
    ''' </summary>
    Private Shared Function TitleOfMessageBoxShownBy(ByVal action As Action) As String
        Dim sTitle As String = Nothing
        ' A WinForms timer ticks on the UI thread's message loop. The modal box keeps that loop
        ' running while action is blocked, so Tick can find and close the box.
        Using closer As New Timer() With {.Interval = 100}
            AddHandler closer.Tick, Sub()
                                        Dim box As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Modal)
                                        ' If no modal form ever opens, sTitle stays Nothing and
                                        ' the caller's assertion fails.
                                        If box IsNot Nothing Then sTitle = box.Text : box.Close()
                                    End Sub
            closer.Start()
            ' Leaving Using disposes the timer, so it stops once action returns.
            action()
        End Using
        Return sTitle
    End Function

    <Fact>
    Public Sub RegFormRefusesDifferingConfirmationsAndTellsCancelFromOK()
        Using form As New RegForm2()
            form.Show()
            ' Clicking the second button must mark the form as cancelled.
            CType(FieldOf(form, "_Button2"), Button).PerformClick()
            Assert.True(form.Cancelled)
        End Using
        Using form As New RegForm2()
            form.Show()
            CType(FieldOf(form, "_TextBox13"), TextBox).Text = "jane@example.com"
            CType(FieldOf(form, "_TextBox2"), TextBox).Text = "jane@example.org"
            ' TextBox13 and TextBox2 are the email pair; TextBox43 and TextBox44 are the password
            ' pair. The email pair is checked first, and an empty string means both pairs match.
            Assert.Contains("email", CStr(CallMember(form, "ConfirmationProblem")))
            CType(FieldOf(form, "_TextBox2"), TextBox).Text = "jane@example.com"
            CType(FieldOf(form, "_TextBox43"), TextBox).Text = "secret"
            Assert.Contains("password", CStr(CallMember(form, "ConfirmationProblem")))
            CType(FieldOf(form, "_TextBox44"), TextBox).Text = "secret"
            Assert.Equal("", CallMember(form, "ConfirmationProblem"))
            CType(FieldOf(form, "_Button1"), Button).PerformClick()
            Assert.False(form.Cancelled)
        End Using
    End Sub

    <Fact>
    Public Sub RestoreStoresTheTypedSerialNumberAndReportsTheLibrarysMessage()
        ' A fresh P3 gives the stored serial a settings key no other run has used.
        Dim sP3 As String = "Test" & Guid.NewGuid().ToString("N")
        Using form As New RegForm2()
            form.setP3 = sP3
            form.SetProductID = "021"
            form.SetFriendlyName = "OBDANIA® Job-1 Service"
            ' DoRestore is set before Show so the serial box is visible.
            form.DoRestore = True
            form.Show()
            Assert.True(CType(FieldOf(form, "_TextBox1"), TextBox).Visible)
            ' RestoreSN trims the typed text before storing it. It then reports (193), the same
            ' code CheckSN gives for a stored serial that does not decrypt.
            Dim sMessage As String = CallMember(form, "RestoreSN", " typed serial ")
            Assert.Equal("typed serial", GetSetting("Adode Products", "English", sP3, ""))
            Assert.EndsWith("(193)", sMessage)
        End Using
    End Sub
End Class
