' Stand-in for the maker's UCClient library: the Windows API declarations that the program uses,
' with Windows' own values. Windows DLLs are not to be had elsewhere, so there a call fails into the
' caller's own error handling.
Imports System.Runtime.InteropServices

Namespace UCClient

    Public Class Win32
        Public Const WM_ACTIVATE As Integer = &H6
        Public Const WM_WINDOWPOSCHANGED As Integer = &H47
        Public Const WM_NCHITTEST As Integer = &H84
        Public Const WM_SYSCOMMAND As Integer = &H112
        Public Const GWL_STYLE As Integer = -16
        Public Const ABM_NEW As Integer = 0
        Public Const ABM_QUERYPOS As Integer = 2
        Public Const ABM_SETPOS As Integer = 3
        Public Const ABM_ACTIVATE As Integer = 6
        Public Const ABM_WINDOWPOSCHANGED As Integer = 9
        Public Const ABN_POSCHANGED As Integer = 1
        Public Const ABE_RIGHT As Integer = 2

        <StructLayout(LayoutKind.Sequential)>
        Public Structure Win32Rect
            Public Left As Integer
            Public Top As Integer
            Public Right As Integer
            Public Bottom As Integer
        End Structure

        <StructLayout(LayoutKind.Sequential)>
        Public Structure APPBARDATA
            Public cbSize As UInteger
            Public hWnd As IntPtr
            Public uCallbackMessage As UInteger
            Public uEdge As UInteger
            Public rc As Win32Rect
            Public lParam As IntPtr
        End Structure

        ''' <summary>The data of a WM_COPYDATA message.</summary>
        <StructLayout(LayoutKind.Sequential)>
        Public Structure CopyData
            Public dwData As IntPtr
            Public cbData As Integer
            Public lpData As IntPtr
        End Structure

        Public Declare Function SetForegroundWindow Lib "user32" (hWnd As IntPtr) As Boolean
        Public Declare Function ReleaseCapture Lib "user32" () As Boolean
        Public Declare Function SendMessage Lib "user32" Alias "SendMessageW" (hWnd As IntPtr, msg As Integer, wParam As Integer, lParam As Integer) As IntPtr
        Public Declare Unicode Function RegisterWindowMessage Lib "user32" Alias "RegisterWindowMessageW" (lpString As String) As UInteger
        Public Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongW" (hWnd As Integer, nIndex As Integer) As Integer
        Public Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongW" (hWnd As Integer, nIndex As Integer, dwNewLong As UInteger) As Integer
        Public Declare Function SetWindowPos Lib "user32" (hWnd As Integer, hWndInsertAfter As Integer, x As Integer, y As Integer, cx As Integer, cy As Integer, uFlags As UInteger) As Boolean
        Public Declare Function SHAppBarMessage Lib "shell32" (dwMessage As UInteger, ByRef pData As APPBARDATA) As UInteger
    End Class

    Public Class Pictures
        ''' <summary>The image scaled to a square of nSize pixels; Nothing for no image.</summary>
        Public Shared Function GetThumbnailImage(oImage As Image, nSize As Integer) As Image
            If oImage Is Nothing Then Return Nothing
            Return New Bitmap(oImage, nSize, nSize)
        End Function
    End Class

End Namespace
