Imports System.IO
Imports System.Net
Imports Microsoft.Win32
Imports Microsoft.WindowsMobile.Samples.Location
Imports Win32

Namespace LocO
''' <summary>
''' Main form that runs a GPS receiver, shows its readings and, while sending is on, sends the
''' latest fix to a web service on each UpdTimer tick. It also reads back the last upload, binds a
''' nickname, switches German and English captions and keeps settings in the registry. UpdateData
''' and Button2_Click fill the shared fields that UpdTimer_Tick reads.
''' </summary>
Public Class Form1

    ''' <summary>
    ''' Untyped fields. longitude and latitude hold the text of the last valid fix with dots as
    ''' decimal separators. UpdTimer_Tick sends them as they are, so they stay empty until a fix
    ''' with valid coordinates arrives.
    ''' </summary>
    Dim longitude
    Dim longtemp
    Dim latitude
    Dim lattemp
    ''' <summary>
    ''' Receiver time string from the last fix whose TimeValid was true.
    ''' </summary>
    Dim datetime
    ''' <summary>
    ''' Mirrors edtUserid.Text. It is set on load, on activation and on every text change, and every
    ''' request URL includes it.
    ''' </summary>
    Dim userid
    ''' <summary>
    ''' Friendly name of the receiver, captured when GPS is started and sent with each position
    ''' upload.
    ''' </summary>
    Dim gpsmodule
    ''' <summary>
    ''' Shown in lblVer and in the About box.
    ''' </summary>
    Dim appversion = "0.4"

    'GPSVORGABE
    Private WithEvents GPS As New Gps()
    ''' <summary>
    ''' Created in Form1_Load. Both GPS event handlers pass it to Invoke, so UpdateData runs on the
    ''' form's thread, where it may touch controls.
    ''' </summary>
    Private updateDataHandler As EventHandler
    ''' <summary>
    ''' device and position are Nothing until the first matching GPS event. UpdateData checks for
    ''' that before reading them.
    ''' </summary>
    Private device As GpsDeviceState = Nothing ' GPS hardware state
    Private position As GpsPosition = Nothing ' GPS position
    ' Timer for updating position state
    Dim updateinterval
    ''' <summary>
    ''' Comma-separated fields of the first line returned by getlst.php. Index 0 is never displayed.
    ''' </summary>
    Dim receivedata() As String
    ''' <summary>
    ''' Server reply to the nickname binding. Only "0" and "1" produce a message.
    ''' </summary>
    Dim bindnick As String

    ' Retrieve the current GPS state to update the Invoke
    Private Sub gps_DeviceStateChanged(ByVal sender As Object, ByVal e As DeviceStateChangedEventArgs) Handles GPS.DeviceStateChanged
        ' The state is stored before Invoke, so UpdateData reads the new value.
        device = e.DeviceState
        Invoke(updateDataHandler)
    End Sub

    ''' <summary>
    ''' Starts at 1000 and lowers it to the smallest positive integer among the three power
    ''' timeouts, then returns 90% of that. Example: BattPowerOff 60, ExtPowerOff 0 and
    ''' ScreenPowerOff 30 give 30, then CInt(27) = 27. If none of the values is a positive integer,
    ''' the result is 900. The result becomes resetTimer.Interval.
    ''' </summary>
    Private Function ShortestTimeoutInterval() As Integer

        ' Initialize to an arbitrary number
        Dim interval As Integer = 1000

        ' Obtain all values of shortest timeout
        Dim batteryTimeOut, externalTimeOut, screenTimeOut As Object
        Dim key As Microsoft.Win32.RegistryKey = Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Control\Power")
        batteryTimeOut = key.GetValue("BattPowerOff")
        externalTimeOut = key.GetValue("ExtPowerOff")
        screenTimeOut = key.GetValue("ScreenPowerOff")

        ' Apply timeout interval
        If TypeOf (batteryTimeOut) Is Integer AndAlso CInt(batteryTimeOut) > 0 Then
            interval = Math.Min(interval, CInt(batteryTimeOut))
        End If
        If TypeOf (externalTimeOut) Is Integer AndAlso CInt(externalTimeOut) > 0 Then
            interval = Math.Min(interval, CInt(externalTimeOut))
        End If
        If TypeOf (screenTimeOut) Is Integer AndAlso CInt(screenTimeOut) > 0 Then
            interval = Math.Min(interval, CInt(screenTimeOut))
        End If

        ' Use a ratio to avoid reset approach too close to power off settings
        Return CInt(interval * 9 / 10)
    End Function

    ' Retrieve the current GPS position state to update the dialog
    Private Sub gps_LocationChanged(ByVal sender As Object, ByVal e As LocationChangedEventArgs) Handles GPS.LocationChanged
        ' Each event replaces the whole position. UpdateData then copies only the fields flagged
        ' valid.
        position = e.Position
        Invoke(updateDataHandler)
    End Sub


    'SETLANG
    'Sprache einstellen
    Dim lang


    ''' <summary>
    ''' Reapplies every caption for the current lang. The status label and Button1 are translated
    ''' only when they hold the other language's known text, so their on/off state is kept. Button2
    ''' is set from GPS.Opened because Button2_Click compares that caption in the current language.
    ''' Any lang other than "de" or "en" leaves the captions unchanged but is still saved.
    ''' </summary>
    Private Function SetLang() As Integer

        If lang = "de" Then

            If lblGPSStatus.Text = "GPS offline" Then
                lblGPSStatus.Text = "GPS getrennt"
            End If

            If lblGPSStatus.Text = "GPS online" Then
                lblGPSStatus.Text = "GPS läuft"
            End If

            Label3.Text = "Länge:"
            Label4.Text = "Breite:"
            If GPS.Opened Then
                Button2.Text = "GPS Beenden"
            Else
                Button2.Text = "GPS Starten"
            End If

            If Button1.Text = "Position is not beeing sent." Then
                Button1.Text = "Position wird nicht gesendet."
            End If

            If Button1.Text = "Position is beeing sent..." Then
                Button1.Text = "Position wird gesendet..."
            End If

            Label2.Text = "Satelliten Empfang:"
            Label6.Text = "Sat. Zeit:"
            MenuItem1.Text = "Menü"
            MenuItem6.Text = "Beenden"
            MenuItem5.Text = "Über"
            MenuItem7.Text = "Deutsch"
            MenuItem8.Text = "English"
            MenuItem2.Text = "Display aus"
            TabPage2.Text = "Einstellungen"
            Label8.Text = "Pos.-Aktualisierung (Sek.):"
            chkDisplayOn.Text = "Display immer an"
            Button3.Text = "Nickname an UserID binden"
            Label13.Text = "Daten des letzten Uploads:"
            Label14.Text = "Länge:"
            Label15.Text = "Breite:"
            Label16.Text = "Sat. Zeit:"
            Button5.Text = "Daten laden"

        End If

        If lang = "en" Then

            If lblGPSStatus.Text = "GPS getrennt" Then
                lblGPSStatus.Text = "GPS offline"
            End If

            If lblGPSStatus.Text = "GPS läuft" Then
                lblGPSStatus.Text = "GPS online"
            End If

            Label3.Text = "Long.:"
            Label4.Text = "Lat.:"
            If GPS.Opened Then
                Button2.Text = "Stop GPS"
            Else
                Button2.Text = "Start GPS"
            End If

            If Button1.Text = "Position wird nicht gesendet." Then
                Button1.Text = "Position is not beeing sent."
            End If

            If Button1.Text = "Position wird gesendet..." Then
                Button1.Text = "Position is beeing sent..."
            End If

            Label2.Text = "Satellites:"
            Label6.Text = "Sat. Time:"
            MenuItem1.Text = "Menu"
            MenuItem6.Text = "Exit"
            MenuItem5.Text = "About"
            MenuItem7.Text = "Deutsch"
            MenuItem8.Text = "English"
            MenuItem2.Text = "Display off"
            TabPage2.Text = "Settings"
            Label8.Text = "Pos.-Refresh (Sec.):"
            chkDisplayOn.Text = "Display always on"
            Button3.Text = "Bind Nickname to UserID"
            Label13.Text = "Data from last upload:"
            Label14.Text = "Long.:"
            Label15.Text = "Lat.:"
            Label16.Text = "Sat. Time:"
            Button5.Text = "Read data"


        End If
        ' Persists the choice so Form1_Load restores it next time.
        Registry.SetValue("HKEY_CURRENT_USER\Software\ralvimex.de\LocO", "Lang", lang)

    End Function

    ''' <summary>
    ''' Runs through Invoke after each GPS event and exits at once while GPS is closed. A field
    ''' whose valid flag is false keeps its previous value on screen and in the shared fields.
    ''' </summary>
    Private Sub UpdateData(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Do nothing if GPS is not opened
        If Not GPS.Opened Then
            Exit Sub
        End If

        If lang = "de" Then

            lblGPSStatus.Text = "GPS läuft"
        End If

        If lang = "en" Then

            lblGPSStatus.Text = "GPS online"
        End If

        lblGPSStatus.ForeColor = Color.Black
        lblGPSStatus.BackColor = Color.Green

        If Not device Is Nothing Then ' set GPS model
            lblGPS.Text = device.FriendlyName
        End If

        If Not position Is Nothing Then
            If position.LatitudeValid Then ' get Latitude values if available
                ' The comma is replaced with a dot, so a culture that formats 8,6821 still yields
                ' 8.6821 for display and upload.
                lattemp = Replace(position.Latitude.ToString, ",", ".")
                lblLatitude.Text = lattemp
                latitude = lattemp

            End If
            If position.LongitudeValid Then 'get Longitude values if available
                longtemp = Replace(position.Longitude.ToString, ",", ".")
                lblLongitude.Text = longtemp
                longitude = longtemp
            End If

            If position.SatelliteCountValid Then 'get value of active satellites
                lblSat.Text = position.SatelliteCount.ToString()
                ' The count is clamped so the bar is never set above its Maximum. A larger count
                ' shows a full bar, while lblSat still shows the real number.
                If position.SatelliteCount > barSat.Maximum Then
                    barSat.Value = barSat.Maximum
                Else
                    barSat.Value = position.SatelliteCount
                End If
                ' Sending can be switched on only after a fix reports a valid satellite count.
                Button1.Enabled = True
            End If

            If position.TimeValid Then 'get UTC-time of gps-receiver
                lblSatZeit.Text = position.Time.ToString()
                datetime = position.Time.ToString
            End If

        End If
    End Sub


    ''' <summary>
    ''' Each activation syncs Button1 with the receiver state and re-reads the user id from the text
    ''' box.
    ''' </summary>
    Private Sub Form1_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated

        If GPS.Opened <> True Then
            Button1.Enabled = False
        Else
            Button1.Enabled = True
        End If

        userid = edtUserid.Text

    End Sub

    '# UPDATE POSITION STATE
    Private Sub UpdTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpdTimer.Tick

        'nimmt die Werte der Textcontrols, die sie vorher aus den GPS Status
        'entnommen hat. Setzt sie zu einem String zusammen und schickt ihn
        'als URL mit einem HttpWebRequest an den Server.
        Try
            ' The URL is built from whatever the shared fields hold at this moment. The same
            ' values are sent again if no new fix has arrived.
            Dim sourceReq As HttpWebRequest = DirectCast(HttpWebRequest.Create("http://loco.ralvimex.de/updpos.php?userid=" & userid & "&lon=" & longitude & "&lat=" & latitude & "&date=" & datetime & "&gps=" & gpsmodule), HttpWebRequest)
            ' The response body is ignored and the response is closed right away. A failed send is
            ' dropped without a message, and the next tick tries again.
            sourceReq.GetResponse().Close()
        Catch ex As Exception

        End Try
    End Sub

    '# START SENDING POS

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        ' Button1's back colour is the on/off state. Red means not sending, so a click starts the
        ' timer, and any other colour makes the click stop it.
        If Button1.BackColor = Color.Red Then
            UpdTimer.Enabled = True
            Button1.BackColor = Color.Green

            If lang = "de" Then

                Button1.Text = "Position wird gesendet..."
            End If

            If lang = "en" Then

                Button1.Text = "Position is beeing sent..."
            End If

        Else
            UpdTimer.Enabled = False
            Button1.BackColor = Color.Red

            If lang = "de" Then

                Button1.Text = "Position wird nicht gesendet."
            End If

            If lang = "en" Then

                Button1.Text = "Position is not beeing sent."
            End If
        End If


    End Sub

    '# START GPS!!!

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' Branches first on lang and then on the caption. SetLang keeps the caption in the current
        ' language, so exactly one branch matches.
        If lang = "de" Then

            '00Hier passiert der ganz große Scheiß, die Steuerung des GPS-Empfängers und seine Werteermittlung.
            If Button2.Text = "GPS Starten" Then

                ' After opening, the device name is read for both the label and the upload field
                ' gpsmodule.
                GPS.Open()

                lblGPS.Text = GPS.GetDeviceState().FriendlyName
                gpsmodule = lblGPS.Text

                Button2.Text = "GPS Beenden"
                Button2.BackColor = Color.Green


            ElseIf Button2.Text = "GPS Beenden" Then

                If GPS.Opened Then GPS.Close()
                If GPS.Opened Then
                    Button1.Enabled = False
                Else
                    Button1.Enabled = True
                End If
                'Auf Knopf angepasster Text
                Button2.Text = "GPS Starten"
                Button2.BackColor = Color.Red
                'Auf Knopf angepasster Text
                lblGPSStatus.Text = "GPS getrennt"
                lblGPSStatus.ForeColor = Color.Black
                lblGPSStatus.BackColor = Color.Red
                ' Stopping GPS resets the bar, turns sending off with its red colour and caption,
                ' and stops UpdTimer, so no uploads follow.
                barSat.Value = 0
                Button1.Enabled = False
                Button1.BackColor = Color.Red
                Button1.Text = "Position wird nicht gesendet."

                'Timer anhalten
                UpdTimer.Enabled = False

            End If

        End If

        If lang = "en" Then

            '00Hier passiert der ganz große Scheiß, die Steuerung des GPS-Empfängers und seine Werteermittlung.
            If Button2.Text = "Start GPS" Then

                ' Same start path as the German branch, with English captions.
                GPS.Open()

                lblGPS.Text = GPS.GetDeviceState().FriendlyName
                gpsmodule = lblGPS.Text

                Button2.Text = "Stop GPS"
                Button2.BackColor = Color.Green


            ElseIf Button2.Text = "Stop GPS" Then

                ' Same stop path as the German branch, with English captions.
                If GPS.Opened Then GPS.Close()
                If GPS.Opened Then
                    Button1.Enabled = False
                Else
                    Button1.Enabled = True
                End If
                'Auf Knopf angepasster Text
                Button2.Text = "Start GPS"
                Button2.BackColor = Color.Red
                'Auf Knopf angepasster Text
                lblGPSStatus.Text = "GPS offline"
                lblGPSStatus.ForeColor = Color.Black
                lblGPSStatus.BackColor = Color.Red
                barSat.Value = 0
                Button1.Enabled = False
                Button1.BackColor = Color.Red
                Button1.Text = "Position is not beeing sent."

                'Timer anhalten
                UpdTimer.Enabled = False

            End If

        End If

    End Sub

    '# STARTUP CONFIG
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The handler must exist before any GPS event calls Invoke. GPS opens only from Button2,
        ' which cannot be clicked before Load has run.
        updateDataHandler = New EventHandler(AddressOf UpdateData)
        Dim interval As Integer = ShortestTimeoutInterval()

        ' this is called repeatedly to prevent sleep event and screen shutdown

        resetTimer.Interval = interval
        lblVer.Text = "Version " & appversion


        ' Registry key names are case-insensitive, so this "LoCo" path reads the same key the
        ' "LocO" writes go to.
        userid = Registry.GetValue("HKEY_CURRENT_USER\Software\ralvimex.de\LoCo", "UserID", "")
        updateinterval = Registry.GetValue("HKEY_CURRENT_USER\Software\ralvimex.de\LocO", "GPSRefresh", "30")
        ' GPSRefresh is in seconds. The default "30" gives 30 * 1000 = 30000 ms through late-bound
        ' conversion.
        UpdTimer.Interval = updateinterval * 1000
        ' The stored string, such as "False", converts to the Boolean for Checked. A change here
        ' also raises CheckStateChanged.
        chkDisplayOn.Checked = Registry.GetValue("HKEY_CURRENT_USER\Software\ralvimex.de\LocO", "DisplayOn", "False")

        ' Converts the milliseconds back to seconds for the numeric control. Its ValueChanged
        ' handler then writes the same interval again.
        edtPosAkt.Value = UpdTimer.Interval / 1000

        edtUserid.Text = userid

        ' German is the default when no language has been saved.
        lang = Registry.GetValue("HKEY_CURRENT_USER\Software\ralvimex.de\LocO", "Lang", "de")

        SetLang()

        ' The keep-awake timer runs only while "display always on" is checked.
        If chkDisplayOn.Checked = True Then
            resetTimer.Enabled = True
        Else
            resetTimer.Enabled = False
        End If

    End Sub

    Private Sub MenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem2.Click


        ' Requests the ScreenOff power state so the display turns off.
        CoreDLL.SetSystemPowerState("ScreenOff", PowerState.PmSimpleOn, 0)


    End Sub

    Private Sub edtPosAkt_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles edtPosAkt.ValueChanged

        ' The control holds seconds, and the timer needs milliseconds, for example 10 -> 10000.
        UpdTimer.Interval = edtPosAkt.Value * 1000

    End Sub

    ''' <summary>
    ''' Called at 90% of the shortest power timeout and resets the system idle timer each time, so
    ''' the device neither sleeps nor blanks the screen.
    ''' </summary>
    Private Sub resetTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles resetTimer.Tick
        CoreDLL.SystemIdleTimerReset()
    End Sub

    Private Sub chkDisplayOn_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDisplayOn.CheckStateChanged

        ' Starts or stops the keep-awake timer, the same way as at load.
        If chkDisplayOn.Checked = True Then
            resetTimer.Enabled = True
        Else
            resetTimer.Enabled = False
        End If

    End Sub

    Private Sub MenuItem5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem5.Click

        ' Shows the version string plus the developer lines.
        MsgBox("LocO Version " & appversion & vbNewLine & _
        "Developed by:" & vbNewLine & _
        "http://ralvimex.de" & vbNewLine & _
        "contact@ralvimex.de", MsgBoxStyle.Information, "Info")


    End Sub

    ''' <summary>
    ''' Fetches the last upload for userid and splits the first line on commas. Fields 1 to 4 go to
    ''' the labels. A reply with fewer than five fields throws, and the exception is shown through
    ''' the Catch below.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click

        Try
            Dim strSourceURL As String = "http://loco.ralvimex.de/getlst.php?userid=" & userid

            Dim sourceReq As HttpWebRequest = DirectCast(HttpWebRequest.Create(strSourceURL), HttpWebRequest)


            Dim sourceRes As HttpWebResponse = DirectCast(sourceReq.GetResponse, HttpWebResponse)

            Dim reader As StreamReader = New StreamReader(sourceRes.GetResponseStream)
            receivedata = Split(reader.ReadLine, ",")
            ' The line is already read before the response is closed.
            sourceRes.Close()

            lblLastLon.Text = receivedata(1)
            lblLastLat.Text = receivedata(2)
            lblLastDate.Text = receivedata(3)
            lblLastNick.Text = receivedata(4)


        Catch ex As Exception
            ' The dialog title follows lang. Any value other than "de" gets the English title.
            MsgBox(ex.Message, MsgBoxStyle.Critical, IIf(lang = "de", "Fehler", "Error"))
        End Try
    End Sub

    ''' <summary>
    ''' Closes GPS, shows the offline status, converts the timer interval back to seconds and writes
    ''' the four settings. It returns no value.
    ''' </summary>
    Private Function StoreSettings() As Integer
        'Settings zurückschreiben

        If GPS.Opened Then GPS.Close()

        If lang = "de" Then
            lblGPSStatus.Text = "GPS getrennt"
        End If

        If lang = "en" Then
            lblGPSStatus.Text = "GPS offline"
        End If

        lblGPSStatus.ForeColor = Color.Black
        lblGPSStatus.BackColor = Color.Red

        ' For example, 30000 ms is stored as 30, which Form1_Load multiplies back to 30000.
        updateinterval = UpdTimer.Interval / 1000


        Registry.SetValue("HKEY_CURRENT_USER\Software\ralvimex.de\LocO", "UserID", userid)
        Registry.SetValue("HKEY_CURRENT_USER\Software\ralvimex.de\LocO", "GPSRefresh", updateinterval)
        Registry.SetValue("HKEY_CURRENT_USER\Software\ralvimex.de\LocO", "DisplayOn", chkDisplayOn.Checked)
        Registry.SetValue("HKEY_CURRENT_USER\Software\ralvimex.de\LocO", "Lang", lang)

    End Function


    ''' <summary>
    ''' Exit path: shows offline, closes GPS, saves the settings, then ends the application.
    ''' </summary>
    Private Sub MenuItem6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem6.Click

        If lang = "de" Then
            lblGPSStatus.Text = "GPS getrennt"
        End If

        If lang = "en" Then
            lblGPSStatus.Text = "GPS offline"
        End If
        lblGPSStatus.ForeColor = Color.Black
        lblGPSStatus.BackColor = Color.Red

        If GPS.Opened Then GPS.Close()
        ' StoreSettings checks GPS.Opened itself, so closing GPS first is harmless.
        StoreSettings()
        Application.Exit()

    End Sub

    ''' <summary>
    ''' Sends the nickname for the current userid and reads the reply. "0" means the name is taken
    ''' and "1" means it was bound. Any other reply shows no message.
    ''' </summary>
    Private Sub Button3_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click

        Try
            ' Only the nickname is escaped, since it is free text typed by the user.
            Dim strSourceURL As String = "http://loco.ralvimex.de/bindnick.php?userid=" & userid & "&nickname=" & Uri.EscapeDataString(edtNickname.Text)

            Dim sourceReq As HttpWebRequest = DirectCast(HttpWebRequest.Create(strSourceURL), HttpWebRequest)


            Dim sourceRes As HttpWebResponse = DirectCast(sourceReq.GetResponse, HttpWebResponse)

            Dim reader As StreamReader = New StreamReader(sourceRes.GetResponseStream)
            bindnick = reader.ReadLine
            sourceRes.Close()

            If lang = "de" Then


                If bindnick = "0" Then
                    MsgBox("Fehler beim Verknüpfen des Nickname !" & vbNewLine & "Name bereits vergeben.", MsgBoxStyle.Critical, "Fehler")
                ElseIf bindnick = "1" Then
                    MsgBox("Nickname wurde mit UserID verknüpft !", MsgBoxStyle.Information, "Info")
                End If
            End If

            If lang = "en" Then

                If bindnick = "0" Then
                    MsgBox("Error when binding Nickname !" & vbNewLine & "Name already in use.", MsgBoxStyle.Critical, "Error")
                ElseIf bindnick = "1" Then
                    MsgBox("Nickname has been binded with UserID !", MsgBoxStyle.Information, "Info")
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, IIf(lang = "de", "Fehler", "Error"))
        End Try
    End Sub

    'userid aktualisieren wenn feld verändert
    Private Sub edtUserid_TextChanged_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles edtUserid.TextChanged
        ' Keeps userid current, so the next request uses the edited value.
        userid = edtUserid.Text
    End Sub

    ''' <summary>
    ''' Switches to German, then SetLang updates the captions and saves the choice.
    ''' </summary>
    Private Sub MenuItem7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem7.Click
        lang = "de"

        SetLang()
    End Sub

    ''' <summary>
    ''' Switches to English, then updates the captions and saves the choice in the same way.
    ''' </summary>
    Private Sub MenuItem8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem8.Click
        lang = "en"
        SetLang()
    End Sub
End Class
End Namespace
