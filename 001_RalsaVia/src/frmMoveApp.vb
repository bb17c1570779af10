' A prompt that lists applications the user must move to this monitor and hides itself once each
' listed application reports the monitor's scale. Initialise fills the list and starts one polling
' thread per application. Each thread loops while the scales differ and IsVisible is True, then
' calls SayOK, which counts calls on the UI thread and hides the form when the count equals the
' list length. A thread started while IsVisible is False exits at once and still counts. A user
' close becomes a hide, and ManuallyClosed stays True until the one-minute timer elapses.
Imports System.Timers

Public Class frmMoveApp

    Private monitorScaling As Double
    Private apps As List(Of String) = Nothing
    Private strHeading As String = "In order for this Content to run correctly it is required that you move the following applications to this monitor:"
    Private mainScaling As Double = 1.0
    ''' <summary>
    ''' Guards ScaleFormsOnLargeDPI so a second Initialise does not multiply control sizes again.
    ''' </summary>
    Private bScalingSet As Boolean = False
    Private m_dpiApi As RalsaVia.COREC.DpiApi = Nothing
    ''' <summary>
    ''' Number of polling threads that have finished; Initialise resets it.
    ''' </summary>
    Private totalSayOK As Integer = 0

    ''' <summary>
    ''' Read by the polling threads, so hiding the form ends every loop.
    ''' </summary>
    Public Property IsVisible As Boolean = False
    Public Property ManuallyClosed As Boolean = False

    Private WithEvents _1MinTimer As New System.Timers.Timer

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub Initialise(ByVal apps As List(Of String), ByVal mainMonitorScaling As Double)
        If Me.InvokeRequired Then
            ' Marshals onto the UI thread with the caller's scale.
            Me.Invoke(New MethodInvoker(Sub() Initialise(apps, mainMonitorScaling)))
            Return
        End If
        Me.apps = apps
        Me.monitorScaling = mainMonitorScaling
        Me.totalSayOK = 0
        ' With no list, neither threads nor the timer interval are set.
        If Not Me.apps Is Nothing Then
            Me.lblHeading.Text = strHeading
            Me.mainScaling = mainMonitorScaling
            ScaleFormsOnLargeDPI()
            Me.lblApps.Text = ""
            For Each currApp In Me.apps
                Me.lblApps.Text &= UICapGlobal.GetProcessDescription(currApp) & Environment.NewLine
                ' Each thread gets its application name as the Start argument.
                Dim thread As New Threading.Thread(AddressOf CheckAppScaleVsMonitor)
                thread.Start(currApp)
            Next

            Me._1MinTimer.Interval = 60000
            ' With scale 1.0 this centres the form: a 1920-wide screen and a 400-wide form give
            ' left 960 - 200 = 760.
            Me.Location = SetLocationCentre(Screen.PrimaryScreen.Bounds, Screen.PrimaryScreen.Bounds, Me.Size, 1.0)
        End If
    End Sub

    ''' <summary>
    ''' Only the horizontal centre of the area is scaled. With X 0, width 1920, form width 400 and
    ''' scale 1.5, left is 1440 - 300 = 1140. With height 1080 and form height 300, top is 540 - 225
    ''' = 315.
    ''' </summary>
    Public Function SetLocationCentre(ByVal workingArea As Rectangle, ByVal wholeScreen As Rectangle, ByVal formSz As Size, ByVal currScale As Double) As Point
        ' adjust point by screen scale
        Dim toolbarLeft As Integer = CInt(workingArea.X + ((workingArea.Width / 2) * currScale)) - CInt((formSz.Width * currScale) / 2)
        Dim toolbarTop As Integer = CInt(workingArea.Y + (workingArea.Height / 2)) - CInt((formSz.Height / 2) * currScale)
        Return New Point(toolbarLeft, toolbarTop)
    End Function

    Private Sub frmMoveApp_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    End Sub

    Private Sub SayOK()
        Try
            If Me.InvokeRequired Then
                Me.Invoke(New MethodInvoker(Sub() SayOK()))
                Return
            End If
            totalSayOK += 1
            ' Hides only when every thread has reported.
            If totalSayOK = apps.Count Then
                ShowMe(False)
            End If
        Catch ex As Exception
        End Try
    End Sub


    Public Sub ShowMe(ByVal show As Boolean)
        If Me.InvokeRequired Then
            Me.Invoke(New MethodInvoker(Sub() ShowMe(show)))
            Return
        End If
        Me.IsVisible = show
        If show Then
            Me.Show()
        Else
            Me.Hide()
        End If
    End Sub

    Public Sub CheckAppScaleVsMonitor(ByVal app As Object)
        ' Scales are compared with exact Double equality.
        Do While Not (UICapGlobal.ScaleFromEXE(CStr(app)) = Me.monitorScaling) And Me.IsVisible
            Threading.Thread.Sleep(100)
        Loop
        SayOK()
    End Sub

    Private Sub ScaleFormsOnLargeDPI()
        If Me.mainScaling <> 1 Then
            If Me.bScalingSet = False Then
                Me.bScalingSet = True
                ' Each size and position is multiplied once, so a width of 400 at 1.25 becomes
                ' 500.
                Me.Size = New Size(Me.Width * Me.mainScaling, Me.Height * Me.mainScaling)
                Me.lblHeading.Size = New Size(Me.lblHeading.Width * Me.mainScaling, Me.lblHeading.Height * Me.mainScaling)
                Me.lblHeading.Location = New Point(Me.lblHeading.Location.X * Me.mainScaling, Me.lblHeading.Location.Y * Me.mainScaling)
                Me.lblApps.Size = New Size(Me.lblApps.Width * Me.mainScaling, Me.lblApps.Height * Me.mainScaling)
                Me.lblApps.Location = New Point(Me.lblApps.Location.X * Me.mainScaling, Me.lblApps.Location.Y * Me.mainScaling)
                Me.prgWaiting.Size = New Size(Me.prgWaiting.Width * Me.mainScaling, Me.prgWaiting.Height * Me.mainScaling)
                Me.prgWaiting.Location = New Point(Me.prgWaiting.Location.X * Me.mainScaling, Me.prgWaiting.Location.Y * Me.mainScaling)
            End If
        End If
    End Sub

    Private Sub frmMoveApp_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Only the user's close is cancelled, so application exit and shutdown still close it.
        If e.CloseReason <> CloseReason.UserClosing Then Return
        ' Set just before hiding, so callers can wait out the one-minute timer before showing the
        ' form again.
        ManuallyClosed = True
        Me._1MinTimer.Start()
        e.Cancel = True
        Me.IsVisible = False
        Me.Hide()
    End Sub

    Private Sub _1MinTimer_Elapsed(sender As Object, e As EventArgs) Handles _1MinTimer.Elapsed
        Me._1MinTimer.Stop()
        ManuallyClosed = False
    End Sub


End Class
