' Declares the main form's fields: an AdvTree with its connector, element styles and nodes, a
' SuperTooltip with a delay timer, Revit external-event members, state for search, cell editing
' and mouse-over tracking, and a user32 import that tests whether a window is visible.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports DevComponents.AdvTree
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Controls


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frm_mewMainUI
    Inherits System.Windows.Forms.Form
    Private components As System.ComponentModel.IContainer

    Friend WithEvents AdvTree_KNTree As DevComponents.AdvTree.AdvTree
    Friend WithEvents NodeConnector1 As NodeConnector
    Friend WithEvents ElementStyle5 As DevComponents.DotNetBar.ElementStyle
    Friend WithEvents ElementStyle6 As DevComponents.DotNetBar.ElementStyle
    Friend WithEvents ElementStyle7 As DevComponents.DotNetBar.ElementStyle
    Friend WithEvents ElementStyle1 As DevComponents.DotNetBar.ElementStyle
    Friend WithEvents SuperTooltip1 As SuperTooltip
    Friend WithEvents tooltipDisplayDelay As System.Windows.Forms.Timer
    Friend WithEvents Node2 As Node
    Friend WithEvents Node39 As Node
    Friend WithEvents Node40 As Node
    Friend WithEvents Node41 As Node
    Friend WithEvents Node42 As Node
    Friend WithEvents ButtonItem2 As ButtonItem

    Private knPath As String
    Private searchNodes As List(Of Node)
    Public handler As ExtEvent
    ''' <summary>
    ''' A Revit ExternalEvent lets modeless UI ask Revit to run an event handler later, inside a
    ''' valid API context.
    ''' </summary>
    Public ExEvent As Autodesk.Revit.UI.ExternalEvent
    Private BGWType As Integer
    Private editedCell As Cell
    Private editedSpecKN As Node
    Private m_LastMouseOverNode As Node

    ''' <summary>
    ''' Win32 IsWindowVisible reports whether the window has the WS_VISIBLE style; the nonzero BOOL
    ''' result is marshalled to Boolean.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="IsWindowVisible", CharSet:=CharSet.Auto)>
    Public Shared Function IsWindowVisible(ByVal hWnd As IntPtr) As Boolean
    End Function
End Class
