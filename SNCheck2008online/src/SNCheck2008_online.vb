Imports WbemScripting
Imports Class_IHSencryption
Imports Class_GARRALIN001Online
Imports System.Math
Imports System.String


Public Class SNCheck2008_online
    Private SNValue As String
    Private sProductID As String
    Private sURL As String
    Public fED As Class_IHSencodeDecode
    Public IHSsec As IHSsecurityClass
    Private Const PRODUCTKEYCODE As String = "AyBtlQgrA"
    Public GARRALIN001 As New Class_GARRALIN001Online.Class_GARRALIN001

    Private P3 As String = "Plug-In"
    Private sFriendlyName As String
    Private sPurchaseURL As String
    Private nTrialLengthInDays As Int16 = 0
    Private bDemoVersion As Boolean = False
    Private bBetaVersion As Boolean = False
    Private sBetaDeathMonth As String
    Private sBetaDeathYear As String
    Private bNeedSNEntered As Boolean = False
    Private sFirstDate As String = "" 'globally defined variable to hold the encrypted sharewareinitialdate value


    Private sTestDateNow As String = ""
    Private bQ As Boolean = False


    'this gets set by the calling class file...for testing only...best if left blank
    Private sUserID As String 'globally defined variable
    Private sUserIDis As String 'globally defined variable

    Private sProductIs As String
    Private bGotSN As Boolean = False


    Private sMyErrorString As String = ""

    Public Function LocalMACAddress() As String
        Dim sMACAddress As String = ""

        Dim MACAddress As SWbemObject
        Dim MACAddressSet As SWbemObjectSet

        'Create a new WMI instance.
        'For more information on what to pass instead of Nothing, 
        ' see Moniker Overview in the MSDN library.
        MACAddressSet = GetObject("winmgmts:").ExecQuery("SELECT MACAddress FROM Win32_NetworkAdapter WHERE ((MACAddress Is Not NULL) AND (Manufacturer <> 'Microsoft'))")

        'Iterate through the collection
        For Each MACAddress In MACAddressSet
            'get the first MAC address from the collection
            sMACAddress = MACAddress.MACAddress

            Exit For
        Next
        Return sMACAddress

    End Function

    Private Function GetSN() As String
        'VBGetSetting only support HKCU
        SNValue = GetSetting("Adode Products", "English", P3, "")

        Return SNValue
    End Function

    Private Function StripColons(ByVal sMyAddress As String) As String
        Dim myLen As Int16 = Len(sMyAddress)
        Dim I As Int16

        Dim sMAC As String = ""
        Dim c As String
        For I = 1 To myLen
            c = Mid(sMyAddress, I, 1)
            If c >= "A" And c <= "Z" Then sMAC &= c
            If c >= "a" And c <= "z" Then sMAC &= c
            If c >= "0" And c <= "9" Then sMAC &= c
        Next

        Return sMAC
    End Function

    Private Function ReverseMAC(ByVal sEMAC As String) As String
        Dim I, J As Int16
        Dim sRMAC As String = ""


        I = Len(sEMAC)
        For J = I To 1 Step -1
            sRMAC = sRMAC & Mid(sEMAC, J, 1)
        Next J

        Return sRMAC

    End Function
    Public Function CheckSN() As Boolean

        Dim lToday As Long
        Dim lExpireDate As Long
        Dim lComma As Long
        Dim lYear As Long
        Dim i As Int16
        Dim sSN As String
        Dim sConAdd As String, sMyConnectionMACAddress As String
        Dim sDate As String
        Dim sJ As String
        Dim sSerialNum As String
        Dim sWhen As String

        CheckSN = False

        fED = New Class_IHSencryption.Class_IHSencodeDecode
        IHSsec = New IHSsecurityClass
        GARRALIN001 = New Class_GARRALIN001Online.Class_GARRALIN001


        If bDemoVersion = True Then
            'demo version catch, so cannot be fooling ourselves here
            sMyErrorString = sFriendlyName & ": This demo version expires " & sBetaDeathMonth & "/1/" & sBetaDeathYear & ") " & sFriendlyName & " (165)"
            CheckSN = True
        End If

        If bBetaVersion Then
            'beta test testing was over for this version as of sBetaDeathMonth/sBetaDeathYear
            Dim iNowMonth As Int16 = DateTime.Today.Month
            Dim iNowYear As Int16 = DateTime.Today.Year

            If iNowYear >= Val(sBetaDeathYear) Then
                If iNowMonth >= Val(sBetaDeathMonth) Or iNowYear > Val(sBetaDeathYear) Then
                    'beta has expired..force users to update their beta
                    sJ = "Thanks for your help with " & sFriendlyName & " beta software.  We're sorry, but your beta version of this software is expired.  Please visit " & sPurchaseURL & " to see what's new now."
                    If bDemoVersion Then
                        sJ = "Thank you for trying " & sFriendlyName & ".  We're sorry, but your demo version of this software is expired.  Please visit www.vendor.example/Job1 to purchase your registered copies of Job-1. "
                    End If
                    sMyErrorString = sJ & " (181)"
                    Return False
                End If
            End If
        End If

        'get the serial number
        sSN = GetSN()

        'an encrypted serial number is in the registry, decrypt it first
        '-----------------------------------------------------------------------------------------------

        Dim sSNHE As String
        'decrypt the key
        sSNHE = IHSsec.Decrypt(Strings.Trim(sSN), PRODUCTKEYCODE)

        If sSNHE <> "ERR" Then
            sSN = sSNHE
        Else
            'decrypt didn't work, SN is bad
            sMyErrorString = "Your " & sFriendlyName & " software serial number is corrupt.  Please re-enter your serial number. (193)"
            bNeedSNEntered = True
            Return False
        End If
        '--------------------------------------------------------------------------

        Dim sGARRALIN As String
        sGARRALIN = Mid(sSN, 1, 4)
        If sGARRALIN <> "GARRALIN," Then
            'not a valid sn
            sSN = ""
            'now follow the shareware path
        Else

            'it's registered software
            '-----------------------------------------------------------------------------------
            'this ensures that we take account of editing the MACaddress, checking only GARRALIN, which
            ' some precocious programmers could do
            '        'make sure the mac address = the mac address in the serial number
            '------------------------------------------------------------------------------------
            Dim sMacAdd As String


            'get the GARRALIN, from the sn
            lComma = Len(sSN)
            sSN = Mid(sSN, 5, lComma - 4)

            'get the mac address
            lComma = InStr(sSN, ",")
            sMacAdd = Mid(sSN, 1, lComma - 1)

            'reverse the mac address
            sMacAdd = ReverseMAC(sMacAdd)

            'get the computer's mac address (or first network card that returns one)
            sConAdd = LocalMACAddress()

            sMyConnectionMACAddress = StripColons(sConAdd)

            If sMyConnectionMACAddress <> sMacAdd Then
                'sn mac (which was created to identify a registered user) is different from the 
                ' mac address of the current machine
                GoTo RunTrial
            End If

            'now we're basically building the shareware trial infrastructure
            '------------------------------------------------------------------------------------
            'remove the sMacAdd and the preceding comma from sSN
            lComma = Len(sSN) - lComma - 1
            sSN = Mid(sSN, Len(sMacAdd) + 2, lComma + 1)

            'get the serial number itself
            lComma = InStr(sSN, ",")
            sSerialNum = Mid(sSN, 1, lComma - 1)
            'reposition the sSN string to deal with the productid
            lComma = Len(sSN) - Len(sSerialNum) - 1
            sSN = Mid(sSN, Len(sSerialNum) + 2, lComma + 1)

            'get the productid
            lComma = InStr(sSN, ",")
            sProductIs = Mid(sSN, 1, lComma - 1)
            If sProductIs <> sProductID Then
                'account for editing the productid
                GoTo RunTrial
            End If
            'reposition the sSN string to deal with the username
            lComma = Len(sSN) - Len(sProductID) - 1
            sSN = Mid(sSN, Len(sProductID) + 2, lComma + 1)

            'get the user ID
            lComma = InStr(sSN, ",")
            sUserID = Mid(sSN, 1, lComma - 1)

            If (sUserIDis <> "") And (sUserIDis <> Nothing) Then
                'for online plugin testing
                If sUserIDis <> sUserID Then
                    GoTo RunTrial 'if true, this isn't our user 
                End If
            End If

            'Reposition the sSN variable to deal with the sWhen value
            lComma = Len(sSN) - Len(sUserID) - 1
            sSN = Mid(sSN, Len(sUserID) + 2, lComma + 1)

            'get the encrypted sWhen value
            lComma = InStr(sSN, ",")
            sWhen = Mid(sSN, 1, lComma - 1)

            If (sWhen <> "") And (sWhen <> Nothing) Then
                'always six characters
                If Len(sWhen) <> 6 Then
                    GoTo RunTrial
                End If
            End If

            lComma = Len(sSN) - Len(sWhen) - 1
            'lComma should equal 0 in this spot
            sSN = Mid(sSN, Len(sWhen) + 2, lComma + 1)
            i = Val(Mid(sWhen, 1, 2))
            If i = 0 And Val(sWhen) = 0 Then
                'this sn is always valid
                'so do nothing here
            Else
                'does not always last forever
                'this sn will timeout it's slid down the polls of life'
                'and raise it up 1-month
                i = Val(Mid(sWhen, 1, 2)) + 1 'change month by 1 month increments
                lYear = Val(Mid(sWhen, 3, 4))
                If i > 12 Then
                    'reset the month and increment the year by one
                    i = 1
                    lYear = lYear + 1
                End If

                sDate = LTrim(Str(i)) & "/01/" & LTrim(Str(lYear))

                'now adjust this date to the date today
                lExpireDate = GARRALIN001.JulianDateMMDDYYYY(sDate)

                lToday = GARRALIN001.JulianDateMMDDYYYY("today")

                'if the day you bought software for one month inlfates to the next month end day, 
                'for instance if you bought your software on May 31, the next expiration date
                ' would be in August 30 and you would lose 2 days.  YOu would lose one day
                'if you bought it in December.
                
                If lToday > lExpireDate Then
                    sMyErrorString = "Your " & sFriendlyName & " software trial period has expired. The software will no longer run unless you purchase and register it. See " & sURL & " for more information on purchasing " & sFriendlyName & "(" & sProductID & ").  " & sFriendlyName & " - Thank you for your interest (267)"

                    Return False
                End If
                sMyErrorString = "Thanks for trying" & sFriendlyName & ".  Your software expires in " & Str(lExpireDate - lToday) _
                & " days.  See " & sPurchaseURL & " for more information on purchasing " & sFriendlyName & "(" & sProductID & ").  " & sFriendlyName & " - Trial Period Will Expire Soon! (273)"


            End If

            'and this is our single valid path
            If sSN <> "GARRALIN," Then
                GoTo RunTrial
            End If

            bGotSN = True

            Return True
        End If

RunTrial:
        'don't have the registered user APC
        'perform shareware functions here
        If Not SharewareCheck() Then
            If Not bQ Then
                sMyErrorString = "Your " & sFriendlyName & " software serial number is invalid--this software cannot run until the serial number is valid. See " & sURL & " to contact us for support.  " & sFriendlyName & " (" & sProductID & ") - Serial Number Is NOT valid (287)"

            End If
            Return False
        End If

        Return True

    End Function

    'For reading only
    Public Property UserIDis() As String
        Get
            Return sUserID
        End Get

        'For writing only, for testin.  shouldn't be used in live environment
        Set(ByVal Value As String)
            sUserIDis = Value
        End Set
    End Property
    
    Public WriteOnly Property SetP3() As String
        Set(ByVal Value As String)
            P3 = Value
        End Set
    End Property

    Public WriteOnly Property SetProductID() As String
        Set(ByVal Value As String)
            sProductID = Value
        End Set
    End Property

    Public WriteOnly Property SetURL() As String
        Set(ByVal Value As String)
            sURL = Value
        End Set
    End Property

    Public WriteOnly Property SetFriendlyName() As String
        Set(ByVal value As String)
            sFriendlyName = value
        End Set
    End Property

    Public WriteOnly Property SetBetaDeathMonth() As String
        Set(ByVal value As String)
            sBetaDeathMonth = value
        End Set
    End Property

    Public WriteOnly Property SetBetaDeathYear() As String
        Set(ByVal value As String)
            sBetaDeathYear = value
        End Set
    End Property


    Public WriteOnly Property SetIsDemoVersion() As Boolean
        Set(ByVal Value As Boolean)
            bDemoVersion = Value
        End Set
    End Property

    Public WriteOnly Property SetIsBetaVersion() As Boolean
        Set(ByVal Value As Boolean)
            bBetaVersion = Value
        End Set
    End Property


    Public WriteOnly Property SetPurchaseURL() As String
        Set(ByVal Value As String)
            sPurchaseURL = Value
        End Set
    End Property

    Public WriteOnly Property SetLengthOfTrialInDays() As Int16
        Set(ByVal Value As Int16)
            nTrialLengthInDays = Value
        End Set
    End Property


    'test variables
    Public WriteOnly Property SetTestDateToday() As String
        Set(ByVal Value As String)
            sTestDateNow = Value
        End Set
    End Property

    Public ReadOnly Property GetReenterSN() As Boolean
        Get
            Return bNeedSNEntered
        End Get
    End Property
    Private Sub SaveRegSetting()
        SaveSetting("Adode Products", "DI" & P3, "Lang", sFirstDate)
    End Sub

    Private Function SharewareCheck() As Boolean

        Dim GARRALIN001 As New Class_GARRALIN001
        Dim IHSsec As New IHSsecurityClass

        Dim sToday As String = DateAndTime.Today.Month
        If Len(sToday) = 1 Then sToday = "0" & sToday
        sToday = sToday & DateAndTime.Today.Day
        If Len(sToday) = "3" Then sToday = Mid(sToday, 1, 2) & "0" & Mid(sToday, 3, 1)
        sToday = sToday & DateAndTime.Today.Year
        Dim lToday As Int32 = GARRALIN001.JulianDateMMDDYYYY(sToday)

        sFirstDate = GetSetting("Adode Products", "DI" & P3, "Lang", "")

        Dim sComputedDate As String

        sComputedDate = IHSsec.Decrypt(sFirstDate, PRODUCTKEYCODE)

        If (sTestDateNow <> "") And (sTestDateNow <> Nothing) Then
            'this for testing only, and if you remove it, you'll have to allow testdatenow to be public and read/write
            sComputedDate = GARRALIN001.JulianDateMMDDYYYY(sTestDateNow)
        End If
        sFirstDate = sComputedDate
        If (sFirstDate = "") Or (sFirstDate = Nothing) Then
            'this is the first time we're running this program,,we know this as we incremented the 
            'registry entry to one and left it blank
            sFirstDate = IHSsec.Encrypt(lToday.ToString, PRODUCTKEYCODE)
            SaveRegSetting()
            sFirstDate = GARRALIN001.JulianToCal(lToday + nTrialLengthInDays, 1)
            sMyErrorString = "Your trial of " & sFriendlyName & " software will continue through " & vbCrLf & sFirstDate & vbCrLf & "We recommend you purchase and register your copy now...before it expires. --go to this URL to purchase and register: " & sPurchaseURL & ("(418)")
        Else

            If LCase(sComputedDate) = "err" Then
                'this is the second time we've run this program
                'but the user tampered with the registry entry
                sFirstDate = IHSsec.Encrypt("1", PRODUCTKEYCODE)
                SaveRegSetting()
                sMyErrorString = "Your " & sFriendlyName & " registration and trial has been tampered with. You need to register your software now or it will time out irrevocably.  You can use it only 3 more times before it fails completely--go to this URL NOW to purchase and register: " & sPurchaseURL & "  (431)"
            Else
                sFirstDate = sComputedDate

                Dim iFoolMe As Int32 = Val(sComputedDate)

                If (iFoolMe = 25) Or (iFoolMe = 50) Then
                    sFirstDate = IHSsec.Encrypt((1 + iFoolMe).ToString, PRODUCTKEYCODE)
                    SaveRegSetting()
                    sMyErrorString = "Your " & sFriendlyName & " registration and trial has been tampered with and you have ignored all warnings.  This software has expired.  You have only this chance to purchase and register it properly--immediately go to this URL to purchase and register: " & sPurchaseURL & " (447)"
                ElseIf iFoolMe < 3 Then
                    'less than this then
                    sFirstDate = IHSsec.Encrypt((1 + iFoolMe).ToString, PRODUCTKEYCODE)
                    SaveRegSetting()
                    sMyErrorString = "Your " & sFriendlyName & " registration and trial has been tampered with. You need to purchase and register your software now or it will time out irrevocably.  You're on borrowed time--immediately go to this URL to purchase and register: " & sPurchaseURL & " (453)"
                ElseIf (iFoolMe < 50000) Then
                    'this software was registered, or has been working, less than one month when the user tampered with the registry entry
                    'no chance on this one...run it one month and the trial is over
                    'could use a registry sniffer, blank out the registry entry, date today minus 40
                    'and get down to say ,,, 60, but after running the program a second time around,,,the registry entry
                    'would be tampered with and the program would expire
                    sMyErrorString = "Your trial " & sFriendlyName & " software was tampered with and has expired.  Purchase and register now if you want to continue to use this software--immediately go to this URL to purchase and register: " & sPurchaseURL & " (457)"
                    bQ = True
                    Return False
                Else


                    'normal operations
                    If nTrialLengthInDays <= 0 Then
                        'this is a registered version, so see SNCheck instead
                        'so hitting this spot is not good...get out fast
                        Return False
                    End If
                    sFirstDate = GARRALIN001.JulianToCal(iFoolMe + nTrialLengthInDays, 1)
                    If (iFoolMe + nTrialLengthInDays) >= lToday Then
                        sMyErrorString = "Your " & nTrialLengthInDays.ToString & " day " & sFriendlyName & " software trial will continue through " & vbCrLf & sFirstDate & vbCrLf & "Go to this URL to purchase and register: " & sPurchaseURL & " (" & sToday & " (473)"
                    Else
                        sMyErrorString = "Your " & nTrialLengthInDays.ToString & " day trial of " & sFriendlyName & " software expired on " & sFirstDate & "." & vbCrLf & "Go to this URL to purchase and register: " & sPurchaseURL & " (481)"
                        bQ = True
                        Return False
                    End If
                End If


            End If
        End If


        Return True

    End Function


    Public Function PesterThemToBuyIt() As String
        Return ""
    End Function

    Public ReadOnly Property GetErrorMessage() As String
        Get
            Return sMyErrorString
        End Get
    End Property

    Public ReadOnly Property GetIsInTrial() As Boolean
        Get
            Return bGotSN
        End Get
    End Property

End Class
