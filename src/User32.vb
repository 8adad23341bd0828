Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' The Win32 window functions the add-in uses to find Revit's dialogs and press their buttons.
''' Outside Windows the calls throw DllNotFoundException, which the callers' Try blocks take.
''' </summary>
Public Class User32

    Public Const BM_SETSTATE As Integer = &HF3
    Public Const WM_LBUTTONDOWN As Integer = &H201
    Public Const WM_LBUTTONUP As Integer = &H202

    ''' <summary>
    ''' Called once per window; returning False stops the enumeration.
    ''' </summary>
    Public Delegate Function EnumWindowsCallback(ByVal hwnd As Integer, ByVal lParam As Integer) As Boolean

    <DllImport("user32.dll")>
    Public Shared Function EnumWindows(ByVal callback As EnumWindowsCallback, ByVal lParam As Integer) As Boolean
    End Function

    <DllImport("user32.dll")>
    Public Shared Function EnumChildWindows(ByVal hWndParent As Integer, ByVal callback As EnumWindowsCallback, ByVal lParam As Integer) As Boolean
    End Function

    <DllImport("user32.dll", CharSet:=CharSet.Auto)>
    Public Shared Function GetWindowText(ByVal hwnd As Integer, ByVal text As StringBuilder, ByVal maxCount As Integer) As Integer
    End Function

    <DllImport("user32.dll", CharSet:=CharSet.Auto)>
    Public Shared Function SendMessage(ByVal hwnd As Integer, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    End Function

End Class
