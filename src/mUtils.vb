''' <summary>
''' Wraps user32 window functions and collects window handles into shared collections.
''' RefreshWindowList and RefreshChildList each replace their collection with a new one and hand a
''' callback to the enumeration call. That callback appends every handle it receives and returns 1
''' so enumeration continues. The collections stay Nothing until the matching refresh has run, so
''' callers must refresh before reading them. The structures follow the field order of the Win32
''' placement and window-info records so they can be passed by reference to the declared calls.
''' </summary>
Module mUtils

    Private Declare Function EnumWindows Lib "user32" _
            (ByVal lpEnumFunc As EnumWindowsProcess, _
             ByVal lParam As Integer) As Integer

    Private Declare Function EnumChildWindows Lib "user32.dll" _
             (ByVal hWndParent As Integer, _
             ByVal lpEnumFunc As EnumChildWindowsProcess, _
             ByVal lParam As Integer) As Integer

    Public Delegate Function EnumWindowsProcess(ByVal Handle As IntPtr, ByVal Parameter As IntPtr) As Boolean
    Public Delegate Function EnumChildWindowsProcess(ByVal Handle As IntPtr, ByVal Parameter As IntPtr) As Boolean

    ''' <summary>
    ''' Holds the handles from the last RefreshWindowList in enumeration order; Form1 iterates it to
    ''' build its tree.
    ''' </summary>
    Public m_WndList As Collection
    Public m_WndChild As Collection

    Public Declare Function GetWindowInfo Lib "user32.dll" Alias "GetWindowInfo" (ByVal hWnd As Integer, ByRef pwi As PWINDOWINFO) As Integer

    Public Declare Function GetTopWindow Lib "user32.dll" Alias "GetTopWindow" (ByVal hWnd As Integer) As Integer

    Public Declare Function GetWindowPlacement Lib "user32.dll" Alias "GetWindowPlacement" (ByVal hWnd As Integer, ByRef lpwndpl As WINDOWPLACEMENT) As Integer

    Public Declare Function SetWindowPlacement Lib "user32.dll" Alias "SetWindowPlacement" (ByVal hWnd As Integer, ByRef lpwndpl As WINDOWPLACEMENT) As Integer

    ''' <summary>
    ''' The ANSI variant writes into the passed string, so the caller sizes the buffer first and
    ''' passes a count one larger than the text length.
    ''' </summary>
    Public Declare Function GetWindowText Lib "user32.dll" Alias "GetWindowTextA" (ByVal hWnd As Integer, ByVal lpString As String, ByVal cch As Integer) As Integer

    Public Declare Function GetWindowTextLength Lib "user32.dll" Alias "GetWindowTextLengthA" (ByVal hWnd As Integer) As Integer

    Public Declare Function GetParent Lib "user32.dll" Alias "GetParent" (ByVal hWnd As Integer) As Integer

    Public Declare Function IsChild Lib "user32.dll" Alias "IsChild" (ByVal hWndParent As Integer, ByVal hWnd As Integer) As Integer

    Public Declare Function GetDesktopWindow Lib "user32.dll" Alias "GetDesktopWindow" () As Integer

    Public Declare Function IsWindowVisible Lib "user32.dll" Alias "IsWindowVisible" (ByVal hWnd As Integer) As Integer

    'Window PlacementStructures
    Public Structure POINTAPI
        Public X As Integer
        Public Y As Integer
    End Structure
    Public Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure
    ''' <summary>
    ''' Length must hold Len of this structure before either placement call; rcNormalPosition is the
    ''' restored rectangle that Form1 reads and rewrites.
    ''' </summary>
    Public Structure WINDOWPLACEMENT
        Public Length As Integer
        Public flags As Integer
        Public showCmd As Integer
        Public ptMinPosition As POINTAPI
        Public ptMaxPosition As POINTAPI
        Public rcNormalPosition As RECT
    End Structure
    Public Structure PWINDOWINFO
        Public cbSize As Integer
        Public rcWindow As RECT
        Public rcClient As RECT
        Public dwStyle As Integer
        Public dwExStyle As Integer
        Public dwWindowStatus As Integer
        Public cxWindowBorders As Short
        Public cyWindowBorders As Short
        Public atomWindowType As Integer
        Public wCreatorVersion As Integer
    End Structure


    ''' <summary>
    ''' Creating a new Collection on each call drops handles of windows that have closed since the
    ''' previous refresh.
    ''' </summary>
    Public Sub RefreshWindowList()
        m_WndList = New Collection

        EnumWindows(AddressOf EnumWindowsProc, 0)
    End Sub

    Private Function EnumWindowsProc(ByVal hWnd As Integer, ByVal lParam As Integer) As Integer

        m_WndList.Add(hWnd)

        ' A nonzero return tells EnumWindows to go on to the next window; returning 0 would stop
        ' after the first one.
        EnumWindowsProc = 1

    End Function

    Public Sub RefreshChildList(ByVal hWnd As Integer)
        m_WndChild = New Collection

        EnumChildWindows(hWnd, AddressOf EnumChildProc, 0)
    End Sub

    Private Function EnumChildProc(ByVal hWnd As Integer, ByVal lParam As Integer) As Integer
        m_WndChild.Add(hWnd)

        ' Returns 1 for the same reason as EnumWindowsProc, so every child window of hWnd ends up
        ' in m_WndChild.
        EnumChildProc = 1

    End Function

End Module
