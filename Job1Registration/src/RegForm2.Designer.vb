<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RegForm2
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' One row a field: its label at the left, the box that Splash fills and reads at the right.
    ''' The serial-number row shows only for a restore request.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.ComboBox5 = New System.Windows.Forms.ComboBox()
        Me.TextBox8 = New System.Windows.Forms.TextBox()
        Me.TextBox7 = New System.Windows.Forms.TextBox()
        Me.TextBox6 = New System.Windows.Forms.TextBox()
        Me.TextBox9 = New System.Windows.Forms.TextBox()
        Me.TextBox10 = New System.Windows.Forms.TextBox()
        Me.TextBox11 = New System.Windows.Forms.TextBox()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.TextBox12 = New System.Windows.Forms.TextBox()
        Me.TextBox14 = New System.Windows.Forms.TextBox()
        Me.TextBox15 = New System.Windows.Forms.TextBox()
        Me.TextBox13 = New System.Windows.Forms.TextBox()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.TextBox16 = New System.Windows.Forms.TextBox()
        Me.TextBox17 = New System.Windows.Forms.TextBox()
        Me.ComboBox24 = New System.Windows.Forms.ComboBox()
        Me.TextBox41 = New System.Windows.Forms.TextBox()
        Me.TextBox42 = New System.Windows.Forms.TextBox()
        Me.TextBox43 = New System.Windows.Forms.TextBox()
        Me.TextBox44 = New System.Windows.Forms.TextBox()
        Me.CheckBox21 = New System.Windows.Forms.CheckBox()
        Me.CheckBox22 = New System.Windows.Forms.CheckBox()
        Me.CheckBox23 = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.Location = New System.Drawing.Point(12, 12)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox1.TabStop = False
        Me.Controls.Add(Me.PictureBox1)
        '
        'Fields, each with its label
        '
        Dim fields As Object(,) = {{"Title", Me.ComboBox5}, {"First name", Me.TextBox8}, {"Middle initial", Me.TextBox7},
            {"Last name", Me.TextBox6}, {"Address", Me.TextBox9}, {"Address (line 2)", Me.TextBox10}, {"City", Me.TextBox11},
            {"State", Me.ComboBox1}, {"ZIP code", Me.TextBox12}, {"Country", Me.TextBox14}, {"Phone", Me.TextBox15},
            {"Email address", Me.TextBox13}, {"Confirm email address", Me.TextBox2}, {"Company", Me.TextBox16},
            {"Job title", Me.TextBox17}, {"Operating system", Me.ComboBox24}, {"Customer ID", Me.TextBox41},
            {"Confirm customer ID", Me.TextBox42}, {"Password", Me.TextBox43}, {"Confirm password", Me.TextBox44}}
        For nRow As Integer = 0 To fields.GetUpperBound(0)
            Dim field As System.Windows.Forms.Control = fields(nRow, 1)
            Dim label As New System.Windows.Forms.Label()
            label.Text = fields(nRow, 0)
            label.Location = New System.Drawing.Point(12, 56 + nRow * 26)
            label.Size = New System.Drawing.Size(150, 20)
            field.Location = New System.Drawing.Point(170, 53 + nRow * 26)
            field.Size = New System.Drawing.Size(300, 20)
            field.TabIndex = nRow
            Me.Controls.Add(label)
            Me.Controls.Add(field)
        Next
        Me.TextBox43.UseSystemPasswordChar = True
        Me.TextBox44.UseSystemPasswordChar = True
        '
        'CheckBox21, CheckBox22, CheckBox23
        '
        Me.CheckBox21.Text = "Send me the newsletter"
        Me.CheckBox21.Location = New System.Drawing.Point(170, 578)
        Me.CheckBox22.Text = "Send me news of your products"
        Me.CheckBox22.Location = New System.Drawing.Point(170, 600)
        Me.CheckBox23.Text = "Send me offers from other companies"
        Me.CheckBox23.Location = New System.Drawing.Point(170, 622)
        For Each box As System.Windows.Forms.CheckBox In {Me.CheckBox21, Me.CheckBox22, Me.CheckBox23}
            box.Size = New System.Drawing.Size(300, 20)
            Me.Controls.Add(box)
        Next
        '
        'Label1, TextBox1: the serial number for a restore
        '
        Me.Label1.Text = "Serial number"
        Me.Label1.Location = New System.Drawing.Point(12, 652)
        Me.Label1.Size = New System.Drawing.Size(150, 20)
        Me.Label1.Visible = False
        Me.TextBox1.Location = New System.Drawing.Point(170, 649)
        Me.TextBox1.Size = New System.Drawing.Size(300, 20)
        Me.TextBox1.Visible = False
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TextBox1)
        '
        'Button1, Button2
        '
        Me.Button1.Text = "OK"
        Me.Button1.Location = New System.Drawing.Point(314, 684)
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button2.Text = "Cancel"
        Me.Button2.Location = New System.Drawing.Point(395, 684)
        Me.Button2.Size = New System.Drawing.Size(75, 23)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Button2)
        '
        'RegForm2
        '
        Me.AcceptButton = Me.Button1
        Me.CancelButton = Me.Button2
        Me.ClientSize = New System.Drawing.Size(484, 719)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RegForm2"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents ComboBox5 As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox8 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox7 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox6 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox9 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox10 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox11 As System.Windows.Forms.TextBox
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox12 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox14 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox15 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox13 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox16 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox17 As System.Windows.Forms.TextBox
    Friend WithEvents ComboBox24 As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox41 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox42 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox43 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox44 As System.Windows.Forms.TextBox
    Friend WithEvents CheckBox21 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox22 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox23 As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
End Class
