Namespace COREC
    ''' <summary>
    ''' Reads the dpi of a window as a scale of the standard 96 dpi; a zero handle reads the primary
    ''' screen.
    ''' </summary>
    Public Class DpiApi

        Public Shared Function GetScale(ByVal hWnd As IntPtr) As Double
            Using g As Graphics = Graphics.FromHwnd(hWnd)
                Return g.DpiX / 96.0
            End Using
        End Function

    End Class
End Namespace
