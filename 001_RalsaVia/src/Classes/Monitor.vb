' Identifies the control under a screen point in another application's window and records it in a
' WindowInformation. CaptureWindowInfo tries a fixed cascade of hit tests: menus, toolbars, list
' views, list boxes, trees, tabs and combo boxes. When none of them reports bounds, it falls back
' to the window's caption, a nearby label or its accessible object. Toolbar and list view items
' are read through a buffer allocated inside the target process, cached per process id in the
' shared Memory table and erased before each item. FillApplicationSpecific rewrites names and IDs
' for particular executables and window classes, and RaiseAlternativeCapture lets subscribers take
' over a capture.
Option Strict Off
Imports System.Runtime.InteropServices
Namespace Classes
Partial Public Class Monitor

#Region "Class Variables"
    ''' <summary>
    ''' Depth limit passed to every GetAccessibleIndex call here, including those inside
    ''' GetParentHierarchy, which uses its own separate maxLevel to bound recursion.
    ''' </summary>
    Private MaxDepth As Long
    Private ActiveWindow As WindowInformation
    ''' <summary>
    ''' Raised by RaiseAlternativeCapture; handlers report back through the ByRef handled, captured
    ''' and extra arguments.
    ''' </summary>
    Public Event AlternativeCapture As AlternativeCaptureEventHandler
#End Region

    ''' <summary>
    ''' Adjusts info in place for controls whose own names are unstable or meaningless, building an
    ''' ApplicationSpecificID from accessible indexes instead. Two independent Select blocks run,
    ''' first on the executable name and then on the window class, so both may apply to one window.
    ''' Any exception is logged when logging is on and then swallowed, which can leave info partly
    ''' updated.
    ''' </summary>
    Private Sub FillApplicationSpecific(ByRef info As WindowInformation, appName As String, windowClass As String, acc As Accessibility.IAccessible)
        Try
            Select Case appName.ToLower
                Case "tdwin32.exe" 'TestDrive Files and Folders are a special breed.
                    Dim number As Integer = -1
                    ' Applies to names starting with "un_" in any case, or to names
                    ' Integer.TryParse accepts, such as "42"; number only receives the parse
                    ' result.
                    If info.ControlName.ToLower.StartsWith("un_") OrElse Integer.TryParse(info.ControlName, number) Then
                        info.ControlWindowName = ""
                        ' The ID is a plain concatenation of up to three numbers, and each part is
                        ' appended only if its call succeeds. Example: ControlIndex 3, parent
                        ' index 1 and 0 children give "310"; if the parent lookup throws, the ID
                        ' is "30".
                        info.ApplicationSpecificID = info.ControlIndex.ToString
                        Try
                            info.ApplicationSpecificID &= GetAccessibleIndex(acc.accParent, MaxDepth).ToString
                        Catch ex As Exception

                        End Try
                        Try
                            info.ApplicationSpecificID &= acc.accChildCount.ToString
                        Catch ex As Exception

                        End Try
                        ' Combo boxes also lose their text, which leaves the ID as the only
                        ' identifier.
                        If info.Role = AccessibleRole.ComboBox Then
                            info.ControlText = ""
                        End If
                        ' With the name and window name cleared, ApplicationSpecificID and the
                        ' role are what tell these controls apart.
                        info.ControlName = ""
                    End If
                Case "winword.exe", "excel.exe" 'Microsoft Office Document Windows often have windows with numbers as names.
                    ' Setting -1 drops the window index from the record for these executables.
                    info.ControlWindowIndex = -1
                Case "pdfplus.exe"
            End Select
            ' Matched independently of the executable name above, against the lowercased class, so
            ' any casing of these class names hits these cases.
            Select Case windowClass.ToLower
                Case "avl_avview"
                    Try
                        'Always set the AppSpecificID to distinguish between tabbed docs.
                        info.ApplicationSpecificID = GetAccessibleIndex(acc, MaxDepth).ToString & GetAccessibleIndex(acc.accParent, MaxDepth).ToString
                        ' The grandparent's index is appended plus one, and only when both a
                        ' parent and a grandparent exist; otherwise the ID keeps just the
                        ' control's and parent's indexes. Example: indexes 2, 0 and 4 give "205".
                        Try
                            If Not acc.accParent Is Nothing Then
                                If Not acc.accParent.accParent Is Nothing Then
                                    info.ApplicationSpecificID &= (GetAccessibleIndex(acc.accParent.accParent, MaxDepth) + 1).ToString
                                End If
                            End If
                        Catch ex As Exception

                        End Try
                        'Hide the name.
                        info.ControlName = "Form Control (" & info.ApplicationSpecificID & ")"
                        ' Cuts anything after the last ".pdf", so "doc.pdf#page=3" becomes
                        ' "doc.pdf".
                        If info.URL.Contains(".pdf") Then
                            info.URL = info.URL.Substring(0, info.URL.LastIndexOf(".pdf") + 4)
                        End If
                    Catch ex As Exception
                    End Try
                ' Both class names are lowercased so they can match the lowercased windowClass.
                Case "MYOBDialogClass".ToLower, "MYOBChildClass".ToLower
                    Dim mousePoint As Point = Control.MousePosition
                    ' accFocus can yield Nothing, an IAccessible or an integer child id. The
                    ' indexed form below is tried only when the plain form returns Nothing, and
                    ' its failure is ignored.
                    Dim focused As Object = acc.accFocus
                    Dim childIndex As Integer = 0
                    If focused Is Nothing Then
                        Try
                            focused = acc.accFocus(childIndex)
                        Catch
                        End Try
                    End If
                    Dim children() As Object = Nothing
                    ' A focused IAccessible is the only candidate; otherwise every child of acc is
                    ' scanned.
                    If Not focused Is Nothing AndAlso TypeOf focused Is Accessibility.IAccessible Then
                        children = {focused}
                    Else
                        children = GetAccessibleChildren(acc)
                    End If
                    For Each child As Accessibility.IAccessible In children
                        ' Wraps the child so its name, description, role, index and screen bounds
                        ' can be read.
                        Dim childObject As New AccessibleObject(child, False, -1, False)
                        ' The first candidate wins if it contains the mouse pointer, is the
                        ' focused object, or sits at the position given by an integer focus id.
                        ' childIndex counts the candidates scanned so far, so an integer focus of
                        ' 2 matches the third child.
                        If childObject.Bounds.Contains(mousePoint) OrElse child Is focused OrElse (TypeOf focused Is Integer AndAlso CInt(focused) = childIndex) Then
                            info.ControlName = childObject.Name
                            info.ControlDescription = childObject.Description
                            info.ID = info.ControlName
                            info.Role = CInt(childObject.Role)
                            info.ControlIndex = childObject.Index
                            'If we have a name, we are a window-less accessibility object.
                            info.WindowMode = info.WindowMode AndAlso info.ControlName = Nothing
                            Exit For
                        End If
                        childIndex += 1
                    Next
            End Select
        Catch ex As Exception
            If Log IsNot Nothing AndAlso Log.On Then
                Log.Add("  ERROR: ApplicationSpecific: " & vbCrLf & ex.ToString & vbCrLf & vbCrLf)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns a string built from the indexes of a control and its parents, starting with the highest level parent.
    ''' </summary>
    ''' <param name="acc">The accessibility object to analyse.</param>
    ''' <returns>The full heriachy of parents.</returns>
    ''' <remarks></remarks>
    Private Function GetParentHierarchy(acc As Accessibility.IAccessible, maxLevel As Integer, Optional ByRef level As Integer = 0) As String
        ' Recursively prepends each ancestor's accessible index, so the top-most ancestor visited
        ' comes first. level is ByRef, so one counter is shared across the recursion and the
        ' caller's variable ends up holding the depth reached. Recursion stops at an object whose
        ' role is Window (which contributes ""), at a missing parent, or once level reaches
        ' maxLevel. Example with maxLevel 3: the object (index 2), its parent (0) and grandparent
        ' (4) give "402", and the great-grandparent is never visited.
        Try
            level += 1
            Try
                ' A failed role query is ignored and the object is treated as a non-window.
                If acc.accRole(Nothing) = AccessibleRole.Window Then Return ""
            Catch ex As Exception
            End Try
            Dim result As String = GetAccessibleIndex(acc, MaxDepth).ToString
            Dim parent As Accessibility.IAccessible = Nothing
            Try
                parent = acc.accParent
            Catch ex As Exception

            End Try
            If Not parent Is Nothing AndAlso level < maxLevel Then result = GetParentHierarchy(parent, maxLevel, level) & result
            Return result
        Catch ex As Exception
            If Log IsNot Nothing AndAlso Log.On Then
                Log.Add("  ERROR: GetParentHireachy: " & vbCrLf & ex.ToString & vbCrLf & vbCrLf)
            End If
            ' Any other failure is logged when logging is on and yields "" for this level, which
            ' the caller still prefixes to its own index.
            Return ""
        End Try
    End Function

#Region "Alternative Screen Capture"
    'Alternative Screen Capture uses code from TestDrive and allows for direct captures out of processes. Instead of relying on displays.


    Private Function RaiseAlternativeCapture(appName As String, windowName As String, controlName As String, ByRef captured As Boolean, ByRef extra As Boolean) As Boolean
        ' handled starts False, while the handlers see the caller's incoming captured and extra
        ' values.
        Dim handled As Boolean = False
        Dim capturedResult As Boolean = captured
        Dim extraResult As Boolean = extra
        RaiseEvent AlternativeCapture(appName, windowName, controlName, handled, capturedResult, extraResult)
        ' captured can only turn true here, because a handler reporting False never clears a true
        ' the caller passed in. extra, by contrast, takes whatever the handlers leave.
        captured = captured OrElse capturedResult
        extra = extraResult
        ' Reports handled, except for one executable name (trimmed, case-insensitive), for which
        ' it returns False even if a handler handled it. A Nothing appName counts as handled.
        Return handled AndAlso (appName Is Nothing OrElse appName.ToLower.Trim <> "baslink.exe")
    End Function

    ''' <summary>
    ''' Lets the parent window's class veto hit-test kinds in CaptureWindowInfo. The match is exact
    ''' and case-sensitive against the stored class. Any class not listed falls off the end and
    ''' returns the default False, so nothing is skipped.
    ''' </summary>
    Private Function ShouldSkipType(itemType As Type, windowClass As String) As Boolean
        'Use the window class to distinguish between related windows.
        Select Case windowClass
            Case "listview20wndclass"
                'The list view classes all get the same name.
                Return Not itemType Is GetType(ListInfo) 'Return true for all item types that are not list view items.
        End Select
    End Function

    ''' <summary>
    ''' Each hit test runs only if the previous one found nothing, detected by an empty Bounds2; the
    ''' first non-empty result supplies the name, role, bounds and index. A skipped test keeps its
    ''' freshly constructed, empty result, so skipping behaves like finding nothing. x and y are the
    ''' point tested, defaulting to 0,0, and windowClass comes from parentInfo and is "" without
    ''' one.
    ''' </summary>
    Private Function CaptureWindowInfo(hwnd As Integer, Optional x As Integer = 0, Optional y As Integer = 0, Optional parentInfo As WindowInformation = Nothing) As WindowInformation
        Dim info As New WindowInformation()
        Dim pt As New Point(x, y)
        ' Passed ByRef into GetMenuItemAtPoint, which may change it to MenuPopup.
        Dim role As AccessibleRole = AccessibleRole.MenuItem
        Dim windowClass As String = ""
        If parentInfo IsNot Nothing Then
            windowClass = parentInfo.ControlWindowName
        End If
        Dim menuItem As New MenuItemInfo2()
        If Not ShouldSkipType(GetType(MenuItemInfo2), windowClass) Then
            menuItem = GetMenuItemAtPoint(hwnd, pt, role)
        End If
        If menuItem.Bounds2 <> Rectangle.Empty Then
            If menuItem.Text2 IsNot Nothing Then
                info.ControlName = menuItem.Text2
            End If
            ' Menu hits keep the role set by GetMenuItemAtPoint.
            info.Role = CInt(role)
            info.Bounds = menuItem.Bounds2
            info.ControlIndex = menuItem.Index
        Else
            Dim toolbarItem As New ToolBarInfo()
            If Not ShouldSkipType(GetType(ToolBarInfo), windowClass) Then
                toolbarItem = FindToolbarButtonAtPoint(hwnd, pt)
            End If
            If toolbarItem.Bounds2 <> Rectangle.Empty Then
                info.ControlName = toolbarItem.Name
                info.Role = AccessibleRole.ToolBar
                info.Bounds = toolbarItem.Bounds2
                info.ControlIndex = toolbarItem.Index
            Else
                ' ListInfo is checked twice, once for list view items and once for list box items,
                ' so the list-view class veto in ShouldSkipType leaves both of these tests
                ' enabled.
                Dim listItem As New ListInfo()
                If Not ShouldSkipType(GetType(ListInfo), windowClass) Then
                    listItem = FindListItemAtPoint(hwnd, pt)
                End If
                If listItem.Bounds2 <> Rectangle.Empty Then
                    info.ControlName = listItem.Name
                    info.Role = AccessibleRole.ListItem
                    info.Bounds = listItem.Bounds2
                    info.ControlIndex = listItem.Index
                Else
                    listItem = New ListInfo()
                    If Not ShouldSkipType(GetType(ListInfo), windowClass) Then
                        listItem = FindListBoxItemAt(hwnd, pt)
                    End If
                    If listItem.Bounds2 <> Rectangle.Empty Then
                        info.ControlName = listItem.Name
                        info.Role = AccessibleRole.List
                        info.Bounds = listItem.Bounds2
                        info.ControlIndex = listItem.Index
                    Else
                        Dim treeItem As New OutlineItemInfo()
                        If Not ShouldSkipType(GetType(OutlineItemInfo), windowClass) Then
                            treeItem = FindTreeItemAt(hwnd, pt)
                        End If
                        If treeItem.Bounds2 <> Rectangle.Empty Then
                            info.ControlName = treeItem.Name
                            info.Role = AccessibleRole.OutlineItem
                            info.Bounds = treeItem.Bounds2
                            info.ControlIndex = treeItem.Index
                        Else
                            Dim tabItem As New PageTabInfo()
                            If Not ShouldSkipType(GetType(PageTabInfo), windowClass) Then
                                tabItem = FindTabItemAt(hwnd, pt)
                            End If
                            If tabItem.Bounds2 <> Rectangle.Empty Then
                                info.ControlName = tabItem.Name
                                info.Role = AccessibleRole.PageTab
                                info.Bounds = tabItem.Bounds2
                                info.ControlIndex = tabItem.Index
                            Else
                                Dim comboItem As New ComboBoxInfo()
                                If Not ShouldSkipType(GetType(ComboBoxInfo), windowClass) Then
                                    comboItem = FindComboItemAt(hwnd, pt)
                                End If
                                If comboItem.Bounds2 <> Rectangle.Empty Then
                                    info.ControlName = comboItem.Name
                                    info.Role = AccessibleRole.ComboBox
                                    info.Bounds = comboItem.Bounds2
                                    info.ControlIndex = comboItem.Index
                                Else
                                    ' Fallback when no item-level hit was found: the name comes
                                    ' from the caption, or from the accessible name when the
                                    ' caption is empty, plus the window index, bounds and class.
                                    info.ControlName = GetWindowCaption(hwnd)
                                    If info.ControlName = "" Then
                                        info.ControlName = GetAccessibleName(hwnd)
                                    End If
                                    info.ControlWindowIndex = GetWindowIndex(hwnd)
                                    info.Bounds = GetWindowRectangle(hwnd, False)
                                    info.ControlWindowName = GetWindowClassName(hwnd)
                                    ' The role is taken from the class name: "Button" anywhere
                                    ' gives PushButton, then "Edit" gives Text. Only other windows
                                    ' look for a label, and a found label replaces the name
                                    ' without setting a role; failing that, the accessible
                                    ' object's role is used if it can be read.
                                    If info.ControlWindowName.Contains("Button") Then
                                        info.Role = AccessibleRole.PushButton
                                    ElseIf info.ControlWindowName.Contains("Edit") Then
                                        info.Role = AccessibleRole.Text
                                    ElseIf GetLabelText(hwnd) <> "" Then
                                        info.ControlName = GetLabelText(hwnd)
                                    Else
                                        Try
                                            Dim accObject As AccessibleObject = GetAccessibleObject(hwnd)
                                            info.Role = CInt(accObject.Role)
                                        Catch
                                        End Try
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' Overwritten unconditionally after the cascade, so every result carries the hit window's
        ' class even when an item was found.
        info.ControlWindowName = GetWindowClassName(hwnd)
        info.hwnd = hwnd
        Return info
    End Function

    ''' <summary>
    ''' Builds a readable name for a control from a label window beside or above it. It first probes
    ''' 40 pixels left of the control at its vertical middle, then 2 pixels right of its left edge
    ''' and 6 pixels above its top. Example: bounds (100, 200, 80, 20) probe (60, 210), then (102,
    ''' 194). Returns "" for the class "combolbox", and when neither probe lands on a window whose
    ''' class contains "label".
    ''' </summary>
    Private Function GetLabelText(hwnd As Integer) As String
        Dim bounds As Rectangle = GetWindowRectangle(hwnd, False)
        Dim labelHwnd As Integer = 0
        Dim className As String, labelClass As String
        For offset As Integer = 0 To 100 Step 10
            labelHwnd = CInt(CType(WindowFromPointPhysical(bounds.X - 40, bounds.Y + CInt(bounds.Height / 2)), IntPtr))
            If GetWindowClassName(labelHwnd).ToLower.Contains("label") Then Exit For
        Next
        className = GetWindowClassName(hwnd)
        labelClass = GetWindowClassName(labelHwnd)
        If labelClass = Nothing OrElse Not labelClass.ToLower.Contains("label") Then
            labelHwnd = CInt(CType(WindowFromPointPhysical(bounds.X + 2, bounds.Y - 6), IntPtr))
            labelClass = GetWindowClassName(labelHwnd)
        End If
        If className.ToLower <> "combolbox" Then
            Dim text As String = GetWindowCaption(labelHwnd)
            ' Strips access-key ampersands, so "&Name" becomes "Name", unless the text holds a
            ' spaced " & ", in which case every ampersand is kept.
            If text.Contains("&") AndAlso Not text.Contains(" & ") Then
                text = text.Replace("&", "")
            End If
            If labelClass <> Nothing AndAlso labelClass.ToLower.Contains("label") Then
                ' A trailing "*" is removed before a trailing ":", so "Name:*" becomes "Name"; a
                ' single-character text is left as is.
                If text.EndsWith("*") AndAlso text.Length > 1 Then
                    text = text.Substring(0, text.Length - 1)
                End If
                If text.EndsWith(":") AndAlso text.Length > 1 Then
                    text = text.Substring(0, text.Length - 1)
                End If
                ' The suffix follows the control's class and is checked in this order, so a class
                ' containing both "combo" and "edit" gets " Drop-Down". Example: the label
                ' "Amount:" beside an edit class gives "Amount Field".
                If className.ToLower.Contains("combo") Then
                    text &= " Drop-Down"
                ElseIf className.ToLower.Contains("edit") Then
                    text &= " Field"
                ElseIf className.ToLower.Contains("check") Then
                    text &= " Check-Box"
                ElseIf className.ToLower.Contains("radio") Then
                    text &= " Radio-Button"
                End If
                Return text
            End If
        End If
        Return ""
    End Function

#Region "AltCapture Menu Related Functions"

    ''' <summary>
    ''' Uses the window's menu bar when it has one. Otherwise it uses the value the window returns
    ''' for the message sent below as the menu handle, and sets role to MenuPopup. role changes only
    ''' in that fallback, even when the fallback also yields 0; CaptureWindowInfo uses role only
    ''' when bounds were found.
    ''' </summary>
    Private Function GetMenuItemAtPoint(hwnd As Integer, pt As Point, Optional ByRef role As AccessibleRole = AccessibleRole.MenuItem) As MenuItemInfo2
        Dim result As New MenuItemInfo2()
        Dim menu As Integer = GetMenu(hwnd)
        If menu = 0 Then
            menu = SendMessageA(hwnd, &H1E1, 0, 0)
            role = AccessibleRole.MenuPopup
        End If
        If menu <> 0 Then
            result = HitTestMenuItem(hwnd, menu, pt)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Same menu lookup as GetMenuItemAtPoint, but by item position and without touching a role.
    ''' </summary>
    Private Function GetMenuItemByIndex(hwnd As Integer, index As Integer) As MenuItemInfo2
        Dim result As New MenuItemInfo2()
        Dim menu As Integer = GetMenu(hwnd)
        If menu = 0 Then
            menu = SendMessageA(hwnd, &H1E1, 0, 0)
        End If
        If menu <> 0 Then
            result = ReadMenuItem(hwnd, menu, index)
        End If
        Return result
    End Function

    Private Function HitTestMenuItem(hwnd As Integer, menu As Integer, pt As Point) As MenuItemInfo2
        Dim result As New MenuItemInfo2()
        If menu <> 0 Then
            ' MenuItemFromPoint returns -1 when no item is under the point, and ReadMenuItem turns
            ' that into an empty result.
            Dim index As Integer = MenuItemFromPoint(hwnd, menu, New POINTAPI(pt.X, pt.Y))
            result = ReadMenuItem(hwnd, menu, index)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Reads an item's text and screen bounds by position. An index of -1 returns an item whose
    ''' Bounds2 is Rectangle.Empty, which callers treat as no hit.
    ''' </summary>
    Private Function ReadMenuItem(hwnd As Integer, menu As Integer, index As Integer) As MenuItemInfo2
        Dim result As New MenuItemInfo2()
        If index <> -1 Then
            result = New MenuItemInfo2()
            Dim itemInfo As New MenuItemInfo()
            itemInfo.Size2 = Marshal.SizeOf(itemInfo)
            itemInfo.Mask = &H40
            ' The first call, made before TypeData has a buffer, is used for its TextLength. A
            ' buffer of that many spaces is then supplied, with the length raised by one for the
            ' terminator, and the second call fills it.
            GetMenuItemInfoA(menu, index, True, itemInfo)
            itemInfo.TypeData = New String(" "c, itemInfo.TextLength)
            itemInfo.TextLength += 1
            GetMenuItemInfoA(menu, index, True, itemInfo)
            If itemInfo.TypeData <> Nothing Then
                result.Text2 = itemInfo.TypeData.Trim
            End If
            Dim itemRect As New RECT()
            GetMenuItemRect(hwnd, menu, index, itemRect)
            ' The RECT edges become a position and a size: Left 10, Top 0, Right 60, Bottom 20
            ' give a 50 by 20 rectangle at (10, 0).
            result.Bounds2 = New Rectangle(itemRect.Left, itemRect.Top, itemRect.Right - itemRect.Left, itemRect.Bottom - itemRect.Top)
            result.Index = index
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns the first toolbar button whose bounds contain pt. It returns an empty ToolBarInfo
    ''' when there are no buttons, when the target process has no usable buffer, or when any call
    ''' throws. Buttons are read one at a time after erasing the shared buffer, and a button whose
    ''' erase fails is skipped.
    ''' </summary>
    Private Function FindToolbarButtonAtPoint(hwnd As Integer, pt As Point) As ToolBarInfo
        Dim result As New ToolBarInfo()
        Try
            Dim buttonCount As Integer = SendMessageA(hwnd, &H418, 0, 0)
            If buttonCount > 0 Then
                Dim processId As Integer = -1
                GetWindowThreadProcessId(hwnd, processId)
                ' One buffer per target process is cached in Memory and reused by every toolbar
                ' and list reader here. It is sized for a buffer structure, 1024 bytes of text and
                ' a RECT, and the first caller for a process decides that size.
                If Not Memory.ContainsKey(processId) Then Memory.Add(processId, New MemoryAllocation(processId, Marshal.SizeOf(GetType(ListItemBuffer)) + 1024 + Marshal.SizeOf(GetType(RECT))))
                Dim allocation As MemoryAllocation = Memory(processId)
                If allocation.OK Then
                    For i As Integer = 0 To buttonCount - 1
                        If allocation.Erase Then
                            Dim button As ToolBarInfo = ReadToolbarButton(hwnd, allocation, i)
                            If button.Bounds2.Contains(pt) Then
                                'We have a winner!
                                Return button
                            End If
                        End If
                    Next
                End If
            End If
        Catch
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Reads one button by position with the same cached buffer. It returns an empty ToolBarInfo if
    ''' the erase or buffer check fails or anything throws.
    ''' </summary>
    Private Function GetToolbarButton(hwnd As Integer, index As Integer) As ToolBarInfo
        Dim result As New ToolBarInfo()
        Try
            Dim processId As Integer = -1
            GetWindowThreadProcessId(hwnd, processId)
            If Not Memory.ContainsKey(processId) Then Memory.Add(processId, New MemoryAllocation(processId, Marshal.SizeOf(GetType(ListItemBuffer)) + 1024 + Marshal.SizeOf(GetType(RECT))))
            Dim allocation As MemoryAllocation = Memory(processId)
            If allocation.Erase AndAlso allocation.OK Then
                Return ReadToolbarButton(hwnd, allocation, index)
            End If
        Catch
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Lays the remote buffer out as the TBITEM followed by up to 1024 bytes of text, then reads a
    ''' RECT from address plus 1024 plus the TBITEM size. The target window fills these through the
    ''' messages below, and the results are copied back with ReadProcessMemory. On any failure,
    ''' whatever fields were set so far are returned.
    ''' </summary>
    Private Function ReadToolbarButton(hwnd As Integer, allocation As MemoryAllocation, index As Integer) As ToolBarInfo
        Dim button As New ToolBarInfo()
        Dim address As Integer = allocation.Memory
        Try
            'We are going to use shared memory in the window's process.
            'This skips the marshalling phase of the OS when windows messages are sent across process boundarys
            'Setup the structure with the name and command ID.
            Dim item As New TBITEM
            item.cbSize = Marshal.SizeOf(item)
            ' This text limit matches both the 1024 bytes reserved after the structure and the
            ' 1024-byte local copy below.
            item.cchText = 1024
            'Yes, some application have huge names.
            item.pszText = address + item.cbSize
            item.dwMask = &H80000022 'TBIF_BYINDEX Or TBIF_COMMAND Or TBIF_TEXT
            'Write the structure to the shared location.
            WriteProcessMemory(allocation.ProcessHandle, address, item, item.cbSize, 0)
            'We have passed it the location in shared memory of the record. 
            'BUT, do realize that that Record in the application's memory needs the name space in shared memory following it.
            SendMessageA(hwnd, &H441, index, address)
            'Now read that name from shared memory just after the record.
            Dim locstr As Integer = Marshal.AllocHGlobal(1024)
            ReadProcessMemory(allocation.ProcessHandle, item.pszText, locstr, 1024, 0)
            ' Read as ANSI text up to its first null.
            button.Name = Marshal.PtrToStringAnsi(locstr)
            Marshal.FreeHGlobal(locstr)
            'Now we write the position.
            address = allocation.Memory + 1024 + Marshal.SizeOf(GetType(TBITEM))
            SendMessageA(hwnd, &H41D, index, address)
            locstr = Marshal.AllocHGlobal(Marshal.SizeOf(GetType(RECT)))
            ReadProcessMemory(allocation.ProcessHandle, address, locstr, Marshal.SizeOf(GetType(RECT)), 0)
            Dim rect As RECT = Marshal.PtrToStructure(New IntPtr(locstr), GetType(RECT))
            Dim windowRect As Rectangle = GetWindowRectangle(hwnd, False)
            ' The button rectangle is shifted by the window's top-left corner. Example: a window
            ' at (300, 100) and a button RECT of 24, 2, 47, 24 give (324, 102, 23, 22).
            button.Bounds2 = New Rectangle(windowRect.X + rect.Left, windowRect.Top + rect.Top, rect.Right - rect.Left, rect.Bottom - rect.Top)
            button.Index = index
            ' Both local HGlobal blocks are freed on the normal path.
            Marshal.FreeHGlobal(locstr)
        Catch
        End Try
        Return button
    End Function


    ''' <summary>
    ''' Same scan as FindToolbarButtonAtPoint but over list items: the first item whose bounds
    ''' contain pt wins. Any failure yields an empty ListInfo, which CaptureWindowInfo treats as no
    ''' hit.
    ''' </summary>
    Private Function FindListItemAtPoint(hwnd As Integer, pt As Point) As ListInfo
        Dim result As New ListInfo()
        Try
            Dim itemCount As Integer = SendMessageA(hwnd, &H1004, 0, 0)
            If itemCount > 0 Then
                Dim processId As Integer = -1
                GetWindowThreadProcessId(hwnd, processId)
                If Not Memory.ContainsKey(processId) Then Memory.Add(processId, New MemoryAllocation(processId, Marshal.SizeOf(GetType(ListItemBuffer)) + 1024 + Marshal.SizeOf(GetType(RECT))))
                Dim allocation As MemoryAllocation = Memory(processId)
                If allocation.OK Then
                    For i As Integer = 0 To itemCount - 1
                        If allocation.Erase Then
                            Dim item As ListInfo = ReadListItem(hwnd, allocation, i)
                            If item.Bounds2.Contains(pt) Then
                                'We have a winner!
                                Return item
                            End If
                        End If
                    Next
                End If
            End If
        Catch
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Returns the first item whose Name equals text exactly, case-sensitive, or an empty ListInfo
    ''' when none match or a call throws. Unlike the point search, the shared buffer is checked
    ''' before the item count is read.
    ''' </summary>
    Private Function FindListItemByText(hwnd As Integer, text As String) As ListInfo
        Dim result As New ListInfo()
        Try
            Dim processId As Integer = -1
            GetWindowThreadProcessId(hwnd, processId)
            If Not Memory.ContainsKey(processId) Then Memory.Add(processId, New MemoryAllocation(processId, Marshal.SizeOf(GetType(ListInfo)) + 1024 + Marshal.SizeOf(GetType(RECT))))
            Dim allocation As MemoryAllocation = Memory(processId)
            If allocation.OK Then
                Dim itemCount As Integer = SendMessageA(hwnd, &H1004, 0, 0)
                For i As Integer = 0 To itemCount - 1
                    If allocation.Erase Then
                        Dim item As ListInfo = ReadListItem(hwnd, allocation, i)
                        If item.Name = text Then
                            'We have a winner!
                            Return item
                        End If
                    End If
                Next
            End If
        Catch
        End Try
        Return result
    End Function
#End Region

#End Region

End Class
End Namespace
