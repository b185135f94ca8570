Namespace LocO
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'WICHTIG: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten der Prozedur ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    Private components As System.ComponentModel.IContainer
    Private mainMenu1 As System.Windows.Forms.MainMenu

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.mainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.lblGPS = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.Button2 = New System.Windows.Forms.Button
        Me.lblSat = New System.Windows.Forms.Label
        Me.Button1 = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.barSat = New System.Windows.Forms.ProgressBar
        Me.lblSatZeit = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.lblLatitude = New System.Windows.Forms.Label
        Me.lblLongitude = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.Button3 = New System.Windows.Forms.Button
        Me.edtNickname = New System.Windows.Forms.TextBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.edtUserid = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.chkDisplayOn = New System.Windows.Forms.CheckBox
        Me.edtPosAkt = New System.Windows.Forms.NumericUpDown
        Me.Label8 = New System.Windows.Forms.Label
        Me.TabPage4 = New System.Windows.Forms.TabPage
        Me.lblLastNick = New System.Windows.Forms.Label
        Me.Label19 = New System.Windows.Forms.Label
        Me.lblLastDate = New System.Windows.Forms.Label
        Me.lblLastLat = New System.Windows.Forms.Label
        Me.lblLastLon = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.Button5 = New System.Windows.Forms.Button
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.lblVer = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.lblGPSStatus = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.UpdTimer = New System.Windows.Forms.Timer
        Me.resetTimer = New System.Windows.Forms.Timer
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.MenuItem7 = New System.Windows.Forms.MenuItem
        Me.MenuItem8 = New System.Windows.Forms.MenuItem
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'mainMenu1
        '
        Me.mainMenu1.MenuItems.Add(Me.MenuItem1)
        Me.mainMenu1.MenuItems.Add(Me.MenuItem2)
        '
        'MenuItem1
        '
        Me.MenuItem1.MenuItems.Add(Me.MenuItem3)
        Me.MenuItem1.MenuItems.Add(Me.MenuItem5)
        Me.MenuItem1.MenuItems.Add(Me.MenuItem4)
        Me.MenuItem1.MenuItems.Add(Me.MenuItem6)
        Me.MenuItem1.Text = "Menü"
        '
        'MenuItem5
        '
        Me.MenuItem5.Text = "Über"
        '
        'MenuItem4
        '
        Me.MenuItem4.Text = "-"
        '
        'MenuItem6
        '
        Me.MenuItem6.Text = "Beenden"
        '
        'MenuItem2
        '
        Me.MenuItem2.Text = "Display aus"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TabControl1.Location = New System.Drawing.Point(0, 33)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(240, 235)
        Me.TabControl1.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.lblGPS)
        Me.TabPage1.Controls.Add(Me.Label9)
        Me.TabPage1.Controls.Add(Me.Button2)
        Me.TabPage1.Controls.Add(Me.lblSat)
        Me.TabPage1.Controls.Add(Me.Button1)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Controls.Add(Me.barSat)
        Me.TabPage1.Controls.Add(Me.lblSatZeit)
        Me.TabPage1.Controls.Add(Me.Label6)
        Me.TabPage1.Controls.Add(Me.lblLatitude)
        Me.TabPage1.Controls.Add(Me.lblLongitude)
        Me.TabPage1.Controls.Add(Me.Label4)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Location = New System.Drawing.Point(0, 0)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(240, 212)
        Me.TabPage1.Text = "Position"
        '
        'lblGPS
        '
        Me.lblGPS.Location = New System.Drawing.Point(14, 13)
        Me.lblGPS.Name = "lblGPS"
        Me.lblGPS.Size = New System.Drawing.Size(219, 20)
        Me.lblGPS.Text = "-"
        Me.lblGPS.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label9.Location = New System.Drawing.Point(14, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(57, 20)
        Me.Label9.Text = "GPS:"
        '
        'Button2
        '
        Me.Button2.BackColor = System.Drawing.Color.Red
        Me.Button2.ForeColor = System.Drawing.Color.Black
        Me.Button2.Location = New System.Drawing.Point(14, 76)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(210, 32)
        Me.Button2.TabIndex = 21
        Me.Button2.Text = "GPS Starten"
        '
        'lblSat
        '
        Me.lblSat.Location = New System.Drawing.Point(140, 149)
        Me.lblSat.Name = "lblSat"
        Me.lblSat.Size = New System.Drawing.Size(84, 20)
        Me.lblSat.Text = "-"
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.Color.Red
        Me.Button1.Enabled = False
        Me.Button1.ForeColor = System.Drawing.Color.Black
        Me.Button1.Location = New System.Drawing.Point(14, 114)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(210, 32)
        Me.Button1.TabIndex = 10
        Me.Button1.Text = "Position wird nicht gesendet."
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label2.Location = New System.Drawing.Point(14, 149)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(219, 20)
        Me.Label2.Text = "Satelliten Empfang:"
        '
        'barSat
        '
        Me.barSat.Location = New System.Drawing.Point(14, 172)
        Me.barSat.Maximum = 8
        Me.barSat.Name = "barSat"
        Me.barSat.Size = New System.Drawing.Size(210, 20)
        '
        'lblSatZeit
        '
        Me.lblSatZeit.Location = New System.Drawing.Point(117, 195)
        Me.lblSatZeit.Name = "lblSatZeit"
        Me.lblSatZeit.Size = New System.Drawing.Size(116, 15)
        Me.lblSatZeit.Text = "00.00.00 00:00:00"
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label6.Location = New System.Drawing.Point(48, 195)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(63, 15)
        Me.Label6.Text = "Sat. Zeit:"
        '
        'lblLatitude
        '
        Me.lblLatitude.Location = New System.Drawing.Point(61, 53)
        Me.lblLatitude.Name = "lblLatitude"
        Me.lblLatitude.Size = New System.Drawing.Size(172, 20)
        Me.lblLatitude.Text = "-"
        '
        'lblLongitude
        '
        Me.lblLongitude.Location = New System.Drawing.Point(61, 33)
        Me.lblLongitude.Name = "lblLongitude"
        Me.lblLongitude.Size = New System.Drawing.Size(172, 20)
        Me.lblLongitude.Text = "-"
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label4.Location = New System.Drawing.Point(14, 53)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(57, 20)
        Me.Label4.Text = "Breite:"
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label3.Location = New System.Drawing.Point(14, 33)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(57, 20)
        Me.Label3.Text = "Länge:"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Button3)
        Me.TabPage2.Controls.Add(Me.edtNickname)
        Me.TabPage2.Controls.Add(Me.Label17)
        Me.TabPage2.Controls.Add(Me.edtUserid)
        Me.TabPage2.Controls.Add(Me.Label5)
        Me.TabPage2.Controls.Add(Me.chkDisplayOn)
        Me.TabPage2.Controls.Add(Me.edtPosAkt)
        Me.TabPage2.Controls.Add(Me.Label8)
        Me.TabPage2.Location = New System.Drawing.Point(0, 0)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(240, 212)
        Me.TabPage2.Text = "Einstellungen"
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(14, 174)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(210, 32)
        Me.Button3.TabIndex = 17
        Me.Button3.Text = "Nickname an UserID binden"
        '
        'edtNickname
        '
        Me.edtNickname.Location = New System.Drawing.Point(77, 29)
        Me.edtNickname.Name = "edtNickname"
        Me.edtNickname.Size = New System.Drawing.Size(113, 21)
        Me.edtNickname.TabIndex = 16
        '
        'Label17
        '
        Me.Label17.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label17.Location = New System.Drawing.Point(7, 32)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(72, 16)
        Me.Label17.Text = "Nickname:"
        '
        'edtUserid
        '
        Me.edtUserid.Location = New System.Drawing.Point(77, 2)
        Me.edtUserid.MaxLength = 8
        Me.edtUserid.Name = "edtUserid"
        Me.edtUserid.Size = New System.Drawing.Size(113, 21)
        Me.edtUserid.TabIndex = 13
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label5.Location = New System.Drawing.Point(7, 2)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(54, 21)
        Me.Label5.Text = "UserID:"
        '
        'chkDisplayOn
        '
        Me.chkDisplayOn.Location = New System.Drawing.Point(7, 87)
        Me.chkDisplayOn.Name = "chkDisplayOn"
        Me.chkDisplayOn.Size = New System.Drawing.Size(154, 25)
        Me.chkDisplayOn.TabIndex = 10
        Me.chkDisplayOn.Text = "Display immer an"
        '
        'edtPosAkt
        '
        Me.edtPosAkt.Location = New System.Drawing.Point(172, 64)
        Me.edtPosAkt.Maximum = New Decimal(New Integer() {1800, 0, 0, 0})
        Me.edtPosAkt.Name = "edtPosAkt"
        Me.edtPosAkt.Size = New System.Drawing.Size(65, 22)
        Me.edtPosAkt.TabIndex = 7
        Me.edtPosAkt.Value = New Decimal(New Integer() {30, 0, 0, 0})
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label8.Location = New System.Drawing.Point(7, 67)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(173, 19)
        Me.Label8.Text = "Pos.-Aktualisierung (Sek.):"
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.lblLastNick)
        Me.TabPage4.Controls.Add(Me.Label19)
        Me.TabPage4.Controls.Add(Me.lblLastDate)
        Me.TabPage4.Controls.Add(Me.lblLastLat)
        Me.TabPage4.Controls.Add(Me.lblLastLon)
        Me.TabPage4.Controls.Add(Me.Label16)
        Me.TabPage4.Controls.Add(Me.Label15)
        Me.TabPage4.Controls.Add(Me.Label14)
        Me.TabPage4.Controls.Add(Me.Label13)
        Me.TabPage4.Controls.Add(Me.Button5)
        Me.TabPage4.Location = New System.Drawing.Point(0, 0)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(240, 212)
        Me.TabPage4.Text = "Server"
        '
        'lblLastNick
        '
        Me.lblLastNick.Location = New System.Drawing.Point(84, 23)
        Me.lblLastNick.Name = "lblLastNick"
        Me.lblLastNick.Size = New System.Drawing.Size(149, 20)
        Me.lblLastNick.Text = "-"
        '
        'Label19
        '
        Me.Label19.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label19.Location = New System.Drawing.Point(14, 23)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(64, 20)
        Me.Label19.Text = "Nick:"
        '
        'lblLastDate
        '
        Me.lblLastDate.Location = New System.Drawing.Point(84, 93)
        Me.lblLastDate.Name = "lblLastDate"
        Me.lblLastDate.Size = New System.Drawing.Size(149, 20)
        Me.lblLastDate.Text = "-"
        '
        'lblLastLat
        '
        Me.lblLastLat.Location = New System.Drawing.Point(84, 63)
        Me.lblLastLat.Name = "lblLastLat"
        Me.lblLastLat.Size = New System.Drawing.Size(149, 20)
        Me.lblLastLat.Text = "-"
        '
        'lblLastLon
        '
        Me.lblLastLon.Location = New System.Drawing.Point(84, 43)
        Me.lblLastLon.Name = "lblLastLon"
        Me.lblLastLon.Size = New System.Drawing.Size(149, 20)
        Me.lblLastLon.Text = "-"
        '
        'Label16
        '
        Me.Label16.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label16.Location = New System.Drawing.Point(14, 93)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(64, 20)
        Me.Label16.Text = "Sat. Zeit:"
        '
        'Label15
        '
        Me.Label15.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label15.Location = New System.Drawing.Point(14, 63)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(64, 20)
        Me.Label15.Text = "Breite:"
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label14.Location = New System.Drawing.Point(14, 43)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(64, 20)
        Me.Label14.Text = "Länge:"
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(14, 4)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(210, 20)
        Me.Label13.Text = "Daten des letzten Uploads:"
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(14, 174)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(210, 32)
        Me.Button5.TabIndex = 1
        Me.Button5.Text = "Daten laden"
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.LinkLabel1)
        Me.TabPage3.Controls.Add(Me.Label12)
        Me.TabPage3.Controls.Add(Me.Label11)
        Me.TabPage3.Controls.Add(Me.Label10)
        Me.TabPage3.Controls.Add(Me.lblVer)
        Me.TabPage3.Controls.Add(Me.Label7)
        Me.TabPage3.Controls.Add(Me.PictureBox1)
        Me.TabPage3.Location = New System.Drawing.Point(0, 0)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(240, 212)
        Me.TabPage3.Text = "Info"
        '
        'LinkLabel1
        '
        Me.LinkLabel1.Location = New System.Drawing.Point(14, 78)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(219, 20)
        Me.LinkLabel1.TabIndex = 6
        Me.LinkLabel1.Text = "http://ralvimex.de"
        Me.LinkLabel1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label12.Location = New System.Drawing.Point(14, 184)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(219, 20)
        Me.Label12.Text = "contact@ralvimex.de"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(14, 108)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(219, 76)
        Me.Label11.Text = "Dies ist eine Vorabversion der LocO Software, bitte ausprobieren und weiterempfehl" & _
            "en. Und natürlich eventuell (zahlreich) auftretende Fehler melden an:"
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(14, 60)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(219, 18)
        Me.Label10.Text = "Developed && Powered by ralvimex.de"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblVer
        '
        Me.lblVer.Location = New System.Drawing.Point(81, 37)
        Me.lblVer.Name = "lblVer"
        Me.lblVer.Size = New System.Drawing.Size(152, 20)
        Me.lblVer.Text = "Version"
        Me.lblVer.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Tahoma", 16.0!, System.Drawing.FontStyle.Bold)
        Me.Label7.Location = New System.Drawing.Point(81, 7)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(152, 29)
        Me.Label7.Text = "LocO"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(14, 7)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(52, 50)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.lblGPSStatus)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(240, 27)
        '
        'lblGPSStatus
        '
        Me.lblGPSStatus.BackColor = System.Drawing.Color.Red
        Me.lblGPSStatus.ForeColor = System.Drawing.Color.Black
        Me.lblGPSStatus.Location = New System.Drawing.Point(103, 6)
        Me.lblGPSStatus.Name = "lblGPSStatus"
        Me.lblGPSStatus.Size = New System.Drawing.Size(115, 15)
        Me.lblGPSStatus.Text = "GPS getrennt"
        Me.lblGPSStatus.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(14, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(77, 15)
        Me.Label1.Text = "GPS Status:"
        '
        'UpdTimer
        '
        Me.UpdTimer.Interval = 30000
        '
        'MenuItem3
        '
        Me.MenuItem3.MenuItems.Add(Me.MenuItem7)
        Me.MenuItem3.MenuItems.Add(Me.MenuItem8)
        Me.MenuItem3.Text = "Language"
        '
        'MenuItem7
        '
        Me.MenuItem7.Text = "Deutsch"
        '
        'MenuItem8
        '
        Me.MenuItem8.Text = "English"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.TabControl1)
        Me.Menu = Me.mainMenu1
        Me.Name = "Form1"
        Me.Text = "LocO"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblGPSStatus As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblLatitude As System.Windows.Forms.Label
    Friend WithEvents lblLongitude As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblSatZeit As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents barSat As System.Windows.Forms.ProgressBar
    Friend WithEvents UpdTimer As System.Windows.Forms.Timer
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents lblSat As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents lblGPS As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents lblVer As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents edtPosAkt As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents resetTimer As System.Windows.Forms.Timer
    Friend WithEvents chkDisplayOn As System.Windows.Forms.CheckBox
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents edtUserid As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lblLastDate As System.Windows.Forms.Label
    Friend WithEvents lblLastLat As System.Windows.Forms.Label
    Friend WithEvents lblLastLon As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents edtNickname As System.Windows.Forms.TextBox
    Friend WithEvents lblLastNick As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem

End Class
End Namespace
