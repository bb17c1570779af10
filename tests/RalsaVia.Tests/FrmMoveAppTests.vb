<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each of these tests expects frmMoveApp to hide itself once the named app's window scale matches
''' the monitor scale it was given, to stay shown when the app is not running, to scale its size
''' only once and to centre itself on a given screen.
''' </summary>
Public Class FrmMoveAppTests

    ''' <summary>
    ''' Starts a copy of /bin/sleep named name.exe, so that the app runs under that process name.
    ''' </summary>
    Private Shared Function StartApp(ByVal name As String) As Process
        ' A new folder named by a GUID per call keeps File.Copy from meeting an existing file of
        ' the same name.
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        Dim exe As String = IO.Path.Combine(folder, name & ".exe")
        IO.File.Copy("/bin/sleep", exe)
        ' The argument 60 keeps the copy alive for 60 seconds, longer than any wait below; the
        ' Finally in the test kills it.
        Dim app As Process = Process.Start(New ProcessStartInfo(exe, "60") With {.UseShellExecute = False})
        ' The 200 ms pause gives the new process time to appear before the form looks it up by
        ' name.
        Threading.Thread.Sleep(200)
        Return app
    End Function

    ''' <summary>
    ''' Runs the form's messages until the condition holds; False when time runs out first.
    ''' </summary>
    Private Shared Function PumpUntil(ByVal condition As Func(Of Boolean), ByVal milliseconds As Integer) As Boolean
        Dim watch As Stopwatch = Stopwatch.StartNew()
        ' The condition is checked before any pumping, so one that already holds returns True at
        ' once.
        Do Until condition()
            If watch.ElapsedMilliseconds > milliseconds Then
                Return False
            End If
            ' The test holds the form's thread, so DoEvents is what lets its queued messages run.
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return True
    End Function

    <Fact>
    Public Sub Initialise_ListsTheAppAndHidesOnceItsScaleEqualsTheMonitors()
        ' A random name, such as Zz plus six hex digits, keeps any other process from matching.
        Dim name As String = "Zz" & Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim app As Process = StartApp(name)
        Try
            Using frm As New frmMoveApp()
                frm.ShowMe(True)
                frm.Initialise(New List(Of String) From {name & ".exe"}, UICapGlobal.MainMonitorScale)

                ' The label is expected to show each app name followed by a newline.
                Assert.Equal(name & ".exe" & Environment.NewLine, frm.lblApps.Text)
                Assert.True(PumpUntil(Function() Not frm.Visible, 10000))
                Assert.False(frm.IsVisible)

                ' Showing and initialising again checks that the form goes through a second full
                ' cycle after hiding itself.
                frm.ShowMe(True)
                frm.Initialise(New List(Of String) From {name & ".exe"}, UICapGlobal.MainMonitorScale)
                Assert.True(PumpUntil(Function() Not frm.Visible, 10000))
            End Using
        Finally
            app.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub AnAppThatIsNotRunning_KeepsItShownUntilTheUserClosesIt()
        Using frm As New frmMoveApp()
            frm.ShowMe(True)
            frm.Initialise(New List(Of String) From {"NoSuchApp"}, UICapGlobal.MainMonitorScale)

            Assert.False(PumpUntil(Function() Not frm.Visible, 1000))
            frm.Close()
            ' Close is expected only to hide the form and set ManuallyClosed; Application.Exit
            ' below is what disposes it.
            Assert.False(frm.IsDisposed)
            Assert.False(frm.Visible)
            Assert.False(frm.IsVisible)
            Assert.True(frm.ManuallyClosed)

            Dim exitArgs As New ComponentModel.CancelEventArgs()
            Application.Exit(exitArgs)
            Assert.False(exitArgs.Cancel)
            Assert.True(frm.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub Initialise_EnlargesTheFormByAPassedScaleOnlyOnce()
        Using frm As New frmMoveApp()
            ' The expected size is taken before Initialise, from the form's starting size, with
            ' CInt rounding each side.
            Dim scaled As New Size(CInt(frm.Width * 1.5), CInt(frm.Height * 1.5))
            frm.Initialise(New List(Of String)(), 1.5)
            Assert.Equal(scaled, frm.Size)
            frm.Initialise(New List(Of String)(), 1.5)
            Assert.Equal(scaled, frm.Size)
        End Using
    End Sub

    <Fact>
    Public Sub SetLocationCentre_CentresTheFormOnTheScreen()
        Using frm As New frmMoveApp()
            Dim screen As New Rectangle(0, 0, 1920, 1080)
            ' (1920 - 410) / 2 = 755 and (1080 - 239) / 2 = 420.5, which is expected to come out
            ' as 420.
            Assert.Equal(New Point(755, 420), frm.SetLocationCentre(screen, screen, New Size(410, 239), 1.0))
        End Using
    End Sub

End Class
