''' <summary>
''' The registration form. Splash fills its boxes, shows it and reads them back unless Cancelled;
''' with DoRestore set it also takes the serial number and stores it for SNCheck2008_online.
''' </summary>
Public Class RegForm2
    Dim sProductName As String = ""
    Dim sThisProductVer As String = ""
    Dim sFriendlyName As String = ""
    Dim sP3 As String = ""
    Dim sProductID As String = ""
    Dim bDoRestore As Boolean = False
    Dim bCancelled As Boolean = True

    Public WriteOnly Property SetProductName() As String
        Set(ByVal Value As String)
            sProductName = Value
            ShowCaption()
        End Set
    End Property

    Public WriteOnly Property SetThisProductVer() As String
        Set(ByVal Value As String)
            sThisProductVer = Value
            ShowCaption()
        End Set
    End Property

    Public WriteOnly Property SetFriendlyName() As String
        Set(ByVal Value As String)
            sFriendlyName = Value
            ShowCaption()
        End Set
    End Property

    Public WriteOnly Property setP3() As String
        Set(ByVal Value As String)
            sP3 = Value
        End Set
    End Property

    Public WriteOnly Property SetProductID() As String
        Set(ByVal Value As String)
            sProductID = Value
        End Set
    End Property

    Public WriteOnly Property SetTitle() As String
        Set(ByVal Value As String)
            ComboBox5.Text = Value
        End Set
    End Property

    Public WriteOnly Property SetState() As String
        Set(ByVal Value As String)
            ComboBox1.Text = Value
        End Set
    End Property

    Public WriteOnly Property SetOS() As String
        Set(ByVal Value As String)
            ComboBox24.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' The "Restore corrupt S/N" request: the serial-number entry shows.
    ''' </summary>
    Public WriteOnly Property DoRestore() As Boolean
        Set(ByVal Value As Boolean)
            bDoRestore = Value
            Label1.Visible = Value
            TextBox1.Visible = Value
        End Set
    End Property

    Public WriteOnly Property FormLeft() As Integer
        Set(ByVal Value As Integer)
            Me.Left = Value
        End Set
    End Property

    Public WriteOnly Property FormTop() As Integer
        Set(ByVal Value As Integer)
            Me.Top = Value
        End Set
    End Property

    ''' <summary>
    ''' True unless the form was closed with OK.
    ''' </summary>
    Public ReadOnly Property Cancelled() As Boolean
        Get
            Return bCancelled
        End Get
    End Property

    Private Sub ShowCaption()
        Me.Text = sFriendlyName & " (" & sProductName & ") Ver. " & sThisProductVer & " Registration"
    End Sub

    ''' <summary>
    ''' What is wrong with the confirmation boxes, or "" when each matches its pair.
    ''' </summary>
    Private Function ConfirmationProblem() As String
        If TextBox13.Text <> TextBox2.Text Then Return "The email address and its confirmation differ."
        If TextBox41.Text <> TextBox42.Text Then Return "The customer ID and its confirmation differ."
        If TextBox43.Text <> TextBox44.Text Then Return "The password and its confirmation differ."
        Return ""
    End Function

    ''' <summary>
    ''' Stores the serial number where SNCheck2008_online reads it, checks it with the library and
    ''' returns the library's message.
    ''' </summary>
    Private Function RestoreSN(ByVal sSerialNumber As String) As String
        SaveSetting("Adode Products", "English", sP3, Trim(sSerialNumber))
        Dim fsc As New SN_Check2008.SNCheck2008_online()
        fsc.SetP3 = sP3
        fsc.SetProductID = sProductID
        fsc.SetFriendlyName = sFriendlyName
        fsc.CheckSN()
        Return fsc.GetErrorMessage
    End Function

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim sProblem As String = ConfirmationProblem()
        If sProblem <> "" Then
            MsgBox(sProblem, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, Me.Text)
            Exit Sub
        End If
        If bDoRestore Then
            MsgBox(RestoreSN(TextBox1.Text), MsgBoxStyle.Information + MsgBoxStyle.OkOnly, Me.Text)
        End If
        bCancelled = False
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        bCancelled = True
        Me.Close()
    End Sub
End Class
