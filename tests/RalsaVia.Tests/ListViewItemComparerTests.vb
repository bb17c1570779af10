''' <summary>
''' Checks that ListViewItemComparer orders ListView rows by one column, up or down, and how it
''' compares text that does not parse.
''' </summary>
Public Class ListViewItemComparerTests

    Private Shared ReadOnly Files As String()() = {
        New String() {"b.txt", "12 KB", "2024-03-01"},
        New String() {"c.txt", "500 B ", "2024-01-15"},
        New String() {"a.txt", "1 KB", "2023-12-31"}}

    ''' <summary>
    ''' With the file-list flag, column 1 orders by size, 500 B &lt; 1 KB &lt; 12 KB; without it,
    ''' the same column orders as text, "1 KB" &lt; "12 KB" &lt; "500 B ".
    ''' </summary>
    <Theory>
    <InlineData(0, True, True, "a.txt b.txt c.txt")>
    <InlineData(0, False, True, "c.txt b.txt a.txt")>
    <InlineData(1, True, True, "c.txt a.txt b.txt")>
    <InlineData(1, False, True, "b.txt a.txt c.txt")>
    <InlineData(2, True, True, "a.txt c.txt b.txt")>
    <InlineData(2, False, True, "b.txt c.txt a.txt")>
    <InlineData(1, True, False, "a.txt b.txt c.txt")>
    <InlineData(1, False, False, "c.txt b.txt a.txt")>
    Public Sub Sort_OrdersTheRowsByTheColumn(ByVal column As Integer, ByVal ascending As Boolean, ByVal isFileList As Boolean, ByVal expected As String)
        Using list As New ListView()
            For Each row As String() In Files
                list.Items.Add(New ListViewItem(row))
            Next
            list.CreateControl()
            list.ListViewItemSorter = New ListViewItemComparer(column, ascending, isFileList)
            list.Sort()

            Assert.Equal(expected, String.Join(" ", list.Items.Cast(Of ListViewItem)().Select(Function(item) item.Text)))
        End Using
    End Sub

    <Fact>
    Public Sub TextThatDoesNotParse_LeavesRowsEqual()
        Dim good As New ListViewItem(New String() {"a.txt", "1 KB", "2024-01-01"})
        Dim bad As New ListViewItem(New String() {"b.txt", "many", "not a date"})

        ' Neither date parses on both sides, so the rows compare equal; a parsed size compares
        ' greater than "many".
        Assert.Equal(0, New ListViewItemComparer(2, True).Compare(good, bad))
        Assert.Equal(1, New ListViewItemComparer(1, True).Compare(good, bad))
    End Sub

End Class
