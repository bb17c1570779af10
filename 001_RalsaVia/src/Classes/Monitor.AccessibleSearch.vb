' Finds the screen rectangle of a recorded UI element by walking a live accessibility tree
' alongside a recorded chain of WindowInformation nodes linked through Parent and Child.
' GetRectFromObject queries the current object against the current recorded node and returns its
' bounds on a match. Otherwise it recurses into information built from the object, or into the
' object hit-tested at its corner, and moves the recorded node to its child, keeps it, or climbs
' to the target's parent. During the walk it writes shared fields: the match's window handle, the
' candidate with the shortest remaining recorded chain and its bounds, and whether a child search
' succeeded. It also reports visited objects to a callback while a crawl depth limit is non-zero.
' inspectWRole scores a live window against recorded nodes and falls back to native toolbar, menu,
' list, tree, tab and combo lookups to refresh that window's bounds.
Option Explicit On
Imports RalsaVia.Classes.Monitor
Namespace Classes
Partial Public Class Monitor

    ''' <summary>
    ''' Recorded node whose remaining Child chain was shortest when it was reached during descent;
    ''' it is set together with _bestDepth and _bestBounds.
    ''' </summary>
    Private _bestWindow As WindowInformation
    ''' <summary>
    ''' Remaining chain length of _bestWindow. A candidate is stored only when its chainLength is
    ''' strictly below this value, and chainLength is at least 1, so this must start above 1 for any
    ''' candidate to be kept.
    ''' </summary>
    Private _bestDepth As Integer
    ''' <summary>
    ''' Invoked with the accessible object, the current recorded node, the parent accessible and v,
    ''' and only while _crawlDepthLimit is non-zero.
    ''' </summary>
    Private _crawlCallback As CrawlEventHandler
    ''' <summary>
    ''' Window handle of the last match: the window under the match's top-left corner, or the window
    ''' returned with the object when that hit-test cannot be used.
    ''' </summary>
    Private _foundWindowHandle As Integer
    Private _useAlternateHandle As Boolean
    ''' <summary>
    ''' Two elements, in order: the candidate's bounds and its window handle.
    ''' </summary>
    Private _bestBounds As Object()
    ''' <summary>
    ''' Zero turns callbacks off. A positive value also keeps descent going while StackIndex is
    ''' below it, even when no other descend condition holds.
    ''' </summary>
    Private _crawlDepthLimit As Integer
    ''' <summary>
    ''' Cleared before each child search and set only when that search returns a non-empty
    ''' rectangle.
    ''' </summary>
    Private _foundInChildren As Boolean

    ''' <summary>
    ''' Matches object a against recorded node w2 while looking for target w, and returns the bounds
    ''' found, or an empty rectangle when this branch fails. On such a failure, an empty
    ''' FirstNonEmptyRect is filled with this call's first non-empty bounds. StackIndex is the
    ''' recursion depth and is restored after each nested call. When the first check finds no match,
    ''' a call without p always takes the descend branch.
    ''' </summary>
    Private Function GetRectFromObject(ByVal a As Object, ByVal w As WindowInformation, ByVal w2 As WindowInformation, ByRef StackIndex As Integer, ByRef FirstNonEmptyRect As Rectangle, Optional ByVal p As Accessibility.IAccessible = Nothing) As Rectangle
        If w.ControlName = "Italic" Then
        End If
        ' Log indent, one tab per ancestor of w2, built only when logging is on.
        Dim sp As String = ""
        Dim FirstRect As Rectangle = Nothing
        Try
            Dim obj As Object
            ' An ObjectWrapper is unwrapped to its id. obj is what gets tested as IAccessible and
            ' walked below, but GetAccInfoFromObject still receives the original a.
            If TypeOf a Is ObjectWrapper Then
                obj = CType(a, ObjectWrapper).id
            Else
                obj = a
            End If
            If Not Log Is Nothing AndAlso Log.On Then
                Dim tmp As WindowInformation = w2.Parent
                While Not tmp Is Nothing
                    sp &= vbTab
                    tmp = tmp.Parent
                End While
            End If
            Dim c As AccessibleObject = Nothing
            Dim wnd As IntPtr = CType(-1, IntPtr)
            ' Below, v = 0 with non-empty bounds counts as a match and v = 1 forces descent.
            ' FirstRect keeps the bounds from this first query, and a match returns it.
            Dim v As Integer = GetAccInfoFromObject(a, w, w2, p, c, wnd, -1, sp)
            If Not c Is Nothing Then
                FirstRect = c.Bounds
            End If
            If w Is w2.Child AndAlso w.Role = AccessibleRole.MenuItem Then
                ' Special handling applies only when w is the direct child of w2 and is a menu
                ' item. For pdfplus.exe the recorded size is kept and shifted by the
                ' recorded offset from the parent. Example: w at (120,40) and parent at (100,30)
                ' move FirstRect by (20,10).
                If v <> 1 AndAlso (w2.Parent Is Nothing OrElse c.Bounds.Size <> w2.Parent.Bounds.Size) Then
                    'do nothing
                ElseIf c.Bounds.Size <> Nothing AndAlso w.ProccessName <> Nothing AndAlso w.ProccessName.ToLower = "pdfplus.exe" Then
                    ' Setting v = 0 makes the first loop pass take the match branch, which returns
                    ' FirstRect with the adjusted size and offset.
                    v = 0
                    FirstRect.Size = w.Bounds.Size
                    If Not w2.Parent Is Nothing AndAlso c.Bounds.Size = w2.Parent.Bounds.Size Then
                        FirstRect.Offset(w.Bounds.X - w2.Parent.Bounds.X, w.Bounds.Y - w2.Parent.Bounds.Y)
                    Else
                        ' When no grandparent has the same size, the offset is taken from w's own
                        ' recorded parent instead.
                        FirstRect.Offset(w.Bounds.X - w.Parent.Bounds.X, w.Bounds.Y - w.Parent.Bounds.Y)
                    End If
                End If
            End If
            If Not Log Is Nothing AndAlso Log.On Then Log.Add(sp & "  **** GetRectFromObject: v=" & v.ToString & vbCrLf, 1)
            ' Three shapes always descend: an object whose string role starts with "browser" under
            ' a recorded window, a chrome.exe "web contents" object under a recorded window, and
            ' an object whose parent accessible is named "web contents" while w2 has a
            ' grandparent.
            Dim isBrowserRole As Boolean = (TypeOf c.Role Is String AndAlso c.Role.ToString.ToLower.StartsWith("browser") AndAlso w2.Role = AccessibleRole.Window)
            Dim isChromeWebContents As Boolean = (w.ProccessName <> Nothing AndAlso w.ProccessName.ToLower = "chrome.exe" AndAlso c.Name <> Nothing AndAlso c.Name.ToString.ToLower.StartsWith("web contents") AndAlso w2.Role = AccessibleRole.Window)
            Dim isInChromeWebContents As Boolean = (w.ProccessName <> Nothing AndAlso w.ProccessName.ToLower = "chrome.exe" AndAlso Not p Is Nothing AndAlso p.accName(0) <> Nothing AndAlso p.accName(0).ToLower.StartsWith("web contents") AndAlso Not w2.Parent Is Nothing AndAlso Not w2.Parent.Parent Is Nothing)
            ' Matching continues from w2's recorded parent, and v = 1 forces descent on the first
            ' pass.
            If isInChromeWebContents Then
                w2 = w2.Parent
                v = 1
            End If
            ' At most ten passes. A pass repeats only through the last branch, which climbs to w's
            ' parent with v = 1. The next pass then enters the descend branch, which always
            ' returns or leaves, so in practice no more than two passes run.
            Dim cnt As Integer = 0
            Do
                If v = 0 AndAlso c.Bounds.Size <> Size.Empty Then
                    If _crawlDepthLimit <> 0 Then
                        Dim handler As CrawlEventHandler = _crawlCallback
                        If Not handler Is Nothing Then handler.Invoke(c, w2, p, v)
                    End If
                    ' Take the window under the top-left corner of the match. If that point hits
                    ' this process, no window at all or a window of another process than wnd's,
                    ' the window reported with the object is used instead.
                    _foundWindowHandle = CType(WindowFromPointPhysical(c.Bounds.X, c.Bounds.Y), Integer)
                    ' The hit window is kept only when it is non-zero, does not belong to this
                    ' process, and shares the process of wnd.
                    If GetWindowProcessId(_foundWindowHandle) = Process.GetCurrentProcess.Id OrElse _foundWindowHandle = 0 OrElse GetWindowProcessId(_foundWindowHandle) <> GetWindowProcessId(CType(wnd, Integer)) Then
                        _foundWindowHandle = CType(wnd, Integer)
                    End If
                    Return FirstRect
                ElseIf v = 1 OrElse p Is Nothing OrElse isBrowserRole OrElse isChromeWebContents OrElse isInChromeWebContents OrElse TypeOf c.Role Is Integer AndAlso r1_under_r2(CInt(c.Role), w2.Role, w, w2) OrElse (_crawlDepthLimit > 0 AndAlso StackIndex < _crawlDepthLimit) Then
                    If Not Log Is Nothing AndAlso Log.On Then Log.Add(sp & "  **** GetRectFromObject: v=1 or p or ff1 or ccfr", 1)
                    If TypeOf obj Is Accessibility.IAccessible Then
                        If _crawlDepthLimit <> 0 Then
                            Dim handler As CrawlEventHandler = _crawlCallback
                            If Not handler Is Nothing Then handler.Invoke(c, w2, p, v)
                        End If
                        If Not Log Is Nothing AndAlso Log.On Then Log.Add(sp & "  **** GetRectFromObject: c is ACC", 1)
                        ' oo, built from obj, is what gets searched one level down. w3 is the
                        ' recorded node it is matched against: normally w2's child, and none once
                        ' w2 is the target itself.
                        Dim oo As Object() = GetAllInfoFromObject(CType(obj, Accessibility.IAccessible))
                        Dim w3 As WindowInformation = w2.Child
                        If w2 Is w Then
                            w3 = Nothing
                        End If
                        ' Read as (Firefox pane or property page under a recorded window) OR no
                        ' next node. Either way, the next level is matched against w2 again.
                        If w.ProccessName.ToLower = "firefox.exe" AndAlso w2.Role = AccessibleRole.Window AndAlso TypeOf c.Role Is Integer AndAlso (c.Role = AccessibleRole.Pane OrElse c.Role = AccessibleRole.PropertyPage) OrElse w3 Is Nothing Then
                            w3 = w2
                        ElseIf w2.Role = AccessibleRole.Window Then
                            ' For a recorded window, a1 is looked up in oo for w and w2. If the
                            ' next node's role does not accept c's role and the process name is
                            ' not exactly "chrome.exe", a1 is searched against w2 itself, and any
                            ' error there yields FirstRect.
                            Dim a1 As Object = GetAllInfoFromObject(oo, w, w2)
                            If Not a1 Is Nothing AndAlso Not IsRoleCompatible(w3.Role, CInt(c.Role)) AndAlso w.ProccessName <> "chrome.exe" Then
                                Try
                                    Return GetRectFromObject(a1, w, w2, StackIndex, FirstNonEmptyRect, CType(obj, Accessibility.IAccessible))
                                Catch ex As Exception
                                    Return FirstRect
                                End Try
                            End If
                        ElseIf w2.Role = AccessibleRole.MenuItem AndAlso p Is Nothing AndAlso Not w3.Child Is Nothing AndAlso w3.Child.Role = AccessibleRole.Client Then
                            w3 = w3.Child
                        End If
                        ' Read as (link under a recorded text, with a parent) OR no next node OR
                        ' (v = -1 on a recorded list or push button). Each case keeps matching
                        ' against w2.
                        If Not p Is Nothing AndAlso w2.Role = AccessibleRole.Text AndAlso TypeOf c.Role Is Integer AndAlso c.Role = AccessibleRole.Link OrElse (w3 Is Nothing OrElse v = -1 AndAlso (w2.Role = AccessibleRole.List OrElse w2.Role = AccessibleRole.PushButton)) Then
                            w3 = w2
                        End If
                        Dim chainNode As WindowInformation = w2
                        Dim chainLength As Integer = 1
                        ' Measure how far w2 is from the end of the recorded chain: chainLength
                        ' starts at 1 and gains one per Child step, so w2 -> A -> B ends at 4. The
                        ' walk stops once chainLength reaches _bestDepth, so only a strictly
                        ' shorter chain replaces the stored best candidate.
                        While Not chainNode Is Nothing AndAlso chainLength < _bestDepth
                            ' A node that is its own child would loop forever, so the walk stops
                            ' there without counting it.
                            If chainNode Is chainNode.Child Then
                                chainNode = Nothing
                            Else
                                chainNode = chainNode.Child
                                chainLength = chainLength + 1
                            End If
                        End While
                        If chainLength < _bestDepth Then
                            _bestWindow = w2
                            _bestDepth = chainLength
                            _bestBounds = New Object() {c.Bounds, wnd}
                        End If
                        If Not Log Is Nothing AndAlso Log.On Then
                            sp &= vbTab
                            If Not Log Is Nothing AndAlso Log.On Then Log.Add(sp & "  **** GetRectFromObject: _w2.ProccessName = " & w3.ProccessName, 1)
                            If Not Log Is Nothing AndAlso Log.On Then Log.Add(sp & "  **** GetRectFromObject: _w2.ProccessDescription = " & w3.ProccessDescription, 1)
                            If Not Log Is Nothing AndAlso Log.On Then Log.Add(sp & "  **** GetRectFromObject: _w2.ControlText = " & w3.ControlText, 1)
                            If Not Log Is Nothing AndAlso Log.On Then Log.Add(sp & "  **** GetRectFromObject: _w2.ControlName = " & w3.ControlName, 1)
                            If Not Log Is Nothing AndAlso Log.On Then Log.Add(sp & "  **** GetRectFromObject: _w2.ControlRole= " & w3.ControlName, 1)
                            If Not Log Is Nothing AndAlso Log.On Then Log.Add(sp & "  **** GetRectFromObject: _w2.ControlDescription = " & w3.ControlDescription, 1)
                            If Not Log Is Nothing AndAlso Log.On Then Log.Add(sp & "  **** GetRectFromObject: _w2.ControlWindowName = " & w3.ControlWindowName & vbCrLf, 1)
                        End If
                        ' StackIndex is raised for the nested search and restored afterwards, so
                        ' later branches at this level see their own depth.
                        Dim idx As Integer = StackIndex
                        StackIndex += 1
                        Dim ret2 As Rectangle = GetRectFromObject(oo, w, w3, StackIndex, FirstNonEmptyRect, CType(obj, Accessibility.IAccessible))
                        StackIndex = idx
                        _foundInChildren = False
                        ' A non-empty result from the children wins outright.
                        If ret2 <> Nothing Then
                            _foundInChildren = True 'leave it!
                            Return ret2
                        ElseIf v = 1 AndAlso (w2 Is w OrElse w2 Is w.Parent) Then
                            If w.AccessibleRole = AccessibleRole.Text AndAlso w.Parent.AccessibleRole = AccessibleRole.Link AndAlso w.Parent.ControlName <> Nothing AndAlso w.ControlName <> Nothing AndAlso w.Parent.ControlName.Trim.Contains(w.ControlName.Trim) Then
                                _foundWindowHandle = CType(WindowFromPointPhysical(c.Bounds.X, c.Bounds.Y), Integer)
                                If GetWindowProcessId(_foundWindowHandle) = Process.GetCurrentProcess.Id OrElse _foundWindowHandle = 0 OrElse GetWindowProcessId(_foundWindowHandle) <> GetWindowProcessId(CType(wnd, Integer)) Then
                                    _foundWindowHandle = CType(wnd, Integer)
                                End If
                                Return FirstRect
                            End If
                        End If
                        ' And binds tighter than Or, so a list always takes this branch, and v = 1
                        ' takes it unless w2 is a dialog.
                        If v = 1 AndAlso w2.Role <> AccessibleRole.Dialog OrElse w2.Role = AccessibleRole.List Then
                            If Not Log Is Nothing AndAlso Log.On Then Log.Add(sp & "  **** GetRectFromObject: v = 1 and w2 != 18 or w2 != 33", 1)
                            ' Hit-tests c's top-left corner for the accessible object there,
                            ' falling back to a point query on the window under that corner. That
                            ' object is then searched against w3.
                            Dim pc As Accessibility.IAccessible = Nothing
                            Dim vc As Object = Nothing
                            AccessibleObjectFromPoint(c.Bounds.X, c.Bounds.Y, pc, vc)
                            If pc Is Nothing Then
                                Dim wnd3 As IntPtr = WindowFromPointPhysical(c.Bounds.X, c.Bounds.Y)
                                Dim isChild As Boolean = False
                                pc = GetAccPointFromHandle(wnd3, c.Bounds.X, c.Bounds.Y, vc, isChild)
                            End If
                            If pc Is Nothing Then GoTo skip1
                            oo = GetAllInfoFromObject(pc)
                            Dim ret4 As Rectangle = GetRectFromObject(oo, w, w3, StackIndex, FirstNonEmptyRect, pc)
                            If ret4 <> Nothing Then
                                Return ret4
                            End If
                        ElseIf p Is Nothing OrElse w2.Role = AccessibleRole.Dialog Then
                            If Not Log Is Nothing AndAlso Log.On Then Log.Add(sp & "  **** GetRectFromObject: p Is Nothing or w2 = 18", 1)
                            w3 = w3.Child
                            If w3 Is Nothing Then GoTo skip1
                            Dim ret3 As Rectangle = GetRectFromObject(oo, w, w3, StackIndex, FirstNonEmptyRect, CType(obj, Accessibility.IAccessible))
                            If ret3 <> Nothing Then
                                Return ret3
                            End If
                        ElseIf w2.Role = AccessibleRole.PropertyPage Then
                            If Not Log Is Nothing AndAlso Log.On Then Log.Add(sp & "  **** GetRectFromObject: w2 = 38", 1)
                            ' For a recorded property page, the object found in oo for w and w2 is
                            ' searched against w2 again. If none is found, the search leaves.
                            Dim a1 As Object = GetAllInfoFromObject(oo, w, w2)
                            If a1 Is Nothing Then GoTo skip1
                            Return GetRectFromObject(a1, w, w2, StackIndex, FirstNonEmptyRect, CType(obj, Accessibility.IAccessible))
                        End If
                    End If
                    ' Every descend path that has not returned ends here with an empty result.
                    GoTo skip1
                ElseIf (c.Role = AccessibleRole.ToolBar OrElse c.Role = AccessibleRole.Dialog) AndAlso Not w2.Child Is Nothing AndAlso GetAccInfoFromObject(a, w, w2.Child, p, c, wnd, -1, "") = 1 Then
                    If Not Log Is Nothing AndAlso Log.On Then Log.Add(sp & "  **** GetRectFromObject: a = 22 or a =18 or getafrowi = 1", 1)
                    Dim ret4 As Rectangle = GetRectFromObject(obj, w, w2.Child, StackIndex, FirstNonEmptyRect, p)
                    If ret4 <> Nothing Then
                        Return ret4
                    End If
                    GoTo skip1
                ElseIf c.Role = AccessibleRole.ToolBar AndAlso w Is w2 Then
                    ' When the target itself is the toolbar, the object is queried again with 1 in
                    ' place of -1, and on a match its bounds are returned directly. Here only a
                    ' hit on this process or on no window falls back to wnd; the two processes are
                    ' not compared.
                    FirstRect = c.Bounds
                    v = GetAccInfoFromObject(a, w, w2, p, c, wnd, 1, "")
                    If v = 0 AndAlso c.Bounds.Size <> Size.Empty Then
                        If Not Log Is Nothing AndAlso Log.On Then Log.Add(sp & "  **** GetRectFromObject: a = 22 and w is w2", 1)
                        _foundWindowHandle = CType(WindowFromPointPhysical(c.Bounds.X, c.Bounds.Y), Integer)
                        If GetWindowProcessId(_foundWindowHandle) = Process.GetCurrentProcess.Id OrElse _foundWindowHandle = 0 Then
                            _foundWindowHandle = CType(wnd, Integer)
                        End If
                        Return c.Bounds
                    End If
                    GoTo skip1
                Else
                    Dim isChild2 As Boolean = False
                    Dim isUac As Boolean = False
                    ' If RaiseAlternativeCapture accepts the process by name, description and
                    ' ProcBits of wnd, GetAccInfoFromObject(wnd, 0) is called and the search
                    ' stops.
                    If RaiseAlternativeCapture(w.ProccessName, w.ProccessDescription, ProcBits(CType(wnd, Integer)), isChild2, isUac) Then
                        If Not Log Is Nothing AndAlso Log.On Then Log.Add(sp & "  **** GetRectFromObject: UAC = TRUE", 1)
                        GetAccInfoFromObject(wnd, 0)
                        GoTo skip1
                    End If
                    ' The search climbs only when w is neither w2 nor w2's child and w's parent
                    ' answers 1. The next pass then descends from w.Parent with v = 1.
                    If w Is w2 OrElse w Is w2.Child OrElse GetAccInfoFromObject(a, w, w.Parent, p, c, wnd, -1, sp) <> 1 Then
                        GoTo skip1
                    End If
                    v = 1
                    w2 = w.Parent
                End If
                cnt = cnt + 1
            Loop While cnt < 10
            ' Ten passes without a result return FirstRect.
            Return FirstRect
skip1:
        Catch ex As Exception
            ' Stops in the debugger only when one is attached; otherwise the error is logged and
            ' handled below.
            If Debugger.IsAttached Then Debugger.Break()
            If Not Log Is Nothing AndAlso Log.On Then Log.Add(sp & "  **** GetRectFromObject: ERROR:" & ex.ToString)
            ' Any exception returns the bounds from the first query, which may be empty.
            Return FirstRect
        End Try
        ' Reached through skip1. The first non-empty bounds seen are kept for the caller, but the
        ' call itself reports failure with an empty rectangle.
        If FirstNonEmptyRect = Nothing AndAlso FirstRect <> Nothing Then FirstNonEmptyRect = FirstRect
        Return Nothing
    End Function

    ''' <summary>
    ''' A dialog or push button accepts any child role, a combo box accepts a dialog, and a window
    ''' accepts a window.
    ''' </summary>
    Private Function IsRoleCompatible(ByVal r1 As Integer, ByVal r2 As Integer) As Boolean
        ' Order matters: the caller passes the recorded role first and the live role second. So
        ' (ComboBox, Dialog) and (Window, Window) pass, while (Window, Dialog) and (List, List) do
        ' not.
        If r1 = AccessibleRole.Dialog OrElse r1 = AccessibleRole.PushButton OrElse (r1 = AccessibleRole.ComboBox AndAlso r2 = AccessibleRole.Dialog) OrElse (r1 = AccessibleRole.Window AndAlso r2 = AccessibleRole.Window) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Compares live window w1 with recorded nodes w2 and w3. It returns 0 for a match with w2, 1
    ''' for a match with w3, and -1 for no match or a missing w1. w2 goes through Equals only when
    ''' it is the same node as w3. Otherwise the native item lookups keyed by w2's role can still
    ''' give 0, after overwriting w1.Bounds with the item's bounds.
    ''' </summary>
    Private Function inspectWRole(ByVal w1 As WindowInformation, ByVal w2 As WindowInformation, ByVal w3 As WindowInformation) As Integer
        If w1 Is Nothing Then
            Return -1
        Else
            Dim score As Integer
            If w2 Is w3 AndAlso Not w2 Is Nothing Then
                score = 0
                ' Since And binds tighter than OrElse, the fifth flag is set either when both
                ' ControlWindowName values are "ComboBox" or when w1 has no parent window. The
                ' sixth flag is set for the no-parent case only.
                If w2.Equals(w1, score, False, -1, w1.ControlWindowName = w2.ControlWindowName AndAlso w2.ControlWindowName = "ComboBox" OrElse GetParent(CType(w1.hwnd, IntPtr)) = IntPtr.Zero, GetParent(CType(w1.hwnd, IntPtr)) = IntPtr.Zero) Then
                    Return 0
                End If
            End If
            If Not w3 Is Nothing Then
                score = 0
                If w3.Equals(w1, score, False, -1, GetParent(CType(w1.hwnd, IntPtr)) = IntPtr.Zero, GetParent(CType(w1.hwnd, IntPtr)) = IntPtr.Zero) Then
                    Return 1
                End If
            End If
            ' These lookups run on w1's handle, so a result of 0 here also changes w1.Bounds for
            ' the caller.
            If Not w2 Is Nothing AndAlso Not w1 Is Nothing Then
                If w2.AccessibleRole = AccessibleRole.ToolBar Then
                    ' A toolbar button is found by w2's index and must also carry w2's name.
                    Dim button As ToolBarInfo = GetToolbarButton(w1.hwnd, w2.ControlIndex)
                    If button.Name = w2.ControlName AndAlso button.Bounds2 <> Nothing Then
                        w1.Bounds = button.Bounds2
                        Return 0
                    End If
                ElseIf w2.AccessibleRole = AccessibleRole.MenuItem Then
                    ' A menu item is accepted on index and non-empty bounds alone, with no name
                    ' check.
                    Dim item As MenuItemInfo2 = GetMenuItemByIndex(w1.hwnd, w2.ControlIndex)
                    If item.Bounds2 <> Nothing Then
                        w1.Bounds = item.Bounds2
                        Return 0
                    End If
                ElseIf w2.AccessibleRole = AccessibleRole.MenuPopup Then
                    Dim item As MenuItemInfo2 = GetMenuItemByIndex(w1.hwnd, w2.ControlIndex)
                    GetWindowRectangle(w1.hwnd, False)
                    ' A menu popup item is found by index but must also have Text2 equal to w2's
                    ' name.
                    If item.Text2 = w2.ControlName AndAlso item.Bounds2 <> Nothing Then
                        w1.Bounds = item.Bounds2
                        Return 0
                    End If
                ElseIf w2.AccessibleRole = AccessibleRole.ListItem Then
                    ' List items, list boxes, tree items, tabs and combo items are found by w2's
                    ' name, then checked again for that name and non-empty bounds.
                    Dim item As ListInfo = FindListItemByText(w1.hwnd, w2.ControlName)
                    GetWindowRectangle(w1.hwnd, False)
                    If item.Name = w2.ControlName AndAlso item.Bounds2 <> Nothing Then
                        w1.Bounds = item.Bounds2
                        Return 0
                    End If
                ElseIf w2.AccessibleRole = AccessibleRole.List Then
                    Dim item As ListInfo = FindListBoxItemByText(w1.hwnd, w2.ControlName)
                    GetWindowRectangle(w1.hwnd, False)
                    If item.Name = w2.ControlName AndAlso item.Bounds2 <> Nothing Then
                        w1.Bounds = item.Bounds2
                        Return 0
                    End If
                ElseIf w2.AccessibleRole = AccessibleRole.OutlineItem Then
                    Dim item As OutlineItemInfo = FindTreeItemByText(w1.hwnd, w2.ControlName)
                    GetWindowRectangle(w1.hwnd, False)
                    If item.Name = w2.ControlName AndAlso item.Bounds2 <> Nothing Then
                        w1.Bounds = item.Bounds2
                        Return 0
                    End If
                ElseIf w2.AccessibleRole = AccessibleRole.PageTab Then
                    Dim item As PageTabInfo = FindTabItemByText(w1.hwnd, w2.ControlName)
                    GetWindowRectangle(w1.hwnd, False)
                    If item.Name = w2.ControlName AndAlso item.Bounds2 <> Nothing Then
                        w1.Bounds = item.Bounds2
                        Return 0
                    End If
                ElseIf w2.AccessibleRole = AccessibleRole.ComboBox Then
                    Dim item As ComboBoxInfo = FindComboItemByText(w1.hwnd, w2.ControlName)
                    GetWindowRectangle(w1.hwnd, False)
                    If item.Name = w2.ControlName AndAlso item.Bounds2 <> Nothing Then
                        w1.Bounds = item.Bounds2
                        Return 0
                    End If
                End If
            End If
            ' Reached when no Equals check or lookup matched.
            Return -1
        End If
    End Function
End Class
End Namespace
