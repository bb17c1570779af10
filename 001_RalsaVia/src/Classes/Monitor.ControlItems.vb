' Finds and reads items inside list boxes, tree views, tab controls and combo-box drop-down lists,
' which may belong to another process. Each item can be located either by a screen point or by its
' exact text. The Find functions look up or create one MemoryAllocation per target process in the
' shared Memory dictionary. They walk the control's items and call a Read helper for each one, and
' that helper returns a filled info object. Most helpers build a request structure in the remote
' block and send the control a message that fills it. They then copy the text and rectangle back
' with ReadProcessMemory. Every function swallows errors and returns an empty or partly filled
' object.
Imports System.Text
Imports System.Runtime.InteropServices

Namespace Classes
Partial Public Class Monitor
#Region " ListBox enumeration "

    ''' <summary>
    ''' Reads one item's text and rectangle through the shared remote block. The block is laid out
    ''' as the request structure, then a 1024-byte text area, then a RECT. The result's Bounds2 is
    ''' converted to screen coordinates.
    ''' </summary>
    Private Function ReadListItem(a_Handle As Integer, a_MemoryAllocation As MemoryAllocation, a_Index As Integer) As ListInfo
        Dim a_ListItem As New ListInfo()
        ' Start of the block that was allocated inside the target process, so the control can
        ' write into it.
        Dim h_Remote As Integer = a_MemoryAllocation.Memory

        Try
            ' *pszText
            Dim a_Item As New ListItemBuffer()
            a_Item.BufferSize = 1024
            ' The text area sits directly after the request structure in the remote block, so the
            ' control writes the item text there.
            a_Item.TextOffset = h_Remote + Marshal.SizeOf(GetType(ListItemBuffer))
            a_Item.Mask = 1
            a_Item.Index = a_Index

            ' The request must be in the target's memory before the message is sent, because the
            ' control reads it from there.
            WriteProcessMemory(a_MemoryAllocation.ProcessHandle, h_Remote, a_Item, Marshal.SizeOf(GetType(ListItemBuffer)), 0)
            SendMessageA(a_Handle, &H1005, 0, h_Remote)

            ' A 1024-byte local buffer matches BufferSize, so a full text area can be copied back
            ' in one read.
            Dim h_Local As Integer = Marshal.AllocHGlobal(1024)
            ReadProcessMemory(a_MemoryAllocation.ProcessHandle, h_Remote + Marshal.SizeOf(GetType(ListItemBuffer)), h_Local, 1024, 0)
            ' The text is read up to the first zero byte within the copied 1024 bytes.
            a_ListItem.Name = Marshal.PtrToStringAnsi(h_Local)
            Marshal.FreeHGlobal(h_Local)

            ' The RECT slot comes after the header and the 1024-byte text area, so the rectangle
            ' reply does not overwrite the text that was just read.
            h_Remote = a_MemoryAllocation.Memory + 1024 + Marshal.SizeOf(GetType(ListItemBuffer))
            SendMessageA(a_Handle, &H100E, a_Index, h_Remote)

            h_Local = Marshal.AllocHGlobal(Marshal.SizeOf(GetType(RECT)))
            ReadProcessMemory(a_MemoryAllocation.ProcessHandle, h_Remote, h_Local, Marshal.SizeOf(GetType(RECT)), 0)
            ' The RECT is copied back into local memory and unpacked there, because its address is
            ' only valid in the target process.
            Dim i_Rect As RECT = Marshal.PtrToStructure(New IntPtr(h_Local), GetType(RECT))
            Marshal.FreeHGlobal(h_Local)

            Dim a_Window As Rectangle = GetWindowRectangle(a_Handle, False)
            ' The item rectangle is relative to the control, so the control's screen position is
            ' added. For example, window (100,200) with Left 4, Top 18, Right 84, Bottom 34 gives
            ' (104,218,80,16).
            a_ListItem.Bounds2 = New Rectangle(a_Window.X + i_Rect.Left, a_Window.Top + i_Rect.Top, Math.Abs(i_Rect.Right - i_Rect.Left), Math.Abs(i_Rect.Bottom - i_Rect.Top))

            ' Index is set only after every step has succeeded, so an item with no index marks a
            ' read that failed partway.
            a_ListItem.Index = a_Index
        Catch
        End Try

        ' If an exception occurs, the fields set before it remain, and the rest keep their
        ' defaults.
        Return a_ListItem
    End Function

    ''' <summary>
    ''' Finds the visible list-box row under a screen point. It assumes rows of equal height that
    ''' are stacked down from the control's top edge, starting at the top index.
    ''' </summary>
    Private Function FindListBoxItemAt(ByVal Control As Integer, ByVal CaptureLocation As Point) As ListInfo
        Dim ListItem As New ListInfo()

        Try
            ' The check is case-insensitive, so real combo boxes are excluded. "ComboLBox" does
            ' not contain "combobox", so a dropped-down combo list still passes.
            If GetControlType(Control).ToLower.Contains("combobox") = False Then
                ' The item count bounds the loop. An empty list skips everything and returns an
                ' empty ListInfo.
                Dim count As Integer = SendMessageA(Control, &H18B, 0, 0)

                If count > 0 Then
                    Dim ProcID As Integer = -1
                    GetWindowThreadProcessId(Control, ProcID)
                    ' One block per process is created on first use and then kept in Memory, so
                    ' later calls for the same process reuse it.
                    If Memory.ContainsKey(ProcID) = False Then Memory.Add(ProcID, New MemoryAllocation(ProcID, Marshal.SizeOf(GetType(ListInfo)) + 1024 + Marshal.SizeOf(GetType(RECT))))

                    Dim a_MemoryAllocation As MemoryAllocation = Memory(ProcID)
                    ' If the allocation failed, nothing is read, and the empty result is returned.
                    If a_MemoryAllocation.OK Then
                        Dim a_Window As Rectangle = GetWindowRectangle(Control, False)
                        Dim y As Integer = a_Window.Y
                        ' The row height comes from the control. A zero reply falls back to 13
                        ' pixels so that the rows still have an area.
                        Dim h As Integer = SendMessageA(Control, &H1A1, 0, 0) : If h = 0 Then h = 13
                        ' Rows above the top index are scrolled out of view, so the first visible
                        ' row starts at the control's top edge.
                        Dim start As Integer = SendMessageA(Control, &H18E, 0, 0)
                        For i = start To count - 1
                            ' Erase must return True before each row is read. A row that is
                            ' skipped still advances y, so the rows below keep their positions.
                            If a_MemoryAllocation.Erase Then
                                Dim a_ListItem As ListInfo = ReadListItemText(Control, a_MemoryAllocation, i)
                                ' With window Y 300, height 16, top index 5 and a point at y 340,
                                ' row 5 spans 300–315, row 6 spans 316–331 and row 7 spans
                                ' 332–347, so row 7 matches.
                                a_ListItem.Bounds2 = New Rectangle(a_Window.X, y, a_Window.Width, h)

                                If a_ListItem.Bounds2.Contains(CaptureLocation) Then
                                    ListItem = a_ListItem
                                    Exit For
                                End If
                            End If

                            ' Rows are placed by position, not by the control's own rectangle. A
                            ' control with rows of varying height would therefore be mismatched.
                            y += h
                        Next
                    End If

                End If
            End If
        Catch
        End Try

        Return ListItem
    End Function

    ''' <summary>
    ''' Returns the first row, from the top index down, whose text equals text. Rows scrolled above
    ''' the top index are never matched, and an empty ListInfo is returned on no match or on any
    ''' error.
    ''' </summary>
    Private Function FindListBoxItemByText(ByVal Control As Integer, ByVal text As String) As ListInfo
        Dim ListItem As New ListInfo()

        Try
            Dim ProcID As Integer = -1
            GetWindowThreadProcessId(Control, ProcID)
            ' Unlike the point search, there is no combo-box type filter and no early exit on zero
            ' items.
            If Memory.ContainsKey(ProcID) = False Then Memory.Add(ProcID, New MemoryAllocation(ProcID, Marshal.SizeOf(GetType(ListItemBuffer)) + 1024 + Marshal.SizeOf(GetType(RECT))))

            Dim a_MemoryAllocation As MemoryAllocation = Memory(ProcID)
            If a_MemoryAllocation.OK Then
                ' When the count is zero or below, the loop below does not run.
                Dim count As Integer = SendMessageA(Control, &H18B, 0, 0)

                Dim a_Window As Rectangle = GetWindowRectangle(Control, False)
                Dim y As Integer = a_Window.Y
                Dim h As Integer = SendMessageA(Control, &H1A1, 0, 0) : If h = 0 Then h = 13

                Dim start As Integer = SendMessageA(Control, &H18E, 0, 0)
                For i = start To count - 1
                    Dim a_ListItem As ListInfo = ReadListItemText(Control, a_MemoryAllocation, i)
                    a_ListItem.Bounds2 = New Rectangle(a_Window.X, y, a_Window.Width, h)

                    ' The comparison is case-sensitive and matches the whole string.
                    If a_ListItem.Name = text Then
                        ListItem = a_ListItem
                        Exit For
                    End If
                    ' y only feeds Bounds2 of the row that is returned. It is kept in step with
                    ' the row position.
                    y += h
                Next i
            End If

        Catch
        End Try

        Return ListItem
    End Function

    ''' <summary>
    ''' Reads a list-box row's text with the length and text messages into a local StringBuilder.
    ''' Unlike the other Read helpers, it does not use the remote block, and it sets no bounds.
    ''' </summary>
    Private Function ReadListItemText(a_Handle As Integer, a_MemoryAllocation As MemoryAllocation, a_Index As Integer) As ListInfo
        Dim a_ListItem As New ListInfo()

        Try
            Dim a_Length As Integer = SendMessageA(a_Handle, &H18A, a_Index, 0)
            ' The extra character holds the terminating zero. A length reply of -1 gives a maximum
            ' capacity of 0, so the constructor throws and an empty ListInfo is returned.
            Dim a_Text As New StringBuilder(a_Length + 1, a_Length + 1)
            SendMessageText(a_Handle, &H189, a_Index, a_Text)
            a_ListItem.Name = a_Text.ToString()

            ' Index is set only when the text was read without an exception.
            a_ListItem.Index = a_Index
        Catch
        End Try

        Return a_ListItem
    End Function

#End Region

#Region " TreeView Enumeration "

    ''' <summary>
    ''' Finds the visible tree item under a screen point. It walks from the first visible item to
    ''' each next visible one and uses each item's own rectangle rather than a computed row.
    ''' </summary>
    Private Function FindTreeItemAt(ByVal Control As Integer, ByVal CaptureLocation As Point) As OutlineItemInfo
        Dim TreeItem As New OutlineItemInfo()

        Try
            ' A tree with a count of zero or below is not walked at all.
            If SendMessageA(Control, &H1105, 0, 0) > 0 Then
                Dim ProcID As Integer = -1
                Dim hItem As Integer = GetWindowThreadProcessId(Control, ProcID)
                If Memory.ContainsKey(ProcID) = False Then Memory.Add(ProcID, New MemoryAllocation(ProcID, Marshal.SizeOf(GetType(ListItemBuffer)) + 1024 + Marshal.SizeOf(GetType(RECT))))

                Dim a_MemoryAllocation As MemoryAllocation = Memory(ProcID)
                If a_MemoryAllocation.OK Then
                    ' The first request gets the first visible item. Each later request below gets
                    ' the one after the given handle, so only on-screen items are visited.
                    hItem = SendMessageA(Control, &H110A, 5, 0)
                    ' The loop runs while the handle is nonzero, and a zero handle ends the walk.
                    Do While hItem
                        If a_MemoryAllocation.Erase Then
                            Dim a_TreeItem As OutlineItemInfo = ReadTreeItem(Control, a_MemoryAllocation, hItem)

                            ' ReadTreeItem has already converted the rectangle to screen
                            ' coordinates, so it can be compared with the capture point directly.
                            If a_TreeItem.Bounds2.Contains(CaptureLocation) Then
                                TreeItem = a_TreeItem
                                Exit Do
                            End If
                        End If

                        ' The walk moves on even when the item could not be read.
                        hItem = SendMessageA(Control, &H110A, 6, hItem)
                    Loop
                End If

            End If
        Catch
        End Try

        Return TreeItem
    End Function

    ''' <summary>
    ''' Finds the first visible tree item whose text equals text. Unlike the point search, the count
    ''' check is skipped, and an empty tree simply yields a zero first handle.
    ''' </summary>
    Private Function FindTreeItemByText(ByVal Control As Integer, ByVal text As String) As OutlineItemInfo
        Dim TreeItem As New OutlineItemInfo()

        Try
            Dim ProcID As Integer = -1
            Dim hItem As Integer = GetWindowThreadProcessId(Control, ProcID)
            If Memory.ContainsKey(ProcID) = False Then Memory.Add(ProcID, New MemoryAllocation(ProcID, Marshal.SizeOf(GetType(ListItemBuffer)) + 1024 + Marshal.SizeOf(GetType(RECT))))

            Dim a_MemoryAllocation As MemoryAllocation = Memory(ProcID)
            If a_MemoryAllocation.OK Then
                hItem = SendMessageA(Control, &H110A, 5, 0)
                Do While hItem
                    If a_MemoryAllocation.Erase Then
                        Dim a_TreeItem As OutlineItemInfo = ReadTreeItem(Control, a_MemoryAllocation, hItem)

                        ' Only visible items are compared, so a match inside a collapsed or
                        ' scrolled-away branch is not found.
                        If a_TreeItem.Name = text Then
                            TreeItem = a_TreeItem
                            Exit Do
                        End If
                    End If

                    hItem = SendMessageA(Control, &H110A, 6, hItem)
                Loop
            End If

        Catch
        End Try

        Return TreeItem
    End Function

    ''' <summary>
    ''' Reads a tree item's text and rectangle through the remote block. The block is laid out as a
    ''' TVITEM header, then 1024 bytes of text, then a RECT.
    ''' </summary>
    Private Function ReadTreeItem(a_Handle As Integer, a_MemoryAllocation As MemoryAllocation, hItem As Integer) As OutlineItemInfo
        Dim a_TreeItem As New OutlineItemInfo()
        Dim h_Remote As Integer = a_MemoryAllocation.Memory

        Try
            ' *pszText
            Dim a_Item As New TVITEM()
            a_Item.cchTextMax = 1024
            ' The text pointer points into the same remote block, just after the TVITEM, so the
            ' control writes the text where it can be read back.
            a_Item.pszText = h_Remote + Marshal.SizeOf(GetType(TVITEM))
            a_Item.mask = 1 ' TVIF_TEXT
            a_Item.hItem = hItem

            WriteProcessMemory(a_MemoryAllocation.ProcessHandle, h_Remote, a_Item, Marshal.SizeOf(GetType(TVITEM)), 0)
            ' The item is identified by hItem inside the structure, not by the message arguments.
            SendMessageA(a_Handle, &H110C, 0, h_Remote)

            Dim h_Local As Integer = Marshal.AllocHGlobal(1024)
            ReadProcessMemory(a_MemoryAllocation.ProcessHandle, h_Remote + Marshal.SizeOf(GetType(TVITEM)), h_Local, 1024, 0)
            a_TreeItem.Name = Marshal.PtrToStringAnsi(h_Local)
            Marshal.FreeHGlobal(h_Local)

            ' The RECT slot follows the header and the text area, so it does not overlap the text
            ' that was just read.
            h_Remote = a_MemoryAllocation.Memory + 1024 + Marshal.SizeOf(GetType(TVITEM))
            Dim i_Rect As New RECT()
            ' The rectangle request takes the item handle in the RECT's first field. The RECT is
            ' therefore written to the target first, and the reply overwrites it with the
            ' coordinates.
            i_Rect.Left = hItem
            WriteProcessMemory(a_MemoryAllocation.ProcessHandle, h_Remote, i_Rect, Marshal.SizeOf(GetType(RECT)), 0)

            SendMessageA(a_Handle, &H1104, 0, h_Remote)
            h_Local = Marshal.AllocHGlobal(Marshal.SizeOf(GetType(RECT)))
            ReadProcessMemory(a_MemoryAllocation.ProcessHandle, h_Remote, h_Local, Marshal.SizeOf(GetType(RECT)), 0)
            i_Rect = Marshal.PtrToStructure(New IntPtr(h_Local), GetType(RECT))
            Marshal.FreeHGlobal(h_Local)

            Dim a_Window As Rectangle = GetWindowRectangle(a_Handle, False)
            ' The same control-to-screen offset is used as for list items: the window origin is
            ' added to Left and Top, and the width and height are the absolute differences.
            a_TreeItem.Bounds2 = New Rectangle(a_Window.X + i_Rect.Left, a_Window.Top + i_Rect.Top, Math.Abs(i_Rect.Right - i_Rect.Left), Math.Abs(i_Rect.Bottom - i_Rect.Top))

            ' For tree items, Index holds the item handle rather than a position.
            a_TreeItem.Index = hItem
        Catch
        End Try

        Return a_TreeItem
    End Function
#End Region

#Region " TabControl Enumeration "

    ''' <summary>
    ''' Finds the tab whose rectangle contains a screen point. Every tab is checked from index 0,
    ''' because tabs report their own rectangles.
    ''' </summary>
    Private Function FindTabItemAt(ByVal Control As Integer, ByVal CaptureLocation As Point) As PageTabInfo
        Dim TabItem As New PageTabInfo()

        Try
            ' A count of zero or below returns an empty PageTabInfo without allocating.
            Dim count As Integer = SendMessageA(Control, &H1304, 0, 0)
            If count > 0 Then
                Dim ProcID As Integer = -1
                GetWindowThreadProcessId(Control, ProcID)
                If Memory.ContainsKey(ProcID) = False Then Memory.Add(ProcID, New MemoryAllocation(ProcID, Marshal.SizeOf(GetType(ListItemBuffer)) + 1024 + Marshal.SizeOf(GetType(RECT))))

                Dim a_MemoryAllocation As MemoryAllocation = Memory(ProcID)
                If a_MemoryAllocation.OK Then
                    ' Tabs are checked in index order, and the first rectangle that contains the
                    ' point wins.
                    For index = 0 To count - 1
                        If a_MemoryAllocation.Erase Then
                            Dim a_TabItem As PageTabInfo = ReadTabItem(Control, a_MemoryAllocation, index)

                            ' The bounds are already in screen coordinates, because ReadTabItem
                            ' has added the window origin.
                            If a_TabItem.Bounds2.Contains(CaptureLocation) Then
                                TabItem = a_TabItem
                                Exit For
                            End If
                        End If
                    Next index
                End If

            End If
        Catch
        End Try

        Return TabItem
    End Function

    ''' <summary>
    ''' The tab count is re-read when the loop starts, and the first tab whose caption equals text
    ''' is returned.
    ''' </summary>
    Private Function FindTabItemByText(ByVal Control As Integer, ByVal text As String) As PageTabInfo
        Dim TabItem As New PageTabInfo()

        Try
            Dim ProcID As Integer = -1
            GetWindowThreadProcessId(Control, ProcID)
            If Memory.ContainsKey(ProcID) = False Then Memory.Add(ProcID, New MemoryAllocation(ProcID, Marshal.SizeOf(GetType(ListItemBuffer)) + 1024 + Marshal.SizeOf(GetType(RECT))))

            Dim a_MemoryAllocation As MemoryAllocation = Memory(ProcID)
            If a_MemoryAllocation.OK Then
                For i = 0 To SendMessageA(Control, &H1304, 0, 0) - 1
                    If a_MemoryAllocation.Erase Then
                        Dim a_TabItem As PageTabInfo = ReadTabItem(Control, a_MemoryAllocation, i)

                        ' Captions are compared exactly and case-sensitively, and each tab is read
                        ' separately, both its text and its rectangle.
                        If a_TabItem.Name = text Then
                            TabItem = a_TabItem
                            Exit For
                        End If
                    End If
                Next i
            End If

        Catch
        End Try

        Return TabItem
    End Function

    ''' <summary>
    ''' Reads a tab's caption and rectangle through the remote block. The tab index goes in the
    ''' message argument rather than in the structure.
    ''' </summary>
    Private Function ReadTabItem(a_Handle As Integer, a_MemoryAllocation As MemoryAllocation, a_Index As Integer) As PageTabInfo
        Dim a_TabItem As New PageTabInfo()
        Dim h_Remote As Integer = a_MemoryAllocation.Memory

        Try
            ' *pszText
            Dim a_Item As New TabItemBuffer()
            a_Item.BufferSize = 1024
            ' The caption area directly follows the TabItemBuffer header in the remote block.
            a_Item.TextOffset = h_Remote + Marshal.SizeOf(GetType(TabItemBuffer))
            a_Item.Mask = 1

            WriteProcessMemory(a_MemoryAllocation.ProcessHandle, h_Remote, a_Item, Marshal.SizeOf(GetType(TabItemBuffer)), 0)
            ' The index is passed as wParam, and the control fills the caption into the remote
            ' text area.
            SendMessageA(a_Handle, &H1305, a_Index, h_Remote)

            Dim h_Local As Integer = Marshal.AllocHGlobal(1024)
            ReadProcessMemory(a_MemoryAllocation.ProcessHandle, h_Remote + Marshal.SizeOf(GetType(TabItemBuffer)), h_Local, 1024, 0)
            a_TabItem.Name = Marshal.PtrToStringAnsi(h_Local)
            Marshal.FreeHGlobal(h_Local)

            ' The RECT slot starts after the header and the 1024-byte text area.
            h_Remote = a_MemoryAllocation.Memory + 1024 + Marshal.SizeOf(GetType(TabItemBuffer))
            ' The rectangle request carries the index as wParam and writes the rectangle into the
            ' remote RECT slot.
            SendMessageA(a_Handle, &H130A, a_Index, h_Remote)

            h_Local = Marshal.AllocHGlobal(Marshal.SizeOf(GetType(RECT)))
            ReadProcessMemory(a_MemoryAllocation.ProcessHandle, h_Remote, h_Local, Marshal.SizeOf(GetType(RECT)), 0)
            Dim i_Rect As RECT = Marshal.PtrToStructure(New IntPtr(h_Local), GetType(RECT))
            Marshal.FreeHGlobal(h_Local)

            Dim a_Window As Rectangle = GetWindowRectangle(a_Handle, False)
            ' The tab rectangle is relative to the control, so the window origin is added. For
            ' example, a window at (10,20) with a tab from Left 2, Top 2 to Right 60, Bottom 22
            ' gives (12,22,58,20).
            a_TabItem.Bounds2 = New Rectangle(a_Window.X + i_Rect.Left, a_Window.Top + i_Rect.Top, Math.Abs(i_Rect.Right - i_Rect.Left), Math.Abs(i_Rect.Bottom - i_Rect.Top))

            ' Index is set only when every read succeeded.
            a_TabItem.Index = a_Index
        Catch
        End Try

        Return a_TabItem
    End Function
#End Region

#Region " ComboBox enumeration "

    ''' <summary>
    ''' Finds the row of a dropped-down combo list that lies under a screen point. The list window
    ''' has no item count of its own, so the owning combo is found by probing just above and just
    ''' below the list.
    ''' </summary>
    Private Function FindComboItemAt(ByVal Control As Integer, ByVal CaptureLocation As Point) As ComboBoxInfo
        Dim ComboItem As New ComboBoxInfo()

        Try
            'Basically if the control is a combo box  (not 
            'dropped down, as a drop down combo box returns 
            'lb)      
            If GetControlType(Control) = "ComboLBox" Then
                'If we found the combo lb but the combo box is an 
                'extension of the combobox then alter the 
                'registration points to ensure registration 
                'uses the extension of the combo box

                'retrieve the combobox rect and handle
                Dim CBRect As Rectangle = GetWindowRectangle(Control, False)

                'find the handle of what would happen to be the 
                'topmost window (parent) -2 pixels above and 
                'handle the potential combo box extender
                Dim Handle1 As Integer = WindowFromPointPhysical(CBRect.X, CBRect.Y - 2)
                ' When the probe hits an inner "ComboBox" whose parent is a "comboboxex" window,
                ' the parent is used instead. Item text is then read through ReadComboItem's
                ' extended-combo request.
                If GetControlType(Handle1) = "ComboBox" Then
                    If GetControlType(GetParent(Handle1)).ToLower = "comboboxex" Then
                        Handle1 = GetParent(Handle1)
                    End If
                End If
                'get the screen rectangle
                Dim RR1 As Rectangle = GetWindowRectangle(Handle1, False)

                'find the handle of what would happen to be the 
                'topmost window (parent) +2 pixels below and 
                'handle the potential combo box extender
                Dim Handle2 As Integer = WindowFromPointPhysical(CBRect.X, CBRect.Bottom + 2)
                If GetControlType(Handle2) = "ComboBox" Then
                    If GetControlType(GetParent(Handle2)).ToLower = "comboboxex" Then
                        Handle2 = GetParent(Handle2)
                    End If
                End If
                'get the screen rectangle
                Dim RR2 As Rectangle = GetWindowRectangle(Handle2, False)

                'if one of the handles represents the correct 
                'owner (combobox extension)
                Dim count As Integer = SendMessageA(Handle1, &H146, 0, 0)
                ' The window above the list is preferred. If it reports no items, the window below
                ' is used, and its count decides whether to continue.
                If count = 0 Then
                    count = SendMessageA(Handle2, &H146, 0, 0)
                    Control = Handle2
                Else
                    Control = Handle1
                End If

                ' Zero items, for example when neither probe hit a combo, returns an empty
                ' ComboBoxInfo.
                If count > 0 Then
                    Dim ProcID As Integer = -1
                    GetWindowThreadProcessId(Control, ProcID)
                    If Memory.ContainsKey(ProcID) = False Then Memory.Add(ProcID, New MemoryAllocation(ProcID, Marshal.SizeOf(GetType(ListItemBuffer)) + 1024 + Marshal.SizeOf(GetType(RECT))))

                    Dim a_MemoryAllocation As MemoryAllocation = Memory(ProcID)
                    If a_MemoryAllocation.OK Then
                        ' Rows are stacked down from the top of the list window, not from the top
                        ' of the combo box itself.
                        Dim y As Integer = CBRect.Y
                        ' There is no fallback height here. A zero reply gives empty rectangles,
                        ' which Contains never matches.
                        Dim h As Integer = SendMessageA(Control, &H154, 0, 0)
                        ' Counting starts from the top index, so the first visible row sits at the
                        ' list's top edge.
                        Dim start As Integer = SendMessageA(Control, &H15B, 0, 0)
                        For i = start To count - 1
                            If a_MemoryAllocation.Erase Then
                                Dim a_ComboItem As ComboBoxInfo = ReadComboItem(Control, a_MemoryAllocation, i)
                                ' All rows share the list's X position and width, and only the
                                ' vertical position varies.
                                a_ComboItem.Bounds2 = New Rectangle(CBRect.X, y, CBRect.Width, h)

                                If a_ComboItem.Bounds2.Contains(CaptureLocation) Then
                                    ComboItem = a_ComboItem
                                    Exit For
                                End If

                                ' Here y advances only for rows that were read. A row skipped by
                                ' Erase therefore shifts every row below it up by one row height.
                                y += h
                            End If
                        Next
                    End If

                End If
            End If

        Catch
        End Try

        Return ComboItem
    End Function

    ''' <summary>
    ''' Finds a dropped-down combo row by its exact text. It is stricter than the point search: a
    ''' probed window is accepted only if its edges meet the list.
    ''' </summary>
    Private Function FindComboItemByText(ByVal Control As Integer, ByVal text As String) As ComboBoxInfo
        Dim ComboItem As New ComboBoxInfo()

        Try
            'Basically if the control is a combo box  (not 
            'dropped down, as a drop down combo box returns 
            'lb)      
            If GetControlType(Control) = "ComboLBox" Then
                'If we found the combo lb but the combo box is an 
                'extension of the combobox then alter the 
                'registration points to ensure registration 
                'uses the extension of the combo box

                'retrieve the combobox rect and handle
                Dim CBRect As Rectangle = GetWindowRectangle(Control, False)

                'find the handle of what would happen to be the 
                'topmost window (parent) -1 pixel above and 
                'handle the potential combo box extender
                Dim Handle1 As Integer = WindowFromPointPhysical(CBRect.X, CBRect.Y - 1)
                If GetControlType(Handle1) = "ComboBox" Then
                    If GetControlType(GetParent(Handle1)).ToLower = "comboboxex" Then
                        Handle1 = GetParent(Handle1)
                    End If
                End If
                'get the screen rectangle
                Dim RR1 As Rectangle = GetWindowRectangle(Handle1, False)

                'find the handle of what would happen to be the 
                'topmost window (parent) +1 pixel below and 
                'handle the potential combo box extender
                Dim Handle2 As Integer = WindowFromPointPhysical(CBRect.X, CBRect.Bottom + 1)
                If GetControlType(Handle2) = "ComboBox" Then
                    If GetControlType(GetParent(Handle2)).ToLower = "comboboxex" Then
                        Handle2 = GetParent(Handle2)
                    End If
                End If
                'get the screen rectangle
                Dim RR2 As Rectangle = GetWindowRectangle(Handle2, False)

                'if one of the handles represents the correct 
                'owner (combobox extension)

                'determine the number of items in the combo lb
                Dim count As Integer = SendMessageA(Handle1, &H146, 0, 0)
                ' The window above is accepted only if it shares the list's left edge and its
                ' bottom touches the list's top. For example, a combo (50,96)–bottom 120 above a
                ' list at (50,120) passes.
                If count = 0 OrElse RR1.X <> CBRect.X OrElse RR1.Bottom <> CBRect.Y Then
                    count = SendMessageA(Handle2, &H146, 0, 0)
                    ' The window below must share the left edge and start at the list's bottom,
                    ' which is the case for a list that opens upward.
                    If RR2.X = CBRect.X AndAlso RR2.Top = CBRect.Bottom Then
                        Control = Handle2
                    Else
                        ' If neither window lines up, the count is forced to zero, so nothing is
                        ' searched.
                        count = 0
                    End If
                Else
                    Control = Handle1
                End If

                ' Only when an aligned owner reports items are the process block and the rows
                ' used.
                If count > 0 Then
                    Dim ProcID As Integer = -1
                    GetWindowThreadProcessId(Control, ProcID)
                    If Memory.ContainsKey(ProcID) = False Then Memory.Add(ProcID, New MemoryAllocation(ProcID, Marshal.SizeOf(GetType(ListItemBuffer)) + 1024 + Marshal.SizeOf(GetType(RECT))))

                    Dim a_MemoryAllocation As MemoryAllocation = Memory(ProcID)
                    If a_MemoryAllocation.OK Then
                        Dim y As Integer = CBRect.Y
                        Dim h As Integer = SendMessageA(Control, &H154, 0, 0)
                        Dim start As Integer = SendMessageA(Control, &H15B, 0, 0)
                        For i = start To count - 1
                            If a_MemoryAllocation.Erase Then
                                Dim a_ComboItem As ComboBoxInfo = ReadComboItem(Control, a_MemoryAllocation, i)
                                a_ComboItem.Bounds2 = New Rectangle(CBRect.X, y, CBRect.Width, h)

                                ' The text is matched exactly and case-sensitively, and the first
                                ' visible row that matches is returned.
                                If a_ComboItem.Name = text Then
                                    ComboItem = a_ComboItem
                                    Exit For
                                End If

                                y += h
                            End If
                        Next i
                    End If

                End If
            End If

        Catch
        End Try

        Return ComboItem
    End Function

    ''' <summary>
    ''' Reads a combo row's text. It first tries the extended-combo item request through the remote
    ''' block, and falls back to the plain combo list-text messages when that yields no text.
    ''' </summary>
    Private Function ReadComboItem(a_Handle As Integer, a_MemoryAllocation As MemoryAllocation, a_Index As Integer) As ComboBoxInfo
        Dim a_ComboItem As New ComboBoxInfo()
        Dim h_Remote As Integer = a_MemoryAllocation.Memory

        Try
            ' *pszText
            Dim a_Item As New ComboItemBuffer()
            a_Item.BufferSize = 1024
            a_Item.Index = a_Index
            ' The remote text area follows the ComboItemBuffer header, and the control writes into
            ' it when it handles the request.
            a_Item.TextOffset = h_Remote + Marshal.SizeOf(GetType(ComboItemBuffer))
            a_Item.Mask = 1

            WriteProcessMemory(a_MemoryAllocation.ProcessHandle, h_Remote, a_Item, Marshal.SizeOf(GetType(ComboItemBuffer)), 0)
            ' The whole request, including the index, travels in the structure, so wParam is 0.
            SendMessageA(a_Handle, &H404, 0, h_Remote)

            Dim h_Local As Integer = Marshal.AllocHGlobal(1024)
            ReadProcessMemory(a_MemoryAllocation.ProcessHandle, h_Remote + Marshal.SizeOf(GetType(ComboItemBuffer)), h_Local, 1024, 0)
            a_ComboItem.Name = Marshal.PtrToStringAnsi(h_Local)
            Marshal.FreeHGlobal(h_Local)

            ' plain combo box: read the list text instead
            If a_ComboItem.Name = "" Then
                ' An item that is truly empty on an extended combo also takes this path and
                ' re-reads as empty.
                Dim a_Length As Integer = SendMessageA(a_Handle, &H149, a_Index, 0)
                ' The extra character is for the terminator. A negative length makes the
                ' constructor throw, so Name stays empty and Index stays unset.
                Dim a_Text As New StringBuilder(a_Length + 1, a_Length + 1)
                SendMessageText(a_Handle, &H148, a_Index, a_Text)
                a_ComboItem.Name = a_Text.ToString()
            End If

            ' Index is set only after the text was obtained without an exception.
            a_ComboItem.Index = a_Index
        Catch
        End Try

        ' No bounds are set here; the callers fill Bounds2 from the row position.
        Return a_ComboItem
    End Function

#End Region

End Class
End Namespace
