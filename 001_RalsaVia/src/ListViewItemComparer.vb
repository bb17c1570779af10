' Sorts ListView rows by comparing the text of one sub-item column of two ListViewItems, ascending
' or descending. In file-list mode, column 0 compares as text, column 1 as a size parsed to bytes
' by FileSizeToBytes, and column 2 as a date; other lists always compare as text. Any exception is
' logged and returns 0, so those rows compare as equal.
Imports System.Collections

''' <summary>
''' ListView排序函式, 減輕程式負擔.
''' </summary>
Friend Class ListViewItemComparer
    Implements IComparer
    Private intCol As Integer
    Private lbooAsend As Boolean
    Private lbooIsFileList As Boolean = True
    ''' <summary>
    ''' The flag lbooAsend stays False, so this instance sorts column 0 in descending order, in
    ''' file-list mode.
    ''' </summary>
    Public Sub New()
        ' 預設為第一行
        intCol = 0
    End Sub

    Public Sub New(column As Integer, booInAsend As Boolean, Optional booInIsFileList As Boolean = True)
        Try
            intCol = column ' Store the column number.
            lbooAsend = booInAsend

            lbooIsFileList = booInIsFileList
        Catch ex As Exception
            CoreLogEvent.TempError()
        End Try
    End Sub

    Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
        Try
            Dim strX As String = DirectCast(x, System.Windows.Forms.ListViewItem).SubItems(intCol).Text
            Dim strY As String = DirectCast(y, System.Windows.Forms.ListViewItem).SubItems(intCol).Text

            If Not lbooIsFileList Then
                If lbooAsend Then
                    Return [String].Compare(strX, strY)
                Else
                    ' Choose flips the result: Compare giving -1 picks index 1, which returns 1; 0
                    ' picks index 2, which returns 0; 1 picks index 3, which returns -1.
                    Return CInt(Choose([String].Compare(strX, strY) + 2, 1, 0, -1))
                End If
                ' ReturnValue = 0 : strX = strY
                ' ReturnValue = -1 : strX < strY
                ' ReturnValue = 1 : strX > strY
            End If

            Select Case intCol
                Case 0
                    ' 檔案名稱
                    If lbooAsend Then
                        Return [String].Compare(strX, strY)
                    Else
                        Return CInt(Choose([String].Compare(strX, strY) + 2, 1, 0, -1))
                    End If

                Case 1 ' 檔案大小
                    ' Parsed sizes are compared as numbers, so "9 KB" sorts below "10 KB", though
                    ' "9" sorts above "1" as text.
                    Dim intX As Integer = FileSizeToBytes(strX)
                    Dim intY As Integer = FileSizeToBytes(strY)

                    If intX = intY Then
                        Return 0 ' 同資料
                    ElseIf intX < intY Then
                        If lbooAsend Then
                            Return -1 ' intX 小於 intY
                        Else
                            Return 1
                        End If
                    Else    ' intX > intY
                        If lbooAsend Then
                            Return 1
                        Else
                            Return -1
                        End If
                    End If

                Case 2 ' DateModified
                    If lbooAsend Then
                        ' CDate parses with the current culture; text it cannot parse throws,
                        ' which the Catch turns into 0.
                        Return DateTime.Compare(CDate(strX), CDate(strY))
                    Else
                        Return CInt(Choose(DateTime.Compare(CDate(strX), CDate(strY)) + 2, 1, 0, -1))
                    End If
            End Select
            ' Columns beyond 2 in file-list mode leave rows unordered.
            Return 0
        Catch ex As Exception
            CoreLogEvent.TempError()
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' "12 KB" drops three characters, leaving "12", giving 12 × 1024 = 12288. "500 B " drops two,
    ''' leaving "500 ", giving 500. Any other text gives 0.
    ''' </summary>
    Private Function FileSizeToBytes(strFileSize As String) As Integer
        ' 將格式轉成真實位元數
        Try
            If strFileSize.EndsWith("KB") Then
                Return CInt(strFileSize.Substring(0, strFileSize.Length - 3)) * 1024
            ElseIf strFileSize.EndsWith("b ") Or strFileSize.EndsWith("B ") Then
                Return CInt(strFileSize.Substring(0, strFileSize.Length - 2))
            Else
                Return 0
            End If
        Catch ex As Exception
            CoreLogEvent.TempError()
            Return 0
        End Try
    End Function

End Class
