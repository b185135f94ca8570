Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Xunit

' The server stand-in runs in this process on a free port; Form1 reaches it through the proxy
' setting, as the start command does.
Public Class ServerFixture
    ''' <summary>
    ''' The port is found by binding a probe listener to port 0 and stopping it again before
    ''' Server.Main binds that port.
    ''' </summary>
    Public ReadOnly Port As Integer

    Public Sub New()
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        ' Server.Main loops forever, so it runs on a background thread that ends with the test
        ' process.
        Dim host As New Thread(Sub() Server.Main({Port.ToString()}))
        host.IsBackground = True
        host.Start()
        ' Form1's requests go through this proxy setting, and the server listens for any host
        ' name, so they reach this port.
        Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:" & Port)
        ' Waits until the server answers.
        For attempt As Integer = 1 To 50
            ' Up to 50 attempts 100 ms apart; a WebException means the listener is not ready yet.
            Try
                [Get]("getlst.php")
                Exit For
            Catch ex As WebException
                Thread.Sleep(100)
            End Try
        Next
    End Sub

    Public Function [Get](ByVal page As String) As String
        Using client As New WebClient()
            Return client.DownloadString("http://127.0.0.1:" & Port & "/" & page)
        End Using
    End Function
End Class

''' <summary>
''' The class fixture shares one server and its in-memory dictionaries among all tests here, so each
''' test uses its own user IDs to keep results apart.
''' </summary>
Public Class ServerTests
    Inherits FormTest
    Implements IClassFixture(Of ServerFixture)

    Private ReadOnly server As ServerFixture

    Public Sub New(ByVal server As ServerFixture)
        Me.server = server
    End Sub

    <Fact>
    Public Sub Send_EveryRefreshTheServerGetsTheFeedPosition()
        Feed("48.137154;11.576124;7;2026-12-15T09:30:00")
        Start()
        Form.edtUserid.Text = "send-1"
        ' A refresh of 1 second keeps the wait for the first upload short.
        Form.edtPosAkt.Value = 1
        Form.Button2.PerformClick()
        PumpUntil(Function() Form.Button1.Enabled)

        Form.Button1.PerformClick()
        Assert.Equal(Color.Green, Form.Button1.BackColor)
        Assert.Equal("Position wird gesendet...", Form.Button1.Text)
        ' getlst.php answers an empty string until an upload exists for the user.
        PumpUntil(Function() server.Get("getlst.php?userid=send-1") <> "")

        Dim fix As String = New DateTime(2026, 12, 15, 9, 30, 0).ToString()
        ' The reply is user ID, longitude, latitude, date and nickname; send-1 never bound a
        ' nickname, so the line ends in a comma.
        Assert.Equal("send-1,11.576124,48.137154," & fix & ",", server.Get("getlst.php?userid=send-1"))
    End Sub

    <Fact>
    Public Sub Load_ShowsTheLastUploadOfTheUserID()
        ' The server is filled directly, so the form only has to load what is already there.
        server.Get("updpos.php?userid=load-1&lon=8.5&lat=47.25&date=today&gps=feed")
        server.Get("bindnick.php?userid=load-1&nickname=Loader")
        Start()
        Form.edtUserid.Text = "load-1"
        Form.TabControl1.SelectedTab = Form.TabPage4

        Form.Button5.PerformClick()

        Assert.Equal("8.5", Form.lblLastLon.Text)
        Assert.Equal("47.25", Form.lblLastLat.Text)
        Assert.Equal("today", Form.lblLastDate.Text)
        Assert.Equal("Loader", Form.lblLastNick.Text)
    End Sub

    <Fact>
    Public Sub Bind_NicknameIsBoundOnceAndTakenForOthers()
        Start()
        Form.TabControl1.SelectedTab = Form.TabPage2
        Form.edtNickname.Text = "Ralf"
        Form.edtUserid.Text = "bind-1"
        Assert.Equal("Info", MessageBoxCaption(AddressOf Form.Button3.PerformClick))

        Form.edtUserid.Text = "bind-2"
        ' Ralf is already bound to bind-1, so bindnick.php answers "0" for bind-2.
        Assert.Equal("Fehler", MessageBoxCaption(AddressOf Form.Button3.PerformClick))
        Form.MenuItem8.PerformClick()
        Assert.Equal("Error", MessageBoxCaption(AddressOf Form.Button3.PerformClick))
        ' updpos.php answers an empty string, so the concatenation equals the getlst.php reply,
        ' which still carries Ralf for bind-1 after both refused attempts.
        Assert.Equal("bind-1,8,9,d,Ralf", server.Get("updpos.php?userid=bind-1&lon=8&lat=9&date=d") & server.Get("getlst.php?userid=bind-1"))
    End Sub
End Class
