Partial Public Class Win32Native

#Region "Enumerators"

    ''' <summary>
    ''' Window Styles
    ''' </summary>
    ''' <remarks></remarks>
    Friend Enum WindowStyle As Integer
        ' Window Styles
        WS_OVERLAPPED = &H0
        ''' <summary>
        ''' An unsuffixed hex literal is an Integer, so this value is -2147483648.
        ''' </summary>
        WS_POPUP = &H80000000
        WS_CHILD = &H40000000
        WS_MINIMIZE = &H20000000
        WS_VISIBLE = &H10000000
        WS_DISABLED = &H8000000
        WS_CLIPSIBLINGS = &H4000000
        WS_CLIPCHILDREN = &H2000000
        WS_MAXIMIZE = &H1000000
        WS_CAPTION = &HC00000
        ' WS_BORDER Or WS_DLGFRAME
        WS_BORDER = &H800000
        WS_DLGFRAME = &H400000
        WS_VSCROLL = &H200000
        WS_HSCROLL = &H100000
        WS_SYSMENU = &H80000
        WS_THICKFRAME = &H40000
        WS_GROUP = &H20000
        WS_TABSTOP = &H10000
        ''' <summary>
        ''' These share bits with WS_GROUP (&amp;H20000) and WS_TABSTOP (&amp;H10000). The receiving
        ''' window decides which meaning applies, and Enum.ToString may return either name.
        ''' </summary>
        WS_MINIMIZEBOX = &H20000
        WS_MAXIMIZEBOX = &H10000
        WS_TILED = WS_OVERLAPPED
        WS_ICONIC = WS_MINIMIZE
        WS_SIZEBOX = WS_THICKFRAME
        ''' <summary>
        ''' Combines to &amp;HCF0000.
        ''' </summary>
        WS_TILEDWINDOW = WS_OVERLAPPED Or WS_CAPTION Or WS_SYSMENU Or WS_THICKFRAME Or WS_MINIMIZEBOX Or WS_MAXIMIZEBOX
        ' The following defines are provided for backward compatibility. They are obsolete and should be generally avoided.
        WS_OVERLAPPEDWINDOW = WS_TILEDWINDOW
        ''' <summary>
        ''' Combines to &amp;H80880000.
        ''' </summary>
        WS_POPUPWINDOW = WS_POPUP Or WS_BORDER Or WS_SYSMENU
        WS_CHILDWINDOW = WS_CHILD
        ' Dialog styles
        DS_ABSALIGN = &H1
        DS_SYSMODAL = &H2
        DS_LOCALEDIT = &H20
        '  Edit items get Local storage.
        DS_SETFONT = &H40
        '  User specified font for Dlg controls
        DS_MODALFRAME = &H80
        '  Can be combined with WS_CAPTION
        DS_NOIDLEMSG = &H100
        '  WM_ENTERIDLE message will not be sent
        DS_SETFOREGROUND = &H200
        '  Not in Win95
        DS_3DLOOK = &H4
        DS_FIXEDSYS = &H8
        DS_NOFAILCREATE = &H10
        DS_CONTROL = &H400
        DS_CENTER = &H800
        DS_CENTERMOUSE = &H1000
        DS_CONTEXTHELP = &H2000
        ''' <summary>
        ''' Equals &amp;H48.
        ''' </summary>
        DS_SHELLFONT = (DS_SETFONT Or DS_FIXEDSYS)
        ' Static Control Styles
        SS_NOTIFY = &H100
        SS_SUNKEN = &H1000
    End Enum

    ''' <summary>
    ''' Extended Window Styles
    ''' </summary>
    ''' <remarks></remarks>
    Friend Enum ExtendedStyle As Integer
        ' Extended Window Styles
        WS_EX_DLGMODALFRAME = &H1
        WS_EX_NOPARENTNOTIFY = &H4
        WS_EX_TOPMOST = &H8
        WS_EX_ACCEPTFILES = &H10
        WS_EX_TRANSPARENT = &H20
        WS_EX_MDICHILD = &H40
        WS_EX_TOOLWINDOW = &H80
        WS_EX_WINDOWEDGE = &H100
        WS_EX_CLIENTEDGE = &H200
        WS_EX_CONTEXTHELP = &H400
        WS_EX_RIGHT = &H1000
        WS_EX_LEFT = &H0
        WS_EX_RTLREADING = &H2000
        WS_EX_LTRREADING = &H0
        WS_EX_LEFTSCROLLBAR = &H4000
        WS_EX_RIGHTSCROLLBAR = &H0
        WS_EX_CONTROLPARENT = &H10000
        WS_EX_STATICEDGE = &H20000
        WS_EX_APPWINDOW = &H40000
        ''' <summary>
        ''' Equals &amp;H300.
        ''' </summary>
        WS_EX_OVERLAPPEDWINDOW = WS_EX_WINDOWEDGE Or WS_EX_CLIENTEDGE
        ''' <summary>
        ''' Equals &amp;H188.
        ''' </summary>
        WS_EX_PALETTEWINDOW = WS_EX_WINDOWEDGE Or WS_EX_TOOLWINDOW Or WS_EX_TOPMOST
    End Enum

#End Region

End Class
