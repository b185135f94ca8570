' Stand-in for LocO's web server (loco.ralvimex.de): updpos.php, getlst.php and bindnick.php, all
' kept in memory. It listens on the port given as its argument (8080 when none) for any host name,
' so LocO reaches it unchanged through the proxy setting http_proxy=http://127.0.0.1:PORT.
Imports System.Collections.Generic
Imports System.Net
Imports System.Text

Public Module Server
    ' userid -> lon, lat, date, gps of the last upload
    Private uploads As New Dictionary(Of String, String())
    ' userid -> nickname
    Private nicknames As New Dictionary(Of String, String)

    Public Sub Main(ByVal args() As String)
        Dim port As String = If(args.Length > 0, args(0), "8080")
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://*:" & port & "/")
        listener.Start()
        Console.WriteLine("LocO server stand-in listening on port " & port)
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Dim reply As String = Answer(context.Request.Url.AbsolutePath, context.Request.QueryString)
            Console.WriteLine(context.Request.Url.ToString() & " -> " & reply)
            Dim bytes() As Byte = Encoding.UTF8.GetBytes(reply)
            context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            context.Response.Close()
        Loop
    End Sub

    Private Function Answer(ByVal page As String, ByVal query As Specialized.NameValueCollection) As String
        Dim userid As String = If(query("userid"), "")
        Select Case page
            Case "/updpos.php"
                uploads(userid) = New String() {query("lon"), query("lat"), query("date"), query("gps")}
                Return ""
            Case "/getlst.php"
                If Not uploads.ContainsKey(userid) Then Return ""
                Dim nickname As String = ""
                nicknames.TryGetValue(userid, nickname)
                Dim upload() As String = uploads(userid)
                Return String.Join(",", userid, upload(0), upload(1), upload(2), nickname)
            Case "/bindnick.php"
                Dim nickname As String = If(query("nickname"), "")
                If nickname = "" Then Return "0"
                For Each bound As KeyValuePair(Of String, String) In nicknames
                    If bound.Value = nickname AndAlso bound.Key <> userid Then Return "0"
                Next
                nicknames(userid) = nickname
                Return "1"
        End Select
        Return ""
    End Function
End Module
