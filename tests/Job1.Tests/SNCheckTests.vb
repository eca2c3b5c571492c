Imports SN_Check2008_online

''' <summary>
''' The trial and serial-number check, run through CheckSN as a program calls it. Each test takes a
''' P3 of its own, so its settings start empty.
''' </summary>
Public Class SNCheckTests
    ''' <summary>
    ''' Stored settings are keyed by P3, so a new GUID per instance keeps tests from seeing each
    ''' other's trial or serial records.
    ''' </summary>
    Private ReadOnly sP3 As String = "Test" & Guid.NewGuid().ToString("N")

    ''' <summary>
    ''' Each call models a new program run, so state carries between runs only through the stored
    ''' settings.
    ''' </summary>
    Private Function NewCheck() As SNCheck2008_online
        Dim check As New SNCheck2008_online()
        check.SetFriendlyName = "Job-1 Test"
        check.SetProductID = "Job1S"
        check.SetP3 = sP3
        check.SetLengthOfTrialInDays = 30
        Return check
    End Function

    <Fact>
    Public Sub FirstRunStartsTheTrialAndTheNextRunContinuesIt()
        Dim first As SNCheck2008_online = NewCheck()
        ' The first run records the trial under "DI" & P3, and today's Julian number does not
        ' appear in that record as plain text.
        Assert.True(first.CheckSN())
        Assert.EndsWith("(418)", first.GetErrorMessage)
        Dim sStored As String = GetSetting("Adode Products", "DI" & sP3, "Lang", "")
        Assert.NotEqual("", sStored)
        Assert.DoesNotContain(first.GARRALIN001.JulianDateMMDDYYYY("today").ToString(), sStored)

        Dim second As SNCheck2008_online = NewCheck()
        Assert.True(second.CheckSN())
        ' The second run finds that record and continues the trial.
        Assert.EndsWith("(473)", second.GetErrorMessage)
    End Sub

    <Fact>
    Public Sub TrialStartedLongerAgoThanItsLengthHasExpired()
        Dim check As SNCheck2008_online = NewCheck()
        ' The failure message names the day the 30-day trial ends.
        check.SetTestDateToday = "01012000"
        Assert.False(check.CheckSN())
        Assert.EndsWith("(481)", check.GetErrorMessage)
        Assert.Contains("01/31/2000", check.GetErrorMessage)
    End Sub

    <Fact>
    Public Sub TamperedTrialRecordWarnsTwiceThenExpires()
        ' A hand-edited trial record gives a warning code (431) on the first run. The next two
        ' runs still pass with (453), and the run after that fails with (457).
        SaveSetting("Adode Products", "DI" & sP3, "Lang", "edited by hand")
        Dim check As SNCheck2008_online = NewCheck()
        Assert.True(check.CheckSN())
        Assert.EndsWith("(431)", check.GetErrorMessage)
        For Each nRun As Integer In {1, 2}
            check = NewCheck()
            Assert.True(check.CheckSN())
            Assert.EndsWith("(453)", check.GetErrorMessage)
        Next
        check = NewCheck()
        Assert.False(check.CheckSN())
        Assert.EndsWith("(457)", check.GetErrorMessage)
    End Sub

    <Fact>
    Public Sub SerialNumberThatDoesNotDecryptAsksForItAgain()
        ' A stored serial that does not decrypt fails the check and sets GetReenterSN so the
        ' caller asks again.
        SaveSetting("Adode Products", "English", sP3, "not a serial number")
        Dim check As SNCheck2008_online = NewCheck()
        Assert.False(check.CheckSN())
        Assert.EndsWith("(193)", check.GetErrorMessage)
        Assert.True(check.GetReenterSN)
    End Sub

    <Fact>
    Public Sub BetaPastItsMonthHasExpired()
        Dim check As SNCheck2008_online = NewCheck()
        ' A beta build whose death month and year are past fails with (181).
        check.SetIsBetaVersion = True
        check.SetBetaDeathMonth = "1"
        check.SetBetaDeathYear = "2000"
        Assert.False(check.CheckSN())
        Assert.EndsWith("(181)", check.GetErrorMessage)
    End Sub

    <Fact>
    Public Sub LocalMACAddressIsOneOfThisMachinesAdapters()
        ' These are the Linux sysfs adapter addresses, upper-cased. The all-zero address is
        ' excluded before the check.
        Dim addresses = IO.Directory.GetDirectories("/sys/class/net").Select(Function(d) IO.File.ReadAllText(d & "/address").Trim().ToUpperInvariant())
        Assert.Contains(NewCheck().LocalMACAddress(), addresses.Where(Function(a) a <> "00:00:00:00:00:00"))
    End Sub

    <Fact>
    Public Sub EncryptionRoundTripsWithItsKeyOnly()
        Dim sec As New IHSsecurityClass()
        ' The ciphertext must hide the plain text and contain no "<".
        Dim sCipher As String = sec.Encrypt("Jane Doe, 1 Main St.", "key one")
        Assert.DoesNotContain("Jane", sCipher)
        Assert.DoesNotContain("<", sCipher)
        Assert.Equal("Jane Doe, 1 Main St.", sec.Decrypt(sCipher, "key one"))
        ' Decrypt returns "ERR" for a wrong key or for text that is not ciphertext, and returns ""
        ' for an empty string.
        Assert.Equal("ERR", sec.Decrypt(sCipher, "key two"))
        Assert.Equal("ERR", sec.Decrypt("plain text", "key one"))
        Assert.Equal("", sec.Decrypt("", "key one"))
    End Sub
End Class
