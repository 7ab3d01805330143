' Stand-in for restarting Windows: restarting the machine is the operating system's business, so
' this records the request (the option and the force flag) on standard output, where a run of the
' service can read it, and restarts nothing.
Namespace DalbeTix.WindowsShutdown

    Public Enum RestartOptions
        Reboot
    End Enum

    Public Class WindowsController
        Public Shared Sub ExitWindows(ByVal how As RestartOptions, ByVal force As Boolean)
            Console.WriteLine("ExitWindows requested: " & how.ToString() & ", force " & force.ToString())
            Console.Out.Flush()
        End Sub
    End Class

End Namespace
