Public Module UICapGlobal

    ''' <summary>
    ''' The primary monitor's scale, its dpi over 96.
    ''' </summary>
    Public ReadOnly Property MainMonitorScale As Double
        Get
            Return COREC.DpiApi.GetScale(IntPtr.Zero)
        End Get
    End Property

    ''' <summary>
    ''' The file description of the running app, else the name it was asked for.
    ''' </summary>
    Public Function GetProcessDescription(ByVal exe As String) As String
        For Each proc As Process In GetProcesses(exe)
            Try
                Dim description As String = proc.MainModule.FileVersionInfo.FileDescription
                If Not String.IsNullOrEmpty(description) Then
                    Return description
                End If
            Catch ex As Exception
            End Try
        Next
        Return exe
    End Function

    ''' <summary>
    ''' The scale of the app's main window, or 0 when the app is not running.
    ''' </summary>
    Public Function ScaleFromEXE(ByVal exe As String) As Double
        For Each proc As Process In GetProcesses(exe)
            Return COREC.DpiApi.GetScale(proc.MainWindowHandle)
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Finds the app by its process name, given with or without ".exe".
    ''' </summary>
    Private Function GetProcesses(ByVal exe As String) As Process()
        If exe.EndsWith(".exe", StringComparison.OrdinalIgnoreCase) Then
            exe = exe.Substring(0, exe.Length - 4)
        End If
        Return Process.GetProcessesByName(exe)
    End Function

End Module
