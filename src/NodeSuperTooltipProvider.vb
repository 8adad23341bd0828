' Gives DotNetBar's SuperTooltip the screen area of one tree node, held from construction, along
' with the signals to show or hide its tooltip.
Imports System.ComponentModel
Imports DevComponents.DotNetBar
Imports DevComponents.AdvTree

''' <summary>
''' Provides custom SuperTooltip for Node in Advanced Tree.
''' </summary>
Public Class NodeSuperTooltipProvider
    Inherits Component
    Implements ISuperTooltipInfoProvider

    Private m_Node As Node
    Public Sub New(ByVal node As Node)
        m_Node = node
    End Sub

#Region "ISuperTooltipInfoProvider Members"

    Public ReadOnly Property ComponentRectangle() As System.Drawing.Rectangle _
    Implements DevComponents.DotNetBar.ISuperTooltipInfoProvider.ComponentRectangle
        Get
            ' The tooltip needs screen coordinates, so the bounds' location is converted through
            ' the tree control's PointToScreen. The node must belong to a tree when this is read.
            Dim rect As Rectangle = m_Node.Bounds
            rect.Location = m_Node.TreeControl.PointToScreen(rect.Location)
            Return rect
        End Get
    End Property

    Public Shadows Event DisplayTooltip As EventHandler _
    Implements DevComponents.DotNetBar.ISuperTooltipInfoProvider.DisplayTooltip

    Public Shadows Event HideTooltip As EventHandler _
        Implements DevComponents.DotNetBar.ISuperTooltipInfoProvider.HideTooltip
    ''' <summary>
    ''' Show and Hide only raise the events, and nothing appears unless a handler is attached.
    ''' </summary>
    Public Sub Show()
        RaiseEvent DisplayTooltip(Me, New EventArgs())
    End Sub

    Public Sub Hide()
        RaiseEvent HideTooltip(Me, New EventArgs())
    End Sub

#End Region
End Class
