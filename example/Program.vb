' Drives chkServiceD from the command line, as a calling program would.
Module Program

    Sub Main(ByVal args As String())
        Dim objChk As New ZenvaVex.chkServiceD()
        ' The word "show" counts only as a fourth argument, and it becomes the last parameter of
        ' whichever call runs.
        Dim blnShow As Boolean = args.Length = 4 AndAlso args(3) = "show"

        ' The switch is reached with exactly three arguments, or with four where the fourth is
        ' "show".
        If args.Length = 3 OrElse blnShow Then
            Select Case args(0)
                Case "check"
                    Console.WriteLine(objChk.gfnc_blnCheckService(args(1), args(2), blnShow))
                    Return
                Case "start"
                    Console.WriteLine(objChk.gfnc_blnStartService(args(1), args(2), blnShow))
                    Return
                Case "stop"
                    Console.WriteLine(objChk.gfnc_blnStopService(args(1), args(2), blnShow))
                    Return
            End Select
        End If
        ' Only a wrong argument count or an unknown verb reaches this line.
        Console.WriteLine("usage: mono Example.exe check|start|stop MACHINE SERVICE [show]")
    End Sub

End Module
