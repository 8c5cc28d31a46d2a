' Wraps a Win32 common-controls tooltip window that is attached to one control and exposes its
' text, colors, width, delay times and margins as properties. Each constructor calls
' Win32APIHelper.CreateToolTipText, which creates the tooltip window, registers the control as its
' tool and returns the tooltip handle. That handle, kept in mvarWindowHandle, is what every
' property passes back to the helper's shared functions, which then send TTM_* messages through
' SendMessageA. A zero handle means no window exists: the text, color and width setters then do
' nothing, while the delay and margin accessors pass the zero on to helpers that mostly return
' early. The newline flag and the text-buffer size live in shared fields, so every instance shares
' them, and the most recent CreateToolTipText call decides how later text updates treat "\n".
Imports System.Drawing

<System.ComponentModel.Description("Multiline tooltips")> <System.ComponentModel.DefaultProperty("ToolTipText")> Public Class Tooltips

    ''' <summary>
    ''' Tooltip window handle. Zero after the parameterless constructor or a failed creation, and
    ''' the setters test for zero before doing anything.
    ''' </summary>
    Private mvarWindowHandle As Integer
    ''' <summary>
    ''' Holds the control handle given to the constructor, not that control's parent. SetToolTipText
    ''' compares it with each tool's uid to find the tool this tooltip registered.
    ''' </summary>
    Private mvarParentWindow As Integer
    Private mvarToolTipText As String
    Private mvarBackColor As Color
    Private mvarTextColor As Color
    ''' <summary>
    ''' Only the MaxWidth setter assigns this field. The constructors pass their width straight to
    ''' the helper, so the getter returns 0 until the setter has been used once.
    ''' </summary>
    Private mvarMaxWidth As Integer

    ''' <summary>
    ''' Creates no window and shows no error. Because the handle stays zero, every handle-checking
    ''' setter is a no-op for this instance.
    ''' </summary>
    Public Sub New()
        mvarWindowHandle = 0
    End Sub

    ''' <summary>
    ''' Uses the helper's default width of 240 pixels and its system info colors. If creation fails,
    ''' the system error text is shown and every field except the handle keeps its default value.
    ''' </summary>
    Public Sub New(ByVal ParentHandle As Integer, ByVal Text As String, ByVal BaloonStyle As Boolean)
        mvarWindowHandle = Win32APIHelper.CreateToolTipText(ParentHandle, Text, BaloonStyle)
        If mvarWindowHandle = 0 Then
            Win32APIHelper.ShowLastError()
            Exit Sub
        End If
        mvarParentWindow = ParentHandle
        mvarToolTipText = Text
        ' The stored colors reflect what the helper applies when it is given 0, namely the system
        ' info background and text colors.
        mvarBackColor = SystemColors.Info
        mvarTextColor = SystemColors.InfoText
    End Sub

    ''' <summary>
    ''' A MaxWidth of zero or less makes the helper skip TTM_SETMAXTIPWIDTH, so no wrapping width is
    ''' set.
    ''' </summary>
    Public Sub New(ByVal ParentHandle As Integer, ByVal Text As String, ByVal BaloonStyle As Boolean, ByVal MaxWidth As Integer)
        mvarWindowHandle = Win32APIHelper.CreateToolTipText(ParentHandle, Text, BaloonStyle, MaxWidth)
        If mvarWindowHandle = 0 Then
            Win32APIHelper.ShowLastError()
            Exit Sub
        End If
        mvarParentWindow = ParentHandle
        mvarToolTipText = Text
        mvarBackColor = SystemColors.Info
        mvarTextColor = SystemColors.InfoText
    End Sub

    ''' <summary>
    ''' UsingVbCrLf decides whether literal "\n" sequences become line breaks, and it also
    ''' overwrites the shared flag that later text updates read for all instances.
    ''' </summary>
    Public Sub New(ByVal ParentHandle As Integer, ByVal Text As String, ByVal BaloonStyle As Boolean, ByVal MaxWidth As Integer, ByVal UsingVbCrLf As Boolean)
        mvarWindowHandle = Win32APIHelper.CreateToolTipText(ParentHandle, Text, BaloonStyle, MaxWidth, UsingVbCrLf)
        If mvarWindowHandle = 0 Then
            Win32APIHelper.ShowLastError()
            Exit Sub
        End If
        mvarParentWindow = ParentHandle
        mvarToolTipText = Text
        mvarBackColor = SystemColors.Info
        mvarTextColor = SystemColors.InfoText
    End Sub

    ''' <summary>
    ''' RGB packs each Color into a COLORREF (red in the low byte) and discards alpha; for example
    ''' (255,0,0) becomes &amp;HFF. Pure black packs to 0, which the helper treats as "use the
    ''' system color", even though the field below still records black.
    ''' </summary>
    Public Sub New(ByVal ParentHandle As Integer, ByVal Text As String, ByVal BaloonStyle As Boolean, ByVal MaxWidth As Integer, ByVal UsingVbCrLf As Boolean, ByVal TooltipBackColor As Color, ByVal TooltipTextColor As Color)
        mvarWindowHandle = Win32APIHelper.CreateToolTipText(ParentHandle, Text, BaloonStyle, MaxWidth, UsingVbCrLf, RGB(TooltipBackColor.R, TooltipBackColor.G, TooltipBackColor.B), RGB(TooltipTextColor.R, TooltipTextColor.G, TooltipTextColor.B))
        If mvarWindowHandle = 0 Then
            Win32APIHelper.ShowLastError()
            Exit Sub
        End If
        mvarParentWindow = ParentHandle
        mvarToolTipText = Text
        mvarBackColor = TooltipBackColor
        mvarTextColor = TooltipTextColor
    End Sub

    ''' <summary>
    ''' Returns zero when the instance has no tooltip window.
    ''' </summary>
    <System.ComponentModel.Description("Handle of tooltip window")> Public ReadOnly Property hWnd() As Integer
        Get
            Return (mvarWindowHandle)
        End Get
    End Property

    <System.ComponentModel.Description("Returns/Sets the text displayed on tooltip window")> Public Property ToolTipText() As String
        Get
            Return (mvarToolTipText)
        End Get
        Set(ByVal Value As String)
            ' The text is stored as given, with any "\n" left in place, so the getter returns the
            ' untranslated text. The translation happens inside the helper.
            If mvarWindowHandle = 0 Then Exit Property
            mvarToolTipText = Value
            ' Passing the control handle lets GetToolInfo find the registered tool by its uid
            ' before the text is updated.
            Win32APIHelper.SetToolTipText(mvarParentWindow, mvarWindowHandle, mvarToolTipText)
        End Set
    End Property

    Public Property BackColor() As Color
        Get
            Return (mvarBackColor)
        End Get
        Set(ByVal Value As Color)
            ' The setter is ignored without a window. The helper drops the alpha channel when it
            ' sends the color.
            If mvarWindowHandle = 0 Then Exit Property
            mvarBackColor = Value
            Win32APIHelper.SetToolTipBackColor(mvarWindowHandle, mvarBackColor)
        End Set
    End Property

    Public Property TextColor() As Color
        Get
            Return (mvarTextColor)
        End Get
        Set(ByVal Value As Color)
            If mvarWindowHandle = 0 Then Exit Property
            mvarTextColor = Value
            Win32APIHelper.SetToolTipTextColor(mvarWindowHandle, mvarTextColor)
        End Set
    End Property

    ''' <summary>
    ''' Behaves exactly like BackColor and shares the same field, so setting either one changes what
    ''' both return.
    ''' </summary>
    Public Property BackColorNew() As Color
        Get
            Return (mvarBackColor)
        End Get
        Set(ByVal Value As Color)
            If mvarWindowHandle = 0 Then Exit Property
            mvarBackColor = Value
            Win32APIHelper.SetToolTipBackColor(mvarWindowHandle, mvarBackColor)
        End Set
    End Property

    ''' <summary>
    ''' Behaves exactly like TextColor and shares mvarTextColor.
    ''' </summary>
    Public Property TextColorNew() As Color
        Get
            Return (mvarTextColor)
        End Get
        Set(ByVal Value As Color)
            If mvarWindowHandle = 0 Then Exit Property
            mvarTextColor = Value
            Win32APIHelper.SetToolTipTextColor(mvarWindowHandle, mvarTextColor)
        End Set
    End Property

    ''' <summary>
    ''' Values of zero or less are rejected and the old width is kept. A positive width is stored
    ''' and sent as the new wrapping width in pixels.
    ''' </summary>
    <System.ComponentModel.DefaultValue(240), System.ComponentModel.Description("Returns/Set Maximum width of tooltip window")> Public Property MaxWidth() As Integer
        Get
            Return (mvarMaxWidth)
        End Get
        Set(ByVal Value As Integer)
            If mvarWindowHandle = 0 Then Exit Property
            If Value <= 0 Then Exit Property
            mvarMaxWidth = Value
            Win32APIHelper.SetToolTipMaxWidth(mvarWindowHandle, mvarMaxWidth)
        End Set
    End Property

    ''' <summary>
    ''' Declared as the default property, so an instance can be indexed directly, for example
    ''' tip(DELAYTIMECONSTANTS.TTDT_INITIAL) = 500. It does no handle check of its own; the helpers
    ''' return 0 or do nothing when the handle is zero.
    ''' </summary>
    Default Public Property DelayTime(ByVal dwType As Win32APIHelper.DELAYTIMECONSTANTS) As Integer
        Get
            Return (Win32APIHelper.GetDelayTime(mvarWindowHandle, dwType))
        End Get
        Set(ByVal Value As Integer)
            Win32APIHelper.SetDelayTime(mvarWindowHandle, dwType, Value)
        End Set
    End Property

    ''' <summary>
    ''' The getter returns an all-zero RECT when there is no window. The setter sends TTM_SETMARGIN
    ''' without checking the handle.
    ''' </summary>
    Public Property Margins() As Win32APIHelper.RECT
        Get
            Return (Win32APIHelper.GetMargin(mvarWindowHandle))
        End Get
        Set(ByVal Value As Win32APIHelper.RECT)
            Win32APIHelper.SetMargin(mvarWindowHandle, Value)
        End Set
    End Property

    ''' <summary>
    ''' Per-side access. The setter reads the whole margin RECT, replaces one side and writes all
    ''' four sides back.
    ''' </summary>
    Public Property Margins(ByVal enumType As Win32APIHelper.MARGINCONSTANTS) As Integer
        Get
            Return (Win32APIHelper.GetMargin(mvarWindowHandle, enumType))
        End Get
        Set(ByVal Value As Integer)
            Win32APIHelper.SetMargin(mvarWindowHandle, enumType, Value)
        End Set
    End Property

    ''' <summary>
    ''' Shared wrappers around user32, comctl32 and kernel32 calls. All window handles are carried
    ''' as Integer, and messages go through the ANSI SendMessageA entry point.
    ''' </summary>
    <System.ComponentModel.Description("Win32APIHelper Declarations for ToolTip")> Public Class Win32APIHelper

        Private Declare Function InitCommonControlsEx Lib "comctl32.dll" Alias "InitCommonControlsEx" (ByRef TLPINITCOMMONCONTROLSEX As tagInitCommonControlsEx) As Integer

        ''' <summary>
        ''' Tooltip messages are offsets from WM_USER. Where there are A and W pairs, only the A
        ''' forms are sent by this code.
        ''' </summary>
        Private Const WM_USER As Integer = 1024
        Private Const TTM_SETMAXTIPWIDTH As Integer = (WM_USER + 24)
        Private Const TTM_GETMAXTIPWIDTH As Integer = (WM_USER + 25)
        Private Const TTM_SETTIPTEXTCOLOR As Integer = (WM_USER + 20)
        Private Const TTM_SETTIPBKCOLOR As Integer = (WM_USER + 19)
        Private Const TTM_GETTIPBKCOLOR As Integer = (WM_USER + 22)
        Private Const TTM_GETTIPTEXTCOLOR As Integer = (WM_USER + 23)
        Private Const TTM_UPDATETIPTEXTA As Integer = (WM_USER + 12)
        Private Const TTM_UPDATETIPTEXTW As Integer = (WM_USER + 57)
        Private Const TTM_GETTOOLCOUNT As Integer = (WM_USER + 13)
        Private Const TTM_ENUMTOOLSA As Integer = (WM_USER + 14)
        Private Const TTM_ENUMTOOLSW As Integer = (WM_USER + 58)
        Private Const TTM_GETDELAYTIME As Integer = (WM_USER + 21)
        Private Const TTM_SETDELAYTIME As Integer = (WM_USER + 3)
        Private Const TTM_SETMARGIN As Integer = (WM_USER + 26)
        Private Const TTM_GETMARGIN As Integer = (WM_USER + 27)

        ''' <summary>
        ''' Registered window class of the common-controls tooltip.
        ''' </summary>
        Private Const TOOLTIPS_CLASS As String = "tooltips_class32"

        ''' <summary>
        ''' WS_POPUP sets the top bit, so as a VB Integer it is negative. CW_USEDEFAULT below has
        ''' the same bit pattern.
        ''' </summary>
        Private Const WS_POPUP As Integer = &H80000000
        Private Const TTS_ALWAYSTIP As Integer = &H1
        Private Const TTS_BALLOON As Integer = &H40
        Private Const TTS_NOANIMATE As Integer = &H10
        Private Const TTS_NOFADE As Integer = &H20

        Private Const TTS_NOPREFIX As Integer = &H2
        Private Const TTM_ADDTOOLA As Integer = (WM_USER + 4)
        Private Const TTM_ADDTOOLW As Integer = (WM_USER + 50)
        Private Const TTM_ADJUSTRECT As Integer = (WM_USER + 31)
        Private Const TTM_DELTOOLA As Integer = (WM_USER + 5)
        Private Const TTM_DELTOOLW As Integer = (WM_USER + 51)
        Private Const LPSTR_TEXTCALLBACKA As Integer = -1
        Private Const LPSTR_TEXTCALLBACKW As Integer = -1
        Private Const ICC_WIN95_CLASSES As Integer = &HFF
        Private Const WS_EX_TOPMOST As Integer = &H8
        Private Const CW_USEDEFAULT As Integer = &H80000000
        Private Const SWP_NOMOVE As Integer = &H2
        Private Const SWP_NOSIZE As Integer = &H1
        Private Const SWP_NOACTIVATE As Integer = &H10
        Private Const HWND_TOPMOST As Integer = -1
        Private Const GWL_HINSTANCE As Integer = (-6)

        Private Const COLOR_INFOBK As Integer = 24
        Private Const COLOR_INFOTEXT As Integer = 23
        Private Const ECM_FIRST As Integer = &H1500
        ''' <summary>
        ''' Default wrapping width in pixels for CreateToolTipText's optional MaxWidth argument.
        ''' </summary>
        Private Const MaxWidthTT As Integer = 240

        ''' <summary>
        ''' TTDT_DELAYMASK has the same value as TTDT_INITIAL. The delay helpers mask the type with
        ''' And 3, so only these four codes can reach the control.
        ''' </summary>
        Public Enum DELAYTIMECONSTANTS
            TTDT_AUTOMATIC = 0
            TTDT_INITIAL = 3
            TTDT_AUTOPOP = 2
            TTDT_RESHOW = 1
            TTDT_DELAYMASK = 3
        End Enum

        ''' <summary>
        ''' Selects which field of the margin RECT the per-side margin helpers read or write.
        ''' </summary>
        Public Enum MARGINCONSTANTS
            MARGIN_LEFT = 0
            MARGIN_TOP = 1
            MARGIN_RIGHT = 2
            MARGIN_BOTTOM = 3
        End Enum

        Private Declare Function GetClientRect Lib "user32" Alias "GetClientRect" (ByVal hwnd As Integer, ByRef lpRect As RECT) As Integer
        ''' <summary>
        ''' Three aliases of SendMessageA that differ only in the lParam type: a plain Integer, a
        ''' TOOLINFO passed ByRef, and a RECT passed ByRef. The ByRef forms make the marshaler pass
        ''' a pointer to the structure.
        ''' </summary>
        Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
        Private Declare Function SendMessageTI Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As TOOLINFO) As Integer

        Private Declare Function SendMessageRECT Lib "user32.dll" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As RECT) As Integer

        Private Declare Function CreateWindowEx Lib "user32" Alias "CreateWindowExA" (ByVal dwExStyle As Integer, ByVal lpClassName As String, ByVal lpWindowName As String, ByVal dwStyle As Integer, ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hWndParent As Integer, ByVal hMenu As Integer, ByVal hInstance As Integer, ByVal lpParam As Integer) As Integer

        Private Declare Function SetWindowPos Lib "user32" Alias "SetWindowPos" (ByVal hwnd As Integer, ByVal hWndInsertAfter As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
        Public Declare Function DestroyWindow Lib "user32" Alias "DestroyWindow" (ByVal hwnd As Integer) As Integer
        Private Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer) As Integer

        Private Declare Function GetSysColor Lib "user32" Alias "GetSysColor" (ByVal nIndex As Integer) As Integer

        Private Declare Function GetLastError Lib "kernel32" Alias "GetLastError" () As Integer
        Private Declare Sub SetLastError Lib "kernel32" Alias "SetLastError" (ByVal dwErrCode As Integer)

        Private Declare Function FormatMessage Lib "kernel32" Alias "FormatMessageA" (ByVal dwFlags As Integer, ByVal lpSource As Integer, ByVal dwMessageId As Integer, ByVal dwLanguageId As Integer, ByVal lpBuffer As String, ByVal nSize As Integer, ByVal Arguments As Integer) As Integer
        Private Const FORMAT_MESSAGE_ALLOCATE_BUFFER As Integer = &H100
        Private Const FORMAT_MESSAGE_FROM_SYSTEM As Integer = &H1000
        Private Const LANG_NEUTRAL As Integer = &H0
        Private Const SUBLANG_DEFAULT As Integer = &H1
        Private Const ERROR_BAD_USERNAME As Integer = 2202

        Private Const TT_BACKCOLOR As Integer = &HE1FFFF
        Private Const TT_TEXTCOLOR As Integer = &H0
        ''' <summary>
        ''' VB has no escape sequences, so this is the two-character text backslash-n. For example,
        ''' "A\nB" becomes "A" &amp; vbNewLine &amp; "B", and the length stays the same because
        ''' vbNewLine is also two characters.
        ''' </summary>
        Private Const sNewLine As String = "\n"

        Private Declare Function GetParent Lib "user32.dll" Alias "GetParent" (ByVal hwnd As Integer) As Integer

        ''' <summary>
        ''' Buffer length, in characters, that GetToolInfo allocates when it is asked for text. It
        ''' starts at 2048, only grows to the longest tip text plus one, and is shared by all
        ''' tooltips.
        ''' </summary>
        Public Shared m_cMaxTip As Integer = 2048
        ''' <summary>
        ''' Overwritten by every CreateToolTipText call and read by SetToolTipText, so the last
        ''' tooltip created decides the translation for all later text updates.
        ''' </summary>
        Public Shared m_bUsingNewLine As Boolean = True

        Private Structure POINTAPI
            Dim x As Integer
            Dim y As Integer
        End Structure

        Private Enum TT_Msgs
            TTM_ACTIVATE = (WM_USER + 1)
            TTM_SETDELAYTIME = (WM_USER + 3)
            TTM_RELAYEVENT = (WM_USER + 7)
            TTM_GETTOOLCOUNT = (WM_USER + 13)
            TTM_WINDOWFROMPOINT = (WM_USER + 16)
            TTM_ADDTOOL = (WM_USER + 4)
            TTM_DELTOOL = (WM_USER + 5)
            TTM_NEWTOOLRECT = (WM_USER + 6)
            TTM_GETTOOLINFO = (WM_USER + 8)
            TTM_SETTOOLINFO = (WM_USER + 9)
            TTM_HITTEST = (WM_USER + 10)
            TTM_GETTEXT = (WM_USER + 11)
            TTM_UPDATETIPTEXT = (WM_USER + 12)
            TTM_ENUMTOOLS = (WM_USER + 14)
            TTM_GETCURRENTTOOL = (WM_USER + 15)
            TTM_TRACKACTIVATE = (WM_USER + 17)
            TTM_TRACKPOSITION = (WM_USER + 18)
            TTM_SETTIPBKCOLOR = (WM_USER + 19)
            TTM_SETTIPTEXTCOLOR = (WM_USER + 20)
            TTM_GETDELAYTIME = (WM_USER + 21)
            TTM_GETTIPBKCOLOR = (WM_USER + 22)
            TTM_GETTIPTEXTCOLOR = (WM_USER + 23)
            TTM_SETMAXTIPWIDTH = (WM_USER + 24)
            TTM_GETMAXTIPWIDTH = (WM_USER + 25)
            TTM_SETMARGIN = (WM_USER + 26)
            TTM_GETMARGIN = (WM_USER + 27)
            TTM_POP = (WM_USER + 28)
            TTM_UPDATE = (WM_USER + 29)
        End Enum

        ''' <summary>
        ''' Notification codes count downward from TTN_FIRST, so each later code is TTN_FIRST minus
        ''' an offset.
        ''' </summary>
        Private Enum TT_Notifications
            TTN_FIRST = (-520&) ' Backwards
            TTN_LAST = (-549&)
            TTN_NEEDTEXT = (TTN_FIRST)
            TTN_SHOW = (TTN_FIRST - 1)
            TTN_POP = (TTN_FIRST - 2)
        End Enum

        ''' <summary>
        ''' CreateToolTipText combines TTF_IDISHWND, which makes uid the tool window's handle, with
        ''' TTF_SUBCLASS, which lets the tooltip take the tool's mouse messages itself.
        ''' </summary>
        Public Enum TT_Flags
            TTF_IDISHWND = &H1
            TTF_CENTERTIP = &H2
            TTF_RTLREADING = &H4
            TTF_SUBCLASS = &H10
            TTF_TRACK = &H20
            TTF_ABSOLUTE = &H80
            TTF_TRANSPARENT = &H100
            TTF_DI_SETITEM = &H8000       ' valid on TTN_NEEDTEXT notification only
        End Enum

        Private Enum TT_DelayTime
            TTDT_AUTOMATIC = 0
            TTDT_RESHOW = 1
            TTDT_AUTOPOP = 2
            TTDT_INITIAL = 3
        End Enum

        Private Structure TTHITTESTINFO
            Dim hwnd As Integer
            Dim pt As POINTAPI
            Dim ti As TOOLINFO
        End Structure

        ''' <summary>
        ''' Layout sent with TTM_ADDTOOLA, TTM_ENUMTOOLSA and TTM_UPDATETIPTEXTA. cbSize must be set
        ''' from Len before each send, and lpszText is marshaled as an ANSI string pointer.
        ''' </summary>
        Public Structure TOOLINFO
            Dim cbSize As Integer
            Dim uFlags As TT_Flags
            Dim hwnd As Integer
            Dim uid As Integer
            Dim rc As RECT
            Dim hinst As Integer
            Dim lpszText As String
            Dim lParam As Integer
        End Structure

        Private Structure tagInitCommonControlsEx
            Dim dwSize As Integer
            Dim dwICC As Integer
        End Structure

        ''' <summary>
        ''' Used both for a control's client area and for tooltip margins, where each field is a
        ''' pixel distance from that edge.
        ''' </summary>
        Public Structure RECT
            Dim Left As Integer
            Dim Top As Integer
            Dim Right As Integer
            Dim Bottom As Integer
        End Structure

        Private Structure NMHDR
            Dim hwndFrom As Integer
            Dim idFrom As Integer
            Dim code As Integer
        End Structure

        Private Structure NMTTDISPINFO
            Dim hdr As NMHDR
            Dim lpszText As Integer
            Dim szText As String
            Dim hinst As Integer
            Dim uFlags As Integer
            Dim lParam As Integer
        End Structure

        ''' <summary>
        ''' Called by the constructors right after creation returns 0. It formats the GetLastError
        ''' code into a 200-character buffer pre-filled with spaces and shows the buffer in a
        ''' message box.
        ''' </summary>
        Public Shared Sub ShowLastError()
            Dim sMsg As String
            Dim lLastDllError As Integer
            sMsg = Space(200)
            lLastDllError = FormatMessage(FORMAT_MESSAGE_FROM_SYSTEM, 0, GetLastError(), 0, sMsg, 200, 0)
            MsgBox(sMsg)
        End Sub

        ''' <summary>
        ''' Returns the new tooltip handle, or 0 if CreateWindowEx fails. On success it registers
        ''' the control as a tool, then applies the width and both colors.
        ''' </summary>
        <System.ComponentModel.Description("Creates tooltip window for a control specified by hwnd parameter")> Public Shared Function CreateToolTipText(ByVal hwnd As Integer, ByVal szToolTipText As String, _
                        ByVal ShowBaloonStyle As Boolean, Optional ByVal MaxWidth As Integer = MaxWidthTT, Optional ByVal bUsingNewLine As Boolean = True, Optional ByVal clrBackColor As Integer = 0, _
                         Optional ByVal clrTextColor As Integer = 0) As Integer
            Dim hWndToolTip As Integer, lClrNew As Integer
            Dim InitComm As tagInitCommonControlsEx, ti As TOOLINFO, szClass As String = "", szTitle As String = ""
            Dim rc As RECT
            rc.Left = 0
            rc.Top = 0
            rc.Bottom = 0
            rc.Right = 0
            ' Set before the window exists, so a failed creation still changes how later
            ' SetToolTipText calls on any instance translate "\n".
            m_bUsingNewLine = bUsingNewLine
            ' Registers the common-control window classes, including tooltips_class32, so that
            ' CreateWindowEx can find the class.
            InitComm.dwICC = ICC_WIN95_CLASSES
            InitComm.dwSize = Len(InitComm)
            InitCommonControlsEx(InitComm)
            If ShowBaloonStyle Then
                ' szTitle and szClass start empty, so the window gets no name.
                ' The two branches differ only in TTS_BALLOON.
                hWndToolTip = CreateWindowEx(WS_EX_TOPMOST, TOOLTIPS_CLASS, szTitle, WS_POPUP Or TTS_NOPREFIX Or TTS_BALLOON, CW_USEDEFAULT, _
                            CW_USEDEFAULT, CW_USEDEFAULT, CW_USEDEFAULT, hwnd, 0, GetWindowLong(hwnd, GWL_HINSTANCE), 0)
            Else
                ' Same call as the balloon branch without TTS_BALLOON. TTS_NOPREFIX keeps
                ' ampersands in the text from being treated as prefix characters.
                hWndToolTip = CreateWindowEx(WS_EX_TOPMOST, TOOLTIPS_CLASS, szClass, WS_POPUP Or TTS_NOPREFIX, CW_USEDEFAULT, _
                    CW_USEDEFAULT, CW_USEDEFAULT, CW_USEDEFAULT, hwnd, 0, GetWindowLong(hwnd, GWL_HINSTANCE), 0)
            End If
            ' The caller is responsible for reporting the failure.
            If hWndToolTip = 0 Then Return (0)
            ' Forces the tooltip above other windows without moving, resizing or activating it.
            Call SetWindowPos(hWndToolTip, HWND_TOPMOST, 0, 0, 0, 0, SWP_NOMOVE Or SWP_NOSIZE Or SWP_NOACTIVATE)
            ' Fills rc with the control's client area, for example (0,0,120,24) for a 120×24
            ' control. The values are copied into the tool rectangle below.
            GetClientRect(hwnd, rc)
            ti.uFlags = TT_Flags.TTF_IDISHWND Or TT_Flags.TTF_SUBCLASS
            ' ti.hwnd is the control's parent and ti.uid is the control itself. GetToolInfo later
            ' finds the tool by matching this uid.
            ti.hwnd = GetParent(hwnd)
            ti.uid = hwnd
            ti.hinst = GetWindowLong(hwnd, GWL_HINSTANCE)
            ' When the flag is set, "Line1\nLine2" is stored with a real line break. Otherwise the
            ' text is sent as given.
            ti.lpszText = IIf(bUsingNewLine, Replace(szToolTipText, sNewLine, vbNewLine), szToolTipText)
            ti.rc.Left = rc.Left
            ti.rc.Top = rc.Top
            ti.rc.Right = rc.Right
            ti.rc.Bottom = rc.Bottom
            ' cbSize must reflect the structure size before any TOOLINFO message is sent.
            ti.cbSize = Len(ti)
            ' Grows the shared buffer size when this text is longer. For example, 3000 characters
            ' raise it to 3001, while 100 characters leave 2048.
            m_cMaxTip = Max(m_cMaxTip, Len(ti.lpszText) + 1)
            SendMessageTI(hWndToolTip, TTM_ADDTOOLA, 0, ti)
            ' The control only breaks text onto several lines once a maximum tip width is set.
            ' With MaxWidth of zero or less, the line breaks are not honored.
            If MaxWidth > 0 Then
                SendMessage(hWndToolTip, TTM_SETMAXTIPWIDTH, 0, MaxWidth)
            End If
            ' Zero means "use the system color", so a black COLORREF (also 0) cannot be requested
            ' here; it turns into the system info color.
            If clrTextColor = 0 Then
                lClrNew = GetSysColor(COLOR_INFOTEXT)
            Else
                lClrNew = clrTextColor
            End If
            ' The color goes in wParam and lParam is unused.
            SendMessage(hWndToolTip, TTM_SETTIPTEXTCOLOR, lClrNew, 0)
            If clrBackColor = 0 Then
                lClrNew = GetSysColor(COLOR_INFOBK)
            Else
                lClrNew = clrBackColor
            End If
            SendMessage(hWndToolTip, TTM_SETTIPBKCOLOR, lClrNew, 0)
            Return (hWndToolTip)
        End Function

        ''' <summary>
        ''' Updates the text only when a tool with uid equal to hWndParent is found. Otherwise it
        ''' does nothing, and it does nothing when the handle is zero.
        ''' </summary>
        Public Shared Sub SetToolTipText(ByVal hWndParent As Integer, ByVal hWndToolTip As Integer, ByVal sToolTipText As String)
            Dim ti As TOOLINFO
            If hWndToolTip = 0 Then Exit Sub
            ti = New TOOLINFO
            ' GetToolInfo runs without bGetText, so no text buffer is allocated. The enumerated
            ' structure is reused only to identify the tool when its text is updated.
            If GetToolInfo(hWndParent, hWndToolTip, ti) = True Then
                ti.lpszText = IIf(m_bUsingNewLine, Replace(sToolTipText, sNewLine, vbNewLine), sToolTipText)
                m_cMaxTip = Max(m_cMaxTip, Len(sToolTipText) + 1)
                SendMessageTI(hWndToolTip, TTM_UPDATETIPTEXTA, 0, ti)
            End If
        End Sub
        ''' <summary>
        ''' Converts to a COLORREF through RGB, so alpha is dropped.
        ''' </summary>
        Public Shared Function SetToolTipBackColor(ByVal hWndToolTip As Integer, ByVal clrBackColor As System.Drawing.Color) As Integer
            Return (SendMessage(hWndToolTip, TTM_SETTIPBKCOLOR, RGB(clrBackColor.R, clrBackColor.G, clrBackColor.B), 0))
        End Function

        ''' <summary>
        ''' Returns the raw COLORREF as an Integer, not as a Color.
        ''' </summary>
        Public Shared Function GetToolTipBackColor(ByVal hWndToolTip As Integer) As Integer
            Return (SendMessage(hWndToolTip, TTM_GETTIPBKCOLOR, 0, 0))
        End Function

        Public Shared Function SetToolTipTextColor(ByVal hWndToolTip As Integer, ByVal clrTextColor As System.Drawing.Color) As Integer
            Return (SendMessage(hWndToolTip, TTM_SETTIPTEXTCOLOR, RGB(clrTextColor.R, clrTextColor.G, clrTextColor.B), 0))
        End Function

        Public Shared Function GetToolTipTextColor(ByVal hWndToolTip As Integer) As Integer
            Return (SendMessage(hWndToolTip, TTM_GETTIPTEXTCOLOR, 0, 0))
        End Function

        Public Shared Function SetToolTipMaxWidth(ByVal hWndToolTip As Integer, ByVal MaxWidth As Integer) As Integer
            Return (SendMessage(hWndToolTip, TTM_SETMAXTIPWIDTH, 0, MaxWidth))
        End Function

        Public Shared Function GetToolTipMaxWidth(ByVal hWndToolTip As Integer) As Integer
            Return (SendMessage(hWndToolTip, TTM_GETMAXTIPWIDTH, 0, 0))
        End Function

        ''' <summary>
        ''' Returns 0 when the handle is zero. The type is masked to its low two bits, so 0 through
        ''' 3 select the automatic, reshow, autopop and initial delays.
        ''' </summary>
        Public Shared Function GetDelayTime(ByVal hWndToolTip As Integer, ByVal dwType As DELAYTIMECONSTANTS) As Integer
            If hWndToolTip = 0 Then Exit Function
            Return (SendMessage(hWndToolTip, TTM_GETDELAYTIME, (dwType And 3), 0))
        End Function

        ''' <summary>
        ''' The time in milliseconds goes in lParam. Setting TTDT_AUTOMATIC lets the control derive
        ''' all three delays from one value.
        ''' </summary>
        Public Shared Sub SetDelayTime(ByVal hWndToolTip As Integer, ByVal dwType As DELAYTIMECONSTANTS, ByVal dwMilliSecs As Integer)
            If hWndToolTip = 0 Then Exit Sub
            SendMessage(hWndToolTip, TTM_SETDELAYTIME, (dwType And 3), dwMilliSecs)
        End Sub

        ''' <summary>
        ''' Reads the whole margin RECT and returns one side. It returns 0 when the handle is zero
        ''' or the type does not match any case.
        ''' </summary>
        Public Shared Function GetMargin(ByVal hWndToolTip As Integer, ByVal dwType As MARGINCONSTANTS) As Integer
            Dim rc As RECT

            If hWndToolTip = 0 Then Exit Function
            SendMessageRECT(hWndToolTip, TTM_GETMARGIN, 0, rc)
            Select Case dwType
                Case MARGINCONSTANTS.MARGIN_LEFT
                    GetMargin = rc.Left
                Case MARGINCONSTANTS.MARGIN_TOP
                    GetMargin = rc.Top
                Case MARGINCONSTANTS.MARGIN_RIGHT
                    GetMargin = rc.Right
                Case MARGINCONSTANTS.MARGIN_BOTTOM
                    GetMargin = rc.Bottom
            End Select
        End Function

        ''' <summary>
        ''' Returns an all-zero RECT when the handle is zero.
        ''' </summary>
        Public Shared Function GetMargin(ByVal hWndToolTip As Integer) As RECT
            Dim rc As New RECT

            If hWndToolTip = 0 Then Exit Function
            SendMessageRECT(hWndToolTip, TTM_GETMARGIN, 0, rc)
            GetMargin = rc
        End Function

        ''' <summary>
        ''' Read-modify-write, so the three sides not named keep their current values.
        ''' </summary>
        Public Shared Sub SetMargin(ByVal hWndToolTip As Integer, ByVal dwType As MARGINCONSTANTS, ByVal nPixels As Integer)
            Dim rc As RECT

            If hWndToolTip = 0 Then Exit Sub
            SendMessageRECT(hWndToolTip, TTM_GETMARGIN, 0, rc)
            Select Case dwType
                Case MARGINCONSTANTS.MARGIN_LEFT
                    rc.Left = nPixels
                Case MARGINCONSTANTS.MARGIN_TOP
                    rc.Top = nPixels
                Case MARGINCONSTANTS.MARGIN_RIGHT
                    rc.Right = nPixels
                Case MARGINCONSTANTS.MARGIN_BOTTOM
                    rc.Bottom = nPixels
            End Select
            SendMessageRECT(hWndToolTip, TTM_SETMARGIN, 0, rc)
        End Sub

        ''' <summary>
        ''' Sends the RECT as given, with no handle check.
        ''' </summary>
        Public Shared Sub SetMargin(ByVal hWndToolTip As Integer, ByVal rc As RECT)
            SendMessageRECT(hWndToolTip, TTM_SETMARGIN, 0, rc)
        End Sub

        ''' <summary>
        ''' Returns 0 when the handle is zero.
        ''' </summary>
        Public Shared Function ToolCount(ByVal hWndToolTip As Integer) As Integer
            If hWndToolTip = 0 Then Exit Function
            Return (SendMessage(hWndToolTip, TTM_GETTOOLCOUNT, 0, 0))
        End Function

        ''' <summary>
        ''' Walks the tools by index with TTM_ENUMTOOLSA, filling ti each time, and returns True at
        ''' the first tool whose uid equals hWndParent. With no match it returns False, and ti keeps
        ''' the last tool it enumerated. A count of 0 makes nLast -1, so the loop does not run.
        ''' </summary>
        Public Shared Function GetToolInfo(ByVal hWndParent As Integer, ByVal hwndToolTip As Integer, ByRef ti As TOOLINFO, Optional ByVal bGetText As Boolean = False) As Boolean
            Dim iItem As Integer, nCount As Integer, nLast As Integer
            ti.cbSize = Len(ti)
            If bGetText = True Then
                ti.lpszText = Space(m_cMaxTip)
            End If
            nCount = ToolCount(hwndToolTip)
            nLast = nCount - 1
            For iItem = 0 To nLast
                If SendMessageTI(hwndToolTip, TTM_ENUMTOOLSA, iItem, ti) Then
                    If hWndParent = ti.uid Then
                        Return (True)
                    End If
                End If
            Next iItem
        End Function

        ''' <summary>
        ''' FORMAT_MESSAGE_ALLOCATE_BUFFER is used here just as the number 256, and \ binds tighter
        ''' than And. For example, &amp;H1234 gives &amp;H12. Negative input is taken by its
        ''' absolute value.
        ''' </summary>
        Public Shared Function HIBYTE(ByVal wParam As Integer) As Integer
            Return (System.Math.Abs(wParam) \ FORMAT_MESSAGE_ALLOCATE_BUFFER And &HFF)
        End Function

        ''' <summary>
        ''' Low eight bits of the absolute value. For example, &amp;H1234 gives &amp;H34.
        ''' </summary>
        Public Shared Function LOBYTE(ByVal wParam As Integer) As Integer
            Return (System.Math.Abs(wParam) And &HFF)
        End Function

        ''' <summary>
        ''' Builds wHigh*256 + wLow. When bit 7 of the high byte is set, it builds the word without
        ''' that bit and ORs in &amp;H8000. For example, (&amp;H34, &amp;H92) gives &amp;H1234 Or
        ''' &amp;H8000 = &amp;H9234.
        ''' </summary>
        Public Shared Function MAKEWORD(ByVal wLow As Integer, ByVal wHigh As Integer) As Integer
            If wHigh And &H80 Then
                Return ((wHigh And &H7F) * FORMAT_MESSAGE_ALLOCATE_BUFFER + wLow Or &H8000)
            Else
                Return (wHigh * FORMAT_MESSAGE_ALLOCATE_BUFFER + wLow)
            End If
        End Function

        ''' <summary>
        ''' Works on Long, so Integer arguments are widened and the result is narrowed back when it
        ''' is assigned to an Integer.
        ''' </summary>
        Public Shared Function Max(ByVal param1 As Long, ByVal param2 As Long) As Long
            If (param1 > param2) Then
                Return (param1)
            Else
                Return (param2)
            End If
        End Function

        Public Shared Function Min(ByVal param1 As Long, ByVal param2 As Long) As Long
            If (param1 < param2) Then
                Return (param1)
            Else
                Return (param2)
            End If
        End Function

        ''' <summary>
        ''' Divides by &amp;H10000 and masks to 16 bits. For example, &amp;H12345678 gives
        ''' &amp;H1234.
        ''' </summary>
        Public Shared Function HiWord(ByVal lParam As Integer) As Integer
            Return ((lParam \ &H10000) And &HFFFF)
        End Function

        ''' <summary>
        ''' For example, &amp;H12345678 gives &amp;H5678.
        ''' </summary>
        Public Shared Function LoWord(ByVal lParam As Integer) As Integer
            Return (lParam And &HFFFF)
        End Function

        ''' <summary>
        ''' When bit 15 of wHi is set, the sign bit is added with Or instead of multiplied in, so
        ''' the Integer multiply cannot overflow. For example, (1, &amp;H8001) gives &amp;H80010001,
        ''' and (&amp;H5678, &amp;H1234) gives &amp;H12345678.
        ''' </summary>
        Public Shared Function MAKELONG(ByVal wLow As Integer, ByVal wHi As Integer) As Integer
            If wHi And &H8000 Then
                Return ((wHi And &H7FFF) * &H10000 Or (wLow And &HFFFF) Or &H80000000)
            Else
                Return (LoWord(wLow) Or (&H10000 * LoWord(wHi)))
            End If
        End Function

        ''' <summary>
        ''' 2 ^ c is a Double, so the product is computed in Double and converted back to Integer.
        ''' For example, (3, 4) gives 48, and a result outside the Integer range raises an overflow.
        ''' </summary>
        Public Shared Function LShiftWord1(ByVal w As Integer, ByVal c As Integer) As Integer
            Return (w * 2 ^ c)
        End Function

        ''' <summary>
        ''' The \ operator converts its Double divisor to an integer type before dividing. For
        ''' example, (48, 4) gives 3.
        ''' </summary>
        Public Shared Function RShiftWord1(ByVal w As Integer, ByVal c As Integer) As Integer
            Return (w \ 2 ^ c)
        End Function

        ''' <summary>
        ''' CInt makes the multiply integer. A c of 31 or more overflows inside CInt.
        ''' </summary>
        Public Shared Function LShiftDWord(ByVal w As Integer, ByVal c As Integer) As Integer
            Return (w * CInt(2 ^ c))
        End Function

        ''' <summary>
        ''' Every member used above is Shared, so callers do not need an instance of this class.
        ''' </summary>
        Public Sub New()
        End Sub
    End Class
End Class
