' Stand-in for the phone's GPS device (Microsoft.WindowsMobile.Samples.Location), with only the
' members that LocO's Form1 calls. Open() replays fixes from the plain text file named by the
' environment variable GPS_FEED, one line a second on a background thread:
'     latitude;longitude;satellites;UTC time      e.g. 48.137154;11.576124;7;2026-12-15T09:30:00
' (invariant culture), going round the file again at its end. Without GPS_FEED or the file the
' device opens and reports no fix.
Imports System.Globalization
Imports System.IO
Imports System.Threading

Namespace Microsoft.WindowsMobile.Samples.Location

    Public Class Gps
        Private feed As String
        Private session As Integer

        Public Event DeviceStateChanged(ByVal sender As Object, ByVal e As DeviceStateChangedEventArgs)
        Public Event LocationChanged(ByVal sender As Object, ByVal e As LocationChangedEventArgs)

        Public ReadOnly Property Opened As Boolean

        Public Sub Open()
            If Opened Then Return
            feed = Environment.GetEnvironmentVariable("GPS_FEED")
            _Opened = True
            session += 1
            Dim current As Integer = session
            Dim worker As New Thread(Sub() Replay(current))
            worker.IsBackground = True
            worker.Start()
        End Sub

        ' Only stops the replay: the thread may be waiting for the form, so it is not joined.
        Public Sub Close()
            _Opened = False
        End Sub

        Public Function GetDeviceState() As GpsDeviceState
            If Not HasFeed() Then Return New GpsDeviceState("GPS feed: none")
            Return New GpsDeviceState("GPS feed: " & Path.GetFileName(feed))
        End Function

        Private Function HasFeed() As Boolean
            Return Not String.IsNullOrEmpty(feed) AndAlso File.Exists(feed)
        End Function

        Private Function Running(ByVal current As Integer) As Boolean
            Return Opened AndAlso current = session
        End Function

        Private Sub Replay(ByVal current As Integer)
            RaiseEvent DeviceStateChanged(Me, New DeviceStateChangedEventArgs(GetDeviceState()))
            If Not HasFeed() Then Return
            Dim lines() As String = File.ReadAllLines(feed)
            If lines.Length = 0 Then Return
            Dim index As Integer = 0
            Do While Running(current)
                RaiseEvent LocationChanged(Me, New LocationChangedEventArgs(New GpsPosition(lines(index))))
                index = (index + 1) Mod lines.Length
                Thread.Sleep(1000)
            Loop
        End Sub
    End Class

    Public Class GpsDeviceState
        Public ReadOnly Property FriendlyName As String

        Public Sub New(ByVal friendlyName As String)
            _FriendlyName = friendlyName
        End Sub
    End Class

    ' One fix; a field that is missing or does not parse is not valid.
    Public Class GpsPosition
        Public ReadOnly Property Latitude As Double
        Public ReadOnly Property LatitudeValid As Boolean
        Public ReadOnly Property Longitude As Double
        Public ReadOnly Property LongitudeValid As Boolean
        Public ReadOnly Property SatelliteCount As Integer
        Public ReadOnly Property SatelliteCountValid As Boolean
        Public ReadOnly Property Time As DateTime
        Public ReadOnly Property TimeValid As Boolean

        Public Sub New(ByVal line As String)
            Dim fields() As String = (line & ";;;").Split(";"c)
            Dim culture As CultureInfo = CultureInfo.InvariantCulture
            _LatitudeValid = Double.TryParse(fields(0), NumberStyles.Float, culture, _Latitude)
            _LongitudeValid = Double.TryParse(fields(1), NumberStyles.Float, culture, _Longitude)
            _SatelliteCountValid = Integer.TryParse(fields(2), NumberStyles.Integer, culture, _SatelliteCount)
            _TimeValid = DateTime.TryParse(fields(3), culture, DateTimeStyles.None, _Time)
        End Sub
    End Class

    Public Class DeviceStateChangedEventArgs
        Inherits EventArgs

        Public ReadOnly Property DeviceState As GpsDeviceState

        Public Sub New(ByVal deviceState As GpsDeviceState)
            _DeviceState = deviceState
        End Sub
    End Class

    Public Class LocationChangedEventArgs
        Inherits EventArgs

        Public ReadOnly Property Position As GpsPosition

        Public Sub New(ByVal position As GpsPosition)
            _Position = position
        End Sub
    End Class

End Namespace
