' Wraps user32 calls that work on integer window handles: enumerating top-level and child windows,
' and reading a window's class, title, rectangle and enabled or visible state. GetWindowHandles
' and GetChildWindowHandles reset an array to one unused slot, and the enumeration callbacks then
' append each handle, so real handles sit at indexes 1 through UBound. Callers must run an
' enumeration before reading MainWindowHandles or ChildWindowHandles. Every call rebuilds the
' array that the properties return.
Imports System.Runtime.InteropServices

Public Class Win32API

#Region " API Declares, Constants and Structures "

    ' Delegate.
    Private Delegate Function WNDENUMPROC(ByVal wHandle As Integer, ByVal lParam As Integer) As Boolean

    ' API calls.
    Private Declare Ansi Function apiEnumWindows Lib "user32" Alias "EnumWindows" _
      (ByVal lpfn As WNDENUMPROC, ByVal lParam As Integer) As Integer
    Private Declare Ansi Function apiEnumChildWindows Lib "user32" Alias "EnumChildWindows" _
      (ByVal hwndParent As Integer, _
      ByVal lpEnumFunc As WNDENUMPROC, ByVal lParam As Integer) As Integer
    Private Declare Ansi Function apiGetClassName Lib "user32" Alias "GetClassNameA" _
      (ByVal hWnd As Integer, _
    ByVal lpClassName As String, ByVal nMaxCount As Integer) As Integer
    Private Declare Ansi Function apiGetWindowText Lib "user32" Alias "GetWindowTextA" _
      (ByVal hWnd As Integer, _
    ByVal lpString As String, ByVal cch As Integer) As Integer
    Private Declare Ansi Function apiGetWindowTextLength Lib "user32" Alias "GetWindowTextLengthA" _
      (ByVal hWnd As Integer) As Integer
    Private Declare Ansi Function apiGetWindowRect Lib "user32" Alias "GetWindowRect" _
      (ByVal hwnd As Integer, _
      ByRef lpRect As RECT) As Integer
    Private Declare Ansi Function apiIsWindowEnabled Lib "user32" Alias "IsWindowEnabled" _
      (ByVal hwnd As Integer) As Integer
    Private Declare Ansi Function apiIsWindowVisible Lib "user32" Alias "IsWindowVisible" _
      (ByVal hwnd As Integer) As Integer
    Private Declare Ansi Function apiScreenToClient Lib "user32" Alias "ScreenToClient" _
      (ByVal hwnd As Integer, _
      ByRef lpPoint As POINTAPI) As Integer
    Private Declare Ansi Function apiGetTopWindow Lib "user32" Alias "GetTopWindow" _
      (ByVal hWnd As Integer) As Integer
    Private Declare Ansi Function apiWindowFromPoint Lib "user32" Alias "WindowFromPoint" _
      (ByVal point As POINTAPI) As Integer

    ' Custom structures used in API calls.
    Private Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure
    Private Structure POINTAPI
        Public x As Integer
        Public y As Integer
    End Structure

    ' Private declarations.
    Private lHandles() As Integer
    Private lcHandles() As Integer

#End Region

#Region " Public Properties "

    ' Returns window handles of windows.
    Public ReadOnly Property MainWindowHandles() As Integer()
        Get
            Return lHandles
        End Get
    End Property
    Public ReadOnly Property ChildWindowHandles() As Integer()
        Get
            Return lcHandles
        End Get
    End Property

    ' Returns window states.
    Default Public ReadOnly Property IsEnabled(ByVal hWnd As Integer) As Boolean
        Get
            ' Check the status of the window enabled state.
            Return apiIsWindowEnabled(hWnd) = 1
        End Get
    End Property
    Public ReadOnly Property IsVisible(ByVal hWnd As Integer) As Boolean
        Get
            ' Check the status of the window visibility state.
            Return apiIsWindowVisible(hWnd) = 1
        End Get
    End Property

    ' Returns a window's rectangle.
    Public ReadOnly Property WindowRectangle(ByVal hWnd As Integer) As Rectangle
        Get
            Dim rect As RECT
            apiGetWindowRect(hWnd, rect)
            ' Converts the edge coordinates into position and size. For example, Left 10 and Right
            ' 110 give a width of 100.
            Return New Rectangle(rect.Left, rect.Top, _
              rect.Right - rect.Left, rect.Bottom - rect.Top)
        End Get
    End Property

#End Region

#Region " Public Functions "

    Public Sub GetWindowHandles()
        Dim lParam As Integer

        ' Index 0 is a placeholder, so the callback's first handle lands at index 1.
        ReDim lHandles(0)
        apiEnumWindows(AddressOf EnumWindowsProc, lParam)
    End Sub
    Public Sub GetChildWindowHandles(ByVal hWndParent As Integer)
        Dim lParam As Integer

        ReDim lcHandles(0)
        apiEnumChildWindows(hWndParent, AddressOf _
          EnumChildWindowsProc, lParam)
    End Sub
    Public Function GetClass(ByVal hWnd As Integer) As String
        Dim lpbuff As String
        Dim iLen As Integer

        lpbuff = Space(255)
        apiGetClassName(hWnd, lpbuff, 255)
        ' The class name is cut at the first null. If no null is found in the 255-character
        ' buffer, "" is returned.
        iLen = InStr(lpbuff, vbNullChar) - 1
        If iLen >= 0 Then
            GetClass = Left(lpbuff, iLen)
        Else
            GetClass = ""
        End If
    End Function
    Public Function GetTitle(ByVal hWnd As Integer) As String
        Dim lpbuff As String
        ' The buffer matches the title length, and one extra character is allowed for the
        ' terminator that GetWindowText writes.
        lpbuff = Space(apiGetWindowTextLength(hWnd))
        apiGetWindowText(hWnd, lpbuff, Len(lpbuff) + 1)
        GetTitle = lpbuff
    End Function

    Private Function EnumChildWindowsProc(ByVal wHandle As Integer, _
      ByVal lParam As Integer) As Boolean

        ReDim Preserve lcHandles(UBound(lcHandles) + 1)
        lcHandles(UBound(lcHandles)) = wHandle
        ' Returning True asks Windows to keep enumerating, so every child is collected.
        EnumChildWindowsProc = True
    End Function
    Private Function EnumWindowsProc(ByVal wHandle As Integer, _
      ByVal lParam As Integer) As Boolean

        ReDim Preserve lHandles(UBound(lHandles) + 1)
        lHandles(UBound(lHandles)) = wHandle
        EnumWindowsProc = True
    End Function
    ''' <summary>
    ''' Returns the handle of the window found at screen point p.
    ''' </summary>
    Public Function GetTopWindow(ByVal p As Point) As Integer
        Return apiWindowFromPoint(New POINTAPI With {.x = p.X, .y = p.Y})
    End Function
    ''' <summary>
    ''' Tests the point 5 pixels inside the window's top-left corner. The result is True only when
    ''' the window found there is hWnd itself, so an overlapping window, or a child window at that
    ''' point, gives False.
    ''' </summary>
    Public Function IsOnTop(ByVal hWnd As Integer) As Boolean
        Dim corner As POINTAPI
        With WindowRectangle(hWnd)
            corner.x = .X + 5
            corner.y = .Y + 5
        End With
        Return apiWindowFromPoint(corner) = hWnd
    End Function

#End Region

End Class
