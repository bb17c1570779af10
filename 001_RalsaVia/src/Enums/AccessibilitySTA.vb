' Win32 numeric constants are gathered here into three Integer enums, so calls into native window
' APIs can pass named values instead of literals. Accessible holds the standard OBJID object
' identifiers, which are zero and negative, beside a run of short-named positive codes.
' WindowsMessages holds message numbers plus a few argument values for related calls. WindowsStyle
' holds basic and extended window style bits together with the GetWindowLong style index. Many
' members share a value, so converting a number back to a member name may yield any of its
' aliases.
Namespace Enums
    ''' <summary>
    ''' The OBJID members are the standard values passed as the object-id argument of accessibility
    ''' calls such as AccessibleObjectFromWindow, or carried in the lParam of WM_GETOBJECT.
    ''' </summary>
    Public Enum Accessible

        ''' <summary>
        ''' OBJID_WINDOW is zero, the enum default, so an unset Accessible variable names the window
        ''' object itself.
        ''' </summary>
        OBJID_WINDOW = 0
        OBJID_SYSMENU = -1
        OBJID_TITLEBAR = -2
        OBJID_MENU = -3
        ''' <summary>
        ''' OBJID_CLIENT (-4) selects the client area, as opposed to the whole window that
        ''' OBJID_WINDOW (0) denotes.
        ''' </summary>
        OBJID_CLIENT = -4
        OBJID_VSCROLL = -5
        OBJID_HSCROLL = -6
        OBJID_SIZEGRIP = -7
        OBJID_CARET = -8
        OBJID_CURSOR = -9
        OBJID_ALERT = -10
        OBJID_SOUND = -11
        OBJID_QUERYCLASSNAMEIDX = -12
        ''' <summary>
        ''' The negative run skips -13 to -15, so -16 is the next defined id and numbers in that gap
        ''' have no member name here.
        ''' </summary>
        OBJID_NATIVEOM = -16
        ''' <summary>
        ''' The short-named members are positive and not in numeric order; ObjID_UK shares 0 with
        ''' OBJID_WINDOW, so a stored 0 may read back as either name.
        ''' </summary>
        ObjID_DM = 3

        ObjID_SV = 5
        ObjID_CT = 4
        ObjID_UK = 0
        ObjID_DL = 8
        ObjID_MR = 6
        ObjID_RR = 9
        ObjID_EP = 2
        ''' <summary>
        ''' ObjID_ADDIN (47) and ObjID_EXT (48) are the two largest values; across the short-named
        ''' run only 7, 25 and 43 between 0 and 48 have no member.
        ''' </summary>
        ObjID_ADDIN = 47
        ObjID_MA = 11
        ObjID_PF = 10
        ObjID_GW = 12
        ObjID_MGW = 13
        ObjID_DXAREQ = 14
        ObjID_DXASV = 15
        ObjID_DXACONN = 16
        ObjID_ISC = 17
        ObjID_LNKRAS = 18
        ObjID_LNKTCP = 19
        ObjID_LNKTP4 = 20
        ObjID_LNKX25 = 21
        ObjID_DRC = 22
        ObjID_MTA = 23
        ObjID_DSA = 24
        ObjID_STKTCP = 31
        ObjID_MDB = 26
        ObjID_MSV = 34
        ObjID_MLK = 35
        ObjID_SAA = 29
        ObjID_LDXA = 28
        ObjID_ATP = 36
        ObjID_STKRAS = 30
        ObjID_PMDB = 27
        ObjID_Schema = 39
        ObjID_SchemaAttr = 40
        ObjID_SchemaObj = 41
        ObjID_SMTA = 46
        ObjID_SDSA = 44
        ObjID_ENC = 42
        ObjID_SMDB = 45
        ''' <summary>
        ''' ObjID_DSFirst is 1 yet sits between entries valued 45 and 32, so position in the source
        ''' says nothing about numeric order.
        ''' </summary>
        ObjID_DSFirst = 1
        ObjID_STKTP4 = 32
        ObjID_STKX25 = 33
        ObjID_ATL = 37
        ObjID_DTL = 38
        ObjID_EXT = 48
    End Enum
    ''' <summary>
    ''' Message numbers for SendMessage, PostMessage or a WndProc override; numbers from WM_USER
    ''' (&amp;H400) upward are defined per window class, which is why several groups below reuse the
    ''' same values.
    ''' </summary>
    Public Enum WindowsMessages
        ''' <summary>
        ''' WM_NULL is zero and is also the enum default; ICON_SMALL at the end of this enum shares
        ''' the value.
        ''' </summary>
        WM_NULL = &H0
        WM_CREATE = &H1
        WM_DESTROY = &H2
        WM_MOVE = &H3
        WM_SIZE = &H5
        WM_SETFOCUS = &H7
        WM_KILLFOCUS = &H8
        WM_SETREDRAW = &HB
        WM_SETTEXT = &HC
        WM_GETTEXT = &HD
        WM_GETTEXTLENGTH = &HE
        WM_PAINT = &HF
        WM_CLOSE = &H10
        WM_QUERYENDSESSION = &H11
        WM_QUERYOPEN = &H13
        WM_ERASEBKGND = &H14
        WM_SYSCOLORCHANGE = &H15
        WM_ENDSESSION = &H16
        WM_SHOWWINDOW = &H18
        WM_WININICHANGE = &H1A
        ''' <summary>
        ''' WM_SETTINGCHANGE and WM_WININICHANGE are both &amp;H1A, so Enum.GetName or ToString on
        ''' 26 may return either name.
        ''' </summary>
        WM_SETTINGCHANGE = WM_WININICHANGE
        WM_DEVMODECHANGE = &H1B
        WM_ACTIVATEAPP = &H1C
        WM_FONTCHANGE = &H1D
        WM_TIMECHANGE = &H1E
        WM_CANCELMODE = &H1F
        WM_SETCURSOR = &H20
        WM_MOUSEACTIVATE = &H21
        WM_CHILDACTIVATE = &H22
        WM_QUEUESYNC = &H23
        WM_PAINTICON = &H26
        WM_NEXTDLGCTL = &H28
        WM_SPOOLERSTATUS = &H2A
        WM_DRAWITEM = &H2B
        WM_MEASUREITEM = &H2C
        WM_VKEYTOITEM = &H2E
        WM_GETFONT = &H31
        WM_SETHOTKEY = &H32
        WM_GETHOTKEY = &H33
        WM_QUERYDRAGICON = &H37
        WM_COMPAREITEM = &H39
        WM_GETOBJECT = &H3D
        WM_OTHERWINDOWDESTROYED = &H43
        WM_COMMNOTIFY = &H44
        WM_WINDOWPOSCHANGING = &H46
        WM_WINDOWPOSCHANGED = &H47
        WM_POWER = &H48
        WM_COPYDATA = &H4A
        WM_NOTIFY = &H4E
        WM_INPUTLANGCHANGEREQUEST = &H50
        WM_INPUTLANGCHANGE = &H51
        WM_TCARD = &H52
        WM_USERCHANGED = &H54
        WM_NOTIFYFORMAT = &H55
        WM_CONTEXTMENU = &H7B
        WM_STYLECHANGING = &H7C
        WM_STYLECHANGED = &H7D
        WM_DISPLAYCHANGE = &H7E
        WM_GETICON = &H7F
        WM_SETICON = &H80
        WM_NCDESTROY = &H82
        WM_NCCALCSIZE = &H83
        WM_NCHITTEST = &H84
        WM_NCPAINT = &H85
        WM_NCACTIVATE = &H86
        WM_GETDLGCODE = &H87
        WM_SYNCPAINT = &H88
        WM_NCMOUSEMOVE = &HA0
        WM_NCLBUTTONUP = &HA2
        WM_NCRBUTTONDOWN = &HA4
        WM_NCRBUTTONUP = &HA5
        WM_NCRBUTTONDBLCLK = &HA6
        WM_NCMBUTTONDOWN = &HA7
        WM_NCMBUTTONUP = &HA8
        WM_NCXBUTTONDOWN = &HAB
        WM_NCXBUTTONUP = &HAC
        WM_NCXBUTTONDBLCLK = &HAD
        WM_NCMOUSEHOVER = &H2A0
        WM_NCMOUSELEAVE = &H2A2
        ''' <summary>
        ''' WM_KEYFIRST marks the start of the keyboard message range and has the same value as
        ''' WM_KEYDOWN (&amp;H100).
        ''' </summary>
        WM_KEYFIRST = &H100
        WM_KEYDOWN = &H100
        WM_KEYUP = &H101
        WM_DEADCHAR = &H103
        WM_SYSKEYDOWN = &H104
        WM_SYSKEYUP = &H105
        WM_SYSCHAR = &H106
        WM_SYSDEADCHAR = &H107
        WM_CONVERTREQUESTEX = &H108
        WM_CONVERTREQUEST = &H10A
        WM_CONVERTRESULT = &H10B
        WM_INTERIM = &H10C
        WM_IME_STARTCOMPOSITION = &H10D
        WM_IME_ENDCOMPOSITION = &H10E
        WM_IME_KEYLAST = &H10F
        WM_INITDIALOG = &H110
        WM_COMMAND = &H111
        WM_SYSCOMMAND = &H112
        WM_TIMER = &H113
        WM_VSCROLL = &H115
        WM_INITMENU = &H116
        WM_INITMENUPOPUP = &H117
        WM_MENUSELECT = &H11F
        WM_MENUCHAR = &H120
        WM_ENTERIDLE = &H121
        WM_MENUGETOBJECT = &H124
        WM_UNINITMENUPOPUP = &H125
        WM_MENUCOMMAND = &H126
        WM_CHANGEUISTATE = &H127
        WM_UPDATEUISTATE = &H128
        WM_QUERYUISTATE = &H129
        WM_CTLCOLORMSGBOX = &H132
        WM_CTLCOLOREDIT = &H133
        WM_CTLCOLORLISTBOX = &H134
        WM_CTLCOLORBTN = &H135
        WM_CTLCOLORDLG = &H136
        WM_CTLCOLORSCROLLBAR = &H137
        WM_CTLCOLORSTATIC = &H138
        ''' <summary>
        ''' WM_MOUSEFIRST (&amp;H200) marks the start of the mouse message range.
        ''' </summary>
        WM_MOUSEFIRST = &H200
        WM_LBUTTONDOWN = &H201
        WM_LBUTTONDBLCLK = &H203
        WM_RBUTTONUP = &H205
        WM_RBUTTONDBLCLK = &H206
        WM_MBUTTONDOWN = &H207
        WM_MBUTTONUP = &H208
        WM_MBUTTONDBLCLK = &H209
        WM_MOUSEWHEEL = &H20A
        WM_XBUTTONDOWN = &H20B
        WM_XBUTTONUP = &H20C
        WM_XBUTTONDBLCLK = &H20D
        WM_PARENTNOTIFY = &H210
        WM_ENTERMENULOOP = &H211
        WM_EXITMENULOOP = &H212
        WM_NEXTMENU = &H213
        WM_SIZING = &H214
        WM_MOVING = &H216
        WM_POWERBROADCAST = &H218
        WM_DEVICECHANGE = &H219
        WM_MDIDESTROY = &H221
        WM_MDINEXT = &H224
        WM_MDIMAXIMIZE = &H225
        WM_MDITILE = &H226
        WM_MDICASCADE = &H227
        WM_MDIICONARRANGE = &H228
        WM_MDIGETACTIVE = &H229
        WM_MDISETMENU = &H230
        WM_ENTERSIZEMOVE = &H231
        WM_EXITSIZEMOVE = &H232
        WM_DROPFILES = &H233
        WM_MDIREFRESHMENU = &H234
        WM_IME_REPORT = &H280
        WM_IME_CONTROL = &H283
        WM_IME_COMPOSITIONFULL = &H284
        WM_IME_CHAR = &H286
        WM_IME_REQUEST = &H288
        WM_IMEKEYDOWN = &H290
        WM_IMEKEYUP = &H291
        WM_MOUSEHOVER = &H2A1
        WM_MOUSELEAVE = &H2A3
        WM_CUT = &H300
        WM_PASTE = &H302
        WM_CLEAR = &H303
        WM_UNDO = &H304
        WM_RENDERFORMAT = &H305
        WM_RENDERALLFORMATS = &H306
        WM_DESTROYCLIPBOARD = &H307
        WM_DRAWCLIPBOARD = &H308
        WM_VSCROLLCLIPBOARD = &H30A
        WM_SIZECLIPBOARD = &H30B
        WM_CHANGECBCHAIN = &H30D
        WM_HSCROLLCLIPBOARD = &H30E
        WM_QUERYNEWPALETTE = &H30F
        WM_PALETTEISCHANGING = &H310
        WM_PALETTECHANGED = &H311
        WM_HOTKEY = &H312
        WM_PRINT = &H317
        WM_PRINTCLIENT = &H318
        WM_APPCOMMAND = &H319
        ''' <summary>
        ''' WM_HANDHELDFIRST and WM_HANDHELDLAST bound the range &amp;H358 to &amp;H35F.
        ''' </summary>
        WM_HANDHELDFIRST = &H358
        WM_HANDHELDLAST = &H35F
        ''' <summary>
        ''' WM_AFXLAST and WM_FORWARDMSG are both &amp;H37F and are aliases of one number.
        ''' </summary>
        WM_AFXLAST = &H37F
        WM_FORWARDMSG = &H37F
        WM_PENWINLAST = &H38F
        WM_DDE_FIRST = &H3E0
        WM_DDE_ADVISE = &H3E2
        WM_DDE_UNADVISE = &H3E3
        WM_DDE_DATA = &H3E5
        WM_DDE_REQUEST = &H3E6
        WM_DDE_POKE = &H3E7
        WM_DDE_LAST = &H3E8
        ''' <summary>
        ''' WM_APP (&amp;H8000) is an Integer literal in VB, so it stays positive at 32768 and
        ''' starts the application-private range; WM_RASDIALEVENT (&amp;HCCCD) is likewise positive
        ''' at 52429.
        ''' </summary>
        WM_APP = &H8000
        WM_RASDIALEVENT = &HCCCD
        WM_WNT_CONVERTREQUESTEX = &H109
        ''' <summary>
        ''' These offsets from WM_USER refer to a member declared further down; enum members may
        ''' refer to later members, so this one resolves to 1024 + 1102 = 2126.
        ''' </summary>
        WM_ADSPROP_NOTIFY_PAGEHWND = WM_USER + 1102
        WM_ADSPROP_NOTIFY_CHANGE = WM_USER + 1103
        WM_ADSPROP_NOTIFY_APPLY = WM_USER + 1104
        WM_ADSPROP_NOTIFY_SETFOCUS = WM_USER + 1105
        WM_ADSPROP_NOTIFY_EXIT = WM_USER + 1107
        WM_ADSPROP_NOTIFY_SHOW_ERROR_DIALOG = WM_USER + 1111
        ''' <summary>
        ''' WM_CPL_LAUNCHED works out to 1024 + 1001 = 2025.
        ''' </summary>
        WM_CPL_LAUNCHED = WM_USER + 1001
        WM_PSD_ENVSTAMPRECT = WM_USER + 5
        WM_PSD_FULLPAGERECT = WM_USER + 1
        WM_PSD_GREEKTEXTRECT = WM_USER + 4
        WM_PSD_MARGINRECT = WM_USER + 3
        WM_PSD_PAGESETUPDLG = WM_USER
        WM_PSD_YAFULLPAGERECT = WM_USER + 6
        ''' <summary>
        ''' WM_USER, WM_PSD_PAGESETUPDLG and WM_CAP_START all equal 1024. WM_PSD_FULLPAGERECT,
        ''' WM_CHOOSEFONT_GETLOGFONT and WM_CAP_GET_CAPSTREAMPTR all equal 1025. Reverse lookup by
        ''' number is therefore ambiguous in this range.
        ''' </summary>
        WM_USER = &H400
        WM_CHOOSEFONT_GETLOGFONT = (WM_USER + 1)
        WM_CHOOSEFONT_SETFLAGS = (WM_USER + 102)
        WM_CHOOSEFONT_SETLOGFONT = (WM_USER + 101)
        ''' <summary>
        ''' ANSI capture messages are offsets from WM_CAP_START (1024), and wide-character ones from
        ''' WM_CAP_UNICODE_START (1124). For example, WM_CAP_DRIVER_GET_VERSIONA is 1037 and
        ''' WM_CAP_DRIVER_GET_VERSIONW is 1137.
        ''' </summary>
        WM_CAP_START = WM_USER
        WM_CAP_UNICODE_START = WM_USER + 100
        WM_CAP_GET_CAPSTREAMPTR = WM_CAP_START + 1
        WM_CAP_SET_CALLBACK_ERRORW = WM_CAP_UNICODE_START + 2
        WM_CAP_SET_CALLBACK_STATUSA = WM_CAP_START + 3
        WM_CAP_SET_CALLBACK_YIELD = WM_CAP_START + 4
        WM_CAP_SET_CALLBACK_FRAME = WM_CAP_START + 5
        WM_CAP_SET_CALLBACK_WAVESTREAM = WM_CAP_START + 7
        WM_CAP_GET_USER_DATA = WM_CAP_START + 8
        WM_CAP_SET_USER_DATA = WM_CAP_START + 9
        ''' <summary>
        ''' WM_CAP_DRIVER_CONNECT is 1024 + 10 = 1034 (&amp;H40A).
        ''' </summary>
        WM_CAP_DRIVER_CONNECT = WM_CAP_START + 10
        WM_CAP_DRIVER_DISCONNECT = WM_CAP_START + 11
        WM_CAP_DRIVER_GET_NAMEA = WM_CAP_START + 12
        WM_CAP_DRIVER_GET_VERSIONA = WM_CAP_START + 13
        WM_CAP_DRIVER_GET_VERSIONW = WM_CAP_UNICODE_START + 13
        WM_CAP_DRIVER_GET_CAPS = WM_CAP_START + 14
        WM_CAP_FILE_SET_CAPTURE_FILEA = WM_CAP_START + 20
        WM_CAP_FILE_SET_CAPTURE_FILEW = WM_CAP_UNICODE_START + 20
        WM_CAP_FILE_GET_CAPTURE_FILEA = WM_CAP_START + 21
        WM_CAP_FILE_GET_CAPTURE_FILEW = WM_CAP_UNICODE_START + 21
        WM_CAP_FILE_SAVEASA = WM_CAP_START + 23
        WM_CAP_FILE_SAVEASW = WM_CAP_UNICODE_START + 23
        WM_CAP_FILE_SAVEDIBA = WM_CAP_START + 25
        WM_CAP_FILE_SAVEDIBW = WM_CAP_UNICODE_START + 25
        WM_CAP_FILE_ALLOCATE = WM_CAP_START + 22
        WM_CAP_FILE_SET_INFOCHUNK = WM_CAP_START + 24
        WM_CAP_EDIT_COPY = WM_CAP_START + 30
        WM_CAP_SET_AUDIOFORMAT = WM_CAP_START + 35
        WM_CAP_GET_AUDIOFORMAT = WM_CAP_START + 36
        WM_CAP_DLG_VIDEOFORMAT = WM_CAP_START + 41
        WM_CAP_DLG_VIDEOSOURCE = WM_CAP_START + 42
        WM_CAP_DLG_VIDEODISPLAY = WM_CAP_START + 43
        WM_CAP_DLG_VIDEOCOMPRESSION = WM_CAP_START + 46
        WM_CAP_SET_PREVIEW = WM_CAP_START + 50
        WM_CAP_SET_OVERLAY = WM_CAP_START + 51
        WM_CAP_SET_PREVIEWRATE = WM_CAP_START + 52
        WM_CAP_SET_SCALE = WM_CAP_START + 53
        WM_CAP_GET_STATUS = WM_CAP_START + 54
        WM_CAP_SET_SCROLL = WM_CAP_START + 55
        WM_CAP_GRAB_FRAME = WM_CAP_START + 60
        WM_CAP_SEQUENCE = WM_CAP_START + 62
        WM_CAP_SEQUENCE_NOFILE = WM_CAP_START + 63
        WM_CAP_SET_SEQUENCE_SETUP = WM_CAP_START + 64
        WM_CAP_GET_SEQUENCE_SETUP = WM_CAP_START + 65
        WM_CAP_SET_MCI_DEVICEW = WM_CAP_UNICODE_START + 66
        WM_CAP_GET_MCI_DEVICEA = WM_CAP_START + 67
        WM_CAP_GET_MCI_DEVICEW = WM_CAP_UNICODE_START + 67
        WM_CAP_STOP = WM_CAP_START + 68
        WM_CAP_SINGLE_FRAME_OPEN = WM_CAP_START + 70
        WM_CAP_SINGLE_FRAME_CLOSE = WM_CAP_START + 71
        WM_CAP_SINGLE_FRAME = WM_CAP_START + 72
        WM_CAP_PAL_OPENA = WM_CAP_START + 80
        WM_CAP_PAL_OPENW = WM_CAP_UNICODE_START + 80
        WM_CAP_PAL_SAVEA = WM_CAP_START + 81
        WM_CAP_PAL_SAVEW = WM_CAP_UNICODE_START + 81
        WM_CAP_PAL_PASTE = WM_CAP_START + 82
        WM_CAP_PAL_AUTOCREATE = WM_CAP_START + 83
        WM_CAP_PAL_MANUALCREATE = WM_CAP_START + 84
        WM_CAP_SET_CALLBACK_CAPCONTROL = WM_CAP_START + 85
        ''' <summary>
        ''' WM_CAP_END goes through WM_CAP_UNICODE_END, which is WM_CAP_PAL_SAVEW = 1124 + 81 =
        ''' 1205, so both mark the top of the capture range at 1205.
        ''' </summary>
        WM_CAP_END = WM_CAP_UNICODE_END
        WM_CAP_UNICODE_END = WM_CAP_PAL_SAVEW
        ''' <summary>
        ''' The last four members are argument values for other calls, not message numbers.
        ''' ICON_SMALL selects the small icon for WM_GETICON or WM_SETICON, and SMTO_ABORTIFHUNG is
        ''' a SendMessageTimeout flag. GCL_HICONSM is a GetClassLong index, and GA_ROOT a
        ''' GetAncestor mode. Because 2 also equals WM_DESTROY, a message number of 2 would compare
        ''' equal to SMTO_ABORTIFHUNG and GA_ROOT.
        ''' </summary>
        ICON_SMALL = 0
        SMTO_ABORTIFHUNG = 2
        GCL_HICONSM = -34
        GA_ROOT = 2
    End Enum
    ''' <summary>
    ''' Basic WS_ bits and extended WS_EX_ bits belong to separate style words but share this enum.
    ''' Equal numbers therefore overlap: WS_EX_DLGMODALFRAME and WS_ACTIVECAPTION are both &amp;H1.
    ''' </summary>
    Public Enum WindowsStyle
        ''' <summary>
        ''' WS_ACTIVECAPTION is the active-caption window-status value reported in WINDOWINFO rather
        ''' than a creation style.
        ''' </summary>
        WS_ACTIVECAPTION = &H1
        WS_OVERLAPPED = 0
        ''' <summary>
        ''' &amp;H80000000 is an Integer literal in VB, so WS_POPUP is the sign bit, -2147483648,
        ''' and every combination that includes it is negative.
        ''' </summary>
        WS_POPUP = &H80000000
        WS_CHILD = &H40000000
        WS_MINIMIZE = &H20000000
        WS_VISIBLE = &H10000000
        WS_DISABLED = &H8000000
        WS_CLIPSIBLINGS = &H4000000
        WS_CLIPCHILDREN = &H2000000
        WS_MAXIMIZE = &H1000000
        ''' <summary>
        ''' Because WS_CAPTION is two bits (&amp;HC00000), test it with (style And WS_CAPTION) =
        ''' WS_CAPTION; a nonzero And is also true for a bare border.
        ''' </summary>
        WS_CAPTION = &HC00000
        ' /* WS_BORDER | WS_DLGFRAME  */
        WS_BORDER = &H800000
        WS_DLGFRAME = &H400000
        WS_VSCROLL = &H200000
        WS_HSCROLL = &H100000
        WS_SYSMENU = &H80000
        WS_THICKFRAME = &H40000
        WS_GROUP = &H20000
        WS_TABSTOP = &H10000
        ''' <summary>
        ''' WS_GT is &amp;H20000 Or &amp;H10000 = &amp;H30000.
        ''' </summary>
        WS_GT = (WS_GROUP Or WS_TABSTOP)
        ''' <summary>
        ''' WS_MINIMIZEBOX and WS_MAXIMIZEBOX reuse the WS_GROUP and WS_TABSTOP bits. Which meaning
        ''' applies depends on whether the window is a top-level window with a system menu or a
        ''' dialog control.
        ''' </summary>
        WS_MINIMIZEBOX = &H20000
        WS_MAXIMIZEBOX = &H10000
        WS_TILED = WS_OVERLAPPED
        WS_ICONIC = WS_MINIMIZE
        WS_SIZEBOX = WS_THICKFRAME
        ''' <summary>
        ''' WS_TILEDWINDOW refers to WS_OVERLAPPEDWINDOW below, which is 0 Or &amp;HC00000 Or
        ''' &amp;H80000 Or &amp;H40000 Or &amp;H20000 Or &amp;H10000 = &amp;HCF0000.
        ''' </summary>
        WS_TILEDWINDOW = WS_OVERLAPPEDWINDOW
        ' /*
        '  *   Common Window Styles
        '  */
        WS_OVERLAPPEDWINDOW = (WS_OVERLAPPED Or
             WS_CAPTION Or
             WS_SYSMENU Or
             WS_THICKFRAME Or
             WS_MINIMIZEBOX Or
             WS_MAXIMIZEBOX)
        ''' <summary>
        ''' WS_POPUPWINDOW is &amp;H80000000 Or &amp;H800000 Or &amp;H80000 = &amp;H80880000, a
        ''' negative Integer.
        ''' </summary>
        WS_POPUPWINDOW = (WS_POPUP Or
             WS_BORDER Or
             WS_SYSMENU)
        WS_CHILDWINDOW = (WS_CHILD)
        '/* no WM_PARENTNOTIFY to parent */
        WS_EX_NOPARENTNOTIFY = &H4
        ''' <summary>
        ''' The WS_EX_ values are read and written through the extended style word, separately from
        ''' the basic style.
        ''' </summary>
        WS_EX_TOPMOST = &H8
        WS_EX_ACCEPTFILES = &H10
        WS_EX_TRANSPARENT = &H20
        WS_EX_MDICHILD = &H40
        WS_EX_TOOLWINDOW = &H80
        WS_EX_WINDOWEDGE = &H100
        WS_EX_CLIENTEDGE = &H200
        WS_EX_CONTEXTHELP = &H400
        WS_EX_RIGHT = &H1000
        ''' <summary>
        ''' WS_EX_LEFT, WS_EX_LTRREADING and WS_EX_RIGHTSCROLLBAR are zero, like WS_OVERLAPPED. An
        ''' And test against any of them always yields zero, so it cannot detect them.
        ''' </summary>
        WS_EX_LEFT = &H0
        WS_EX_RTLREADING = &H2000
        WS_EX_LTRREADING = &H0
        WS_EX_LEFTSCROLLBAR = &H4000
        WS_EX_RIGHTSCROLLBAR = &H0
        WS_EX_CONTROLPARENT = &H10000
        WS_EX_DLGMODALFRAME = &H1
        WS_EX_STATICEDGE = &H20000
        ''' <summary>
        ''' WS_EX_OVERLAPPEDWINDOW is &amp;H100 Or &amp;H200 = &amp;H300, and WS_EX_PALETTEWINDOW is
        ''' &amp;H100 Or &amp;H80 Or &amp;H8 = &amp;H188.
        ''' </summary>
        WS_EX_OVERLAPPEDWINDOW = (WS_EX_WINDOWEDGE Or WS_EX_CLIENTEDGE)
        WS_EX_PALETTEWINDOW = (WS_EX_WINDOWEDGE Or WS_EX_TOOLWINDOW Or WS_EX_TOPMOST)
        WS_EX_LAYERED = &H80000
        WS_EX_NOINHERITLAYOUT = &H100000 ' Disable inheritence of mirroring by children
        WS_EX_LAYOUTRTL = &H400000 ' Right to left mirroring
        WS_EX_NOACTIVATE = &H8000000
        WS_EX_APPWINDOW = &H40000
        ''' <summary>
        ''' GWL_STYLE is not a style bit; it is the index (-16) passed to GetWindowLong or
        ''' SetWindowLong to reach the basic style word.
        ''' </summary>
        GWL_STYLE = (-16)
    End Enum
End Namespace
