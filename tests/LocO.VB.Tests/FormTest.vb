Imports System.Collections.Generic
Imports System.IO
Imports System.Linq
Imports Microsoft.Win32
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Starts Form1 as the program does; the user's LocO settings are put back afterwards.
Public MustInherit Class FormTest
    Implements IDisposable

    ''' <summary>
    ''' The constructor and Dispose both work on this key under HKEY_CURRENT_USER.
    ''' </summary>
    Protected Const SettingsKey As String = "Software\ralvimex.de\LocO"
    Private ReadOnly saved As New Dictionary(Of String, Object)
    Protected Form As LocO.Form1

    ''' <summary>
    ''' Every value of the key is copied into saved before the whole key is deleted, so each test
    ''' starts as on a first run; with False, DeleteSubKeyTree does not throw when the key is
    ''' absent.
    ''' </summary>
    Protected Sub New()
        Dim key As RegistryKey = Registry.CurrentUser.OpenSubKey(SettingsKey)
        If key IsNot Nothing Then
            For Each name As String In key.GetValueNames()
                saved(name) = key.GetValue(name)
            Next
        End If
        Registry.CurrentUser.DeleteSubKeyTree(SettingsKey, False)
    End Sub

    ''' <summary>
    ''' Whatever the test wrote is deleted and the saved values are written back; a key that did not
    ''' exist before stays deleted.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Finish()
        Registry.CurrentUser.DeleteSubKeyTree(SettingsKey, False)
        For Each entry As KeyValuePair(Of String, Object) In saved
            Registry.SetValue("HKEY_CURRENT_USER\" & SettingsKey, entry.Key, entry.Value)
        Next
    End Sub

    Protected Function Start() As LocO.Form1
        Form = New LocO.Form1()
        Form.Show()
        ' The form counts as loaded once its version label differs from the bare "Version".
        PumpUntil(Function() Form.lblVer.Text <> "Version")
        Return Form
    End Function

    ' Form1's timers are not among its components: they are stopped before the form goes.
    Protected Sub Finish()
        ' Finish can run twice, once from a test and again from Dispose, so a form already gone is
        ' skipped.
        If Form Is Nothing Then Return
        Form.resetTimer.Stop()
        Form.UpdTimer.Stop()
        Form.Dispose()
        Form = Nothing
    End Sub

    ' Points the GPS stand-in at a feed of one fix.
    Protected Shared Sub Feed(ByVal fix As String)
        ' Gps.Open reads GPS_FEED, so Feed must be called before the GPS is started.
        Dim path As String = IO.Path.GetFullPath("feed.txt")
        File.WriteAllText(path, fix)
        Environment.SetEnvironmentVariable("GPS_FEED", path)
    End Sub

    ''' <summary>
    ''' A timeout does not fail here; the assertions that follow report it.
    ''' </summary>
    Protected Shared Sub PumpUntil(ByVal done As Func(Of Boolean), Optional ByVal seconds As Integer = 10)
        Dim watch As Stopwatch = Stopwatch.StartNew()
        Do Until done() OrElse watch.Elapsed.TotalSeconds > seconds
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    ' Runs the click, answers the message box it opens with OK and returns the box's caption.
    Protected Shared Function MessageBoxCaption(ByVal click As Action) As String
        Dim caption As String = Nothing
        ' This Timer ticks on the UI thread, which the message box's modal loop keeps pumping, so
        ' Tick runs while click() blocks; it closes every form other than Form1 and keeps the last
        ' caption, and without a box the result stays Nothing.
        Dim closer As New Timer() With {.Interval = 200}
        AddHandler closer.Tick, Sub()
                                    For Each box As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                        If Not TypeOf box Is LocO.Form1 Then
                                            caption = box.Text
                                            box.Close()
                                        End If
                                    Next
                                End Sub
        closer.Start()
        click()
        closer.Stop()
        Return caption
    End Function
End Class
