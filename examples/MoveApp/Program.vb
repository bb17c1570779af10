''' <summary>
''' Asks for the applications named on the command line to be moved to the primary monitor and
''' waits until the dialog hides itself or is closed.
''' </summary>
Module Program

    Sub Main(ByVal args As String())
        Dim frm As New frmMoveApp()
        frm.ShowMe(True)
        frm.Initialise(args.ToList(), UICapGlobal.MainMonitorScale)
        Do While frm.IsVisible
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        Loop
        ' The dialog's watcher threads still wait to report on this thread, which no longer pumps.
        Environment.Exit(0)
    End Sub

End Module
