' Stand-in for the phone's Windows CE power API (coredll.dll, wrapped as Win32.CoreDLL), with only
' the members that LocO's Form1 calls: each call writes one line naming it to standard output.

Namespace Win32

    Public Enum PowerState
        PmSimpleOn
    End Enum

    Public Class CoreDLL
        Public Shared Sub SetSystemPowerState(ByVal state As String, ByVal flags As PowerState, ByVal options As Integer)
            Console.WriteLine("SetSystemPowerState(" & state & ", " & flags.ToString() & ", " & options & ")")
        End Sub

        Public Shared Sub SystemIdleTimerReset()
            Console.WriteLine("SystemIdleTimerReset()")
        End Sub
    End Class

End Namespace
