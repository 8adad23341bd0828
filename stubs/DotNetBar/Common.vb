' Stand-in for the DotNetBar enumerations, ElementStyle, StyleManager and Metro color parameters,
' written for this project: plain data the add-in's designers and code set, built on WinForms types.
Imports System.ComponentModel

Namespace DevComponents.DotNetBar

    ''' Colour scheme of a SuperTooltip.
    Public Enum eTooltipColor
        [Default]
        Info
        LightOrange
    End Enum

    ''' Overall visual style of a StyleManager.
    Public Enum eStyle
        Office2007Blue
        Office2007Silver
        Office2007Black
        Metro
    End Enum

    ''' Side of the control the tabs are on.
    Public Enum eTabStripAlignment
        Top
        Bottom
        Left
        Right
    End Enum

    ''' Look of a SuperTabControl's tabs.
    Public Enum eSuperTabStyle
        Office2007
        OfficeMobile2014
    End Enum

    ''' Style of a bar or text box (the add-in only casts numbers to it).
    Public Enum eDotNetBarStyle
        [Default] = 0
    End Enum

    ''' Keyboard shortcut of a button; the values are System.Windows.Forms.Keys values.
    Public Enum eShortcut
        None = 0
    End Enum

    ''' Corner shape of a style.
    Public Enum eCornerType
        Inherit
        Square
        Rounded
    End Enum

    ''' Text alignment inside a style.
    Public Enum eStyleTextAlignment
        Near
        Center
        Far
    End Enum

    ''' Border line of a style.
    Public Enum eStyleBorderType
        None
        Solid
        Dash
        Dot
    End Enum

    ''' Where a LabelX draws its image.
    Public Enum eImagePosition
        Left
        Right
        Top
        Bottom
    End Enum

    ''' Kind of Bar.
    Public Enum eBarType
        Toolbar
        MenuBar
        StatusBar
    End Enum

    ''' Colour table of a ButtonItem (the add-in also casts 0, 2 and 4 to it).
    Public Enum eButtonColor
        None = 0
        Flat = 1
        Magenta = 5
    End Enum

    ''' Kind of progress display.
    Public Enum eProgressItemType
        Standard
        Marquee
    End Enum

    ''' Animation of a Balloon alert.
    Public Enum eAlertAnimation
        None
        BottomToTop
        TopToBottom
        LeftToRight
        RightToLeft
    End Enum

    ''' Look of a Balloon.
    Public Enum eBallonStyle
        Balloon
        Alert
        Office2007Alert
    End Enum

    ''' What caused a change.
    Public Enum eEventSource
        Code
        Mouse
        Keyboard
    End Enum

    ''' Named colour of the colour scheme.
    Public Enum eColorSchemePart
        None
        PanelBackground
        PanelBackground2
        BarDockedBorder
        ItemText
        ItemPressedBackground
        ItemPressedBackground2
        PanelBorder
        PanelText
    End Enum

    ''' Border of an ExpandablePanel style.
    Public Enum eBorderType
        None
        SingleLine
        RaisedInner
    End Enum

    ''' Visual style data: used as a control's BackgroundStyle and as a tree node's Style.
    Public Class ElementStyle
        Inherits Component
        Public Property [Class] As String = ""
        Public Property Name As String = ""
        Public Property Description As String = ""
        Public Property CornerType As eCornerType = eCornerType.Inherit
        Public Property CornerDiameter As Integer
        Public Property Font As Font
        Public Property TextColor As Color = Color.Empty
        Public Property BackColor As Color = Color.Empty
        Public Property BackColor2 As Color = Color.Empty
        Public Property BackColorGradientAngle As Integer
        Public Property BorderColor As Color = Color.Empty
        Public Property BorderTop As eStyleBorderType
        Public Property BorderBottom As eStyleBorderType
        Public Property BorderLeft As eStyleBorderType
        Public Property BorderRight As eStyleBorderType
        Public Property BorderTopWidth As Integer
        Public Property BorderBottomWidth As Integer
        Public Property BorderLeftWidth As Integer
        Public Property BorderRightWidth As Integer
        Public Property PaddingTop As Integer
        Public Property PaddingBottom As Integer
        Public Property PaddingLeft As Integer
        Public Property PaddingRight As Integer
        Public Property TextLineAlignment As eStyleTextAlignment
        Public Property WordWrap As Boolean
    End Class

    ''' Styles kept by a control (AdvTree.Styles).
    Public Class ElementStyleCollection
        Inherits System.Collections.ObjectModel.Collection(Of ElementStyle)
    End Class

    ''' Application-wide style component; here it only keeps its settings.
    Public Class StyleManager
        Inherits Component
        ''' Creates the manager and adds it to the form's components.
        Public Sub New(container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub
        Public Property ManagerStyle As eStyle
        Public Property MetroColorParameters As Metro.ColorTables.MetroColorGeneratorParameters
    End Class

    ''' Arguments of a click on a link inside tooltip markup.
    Public Class MarkupLinkClickEventArgs
        Inherits EventArgs
    End Class

End Namespace

Namespace DevComponents.DotNetBar.Metro.ColorTables

    ''' The two colours a Metro colour scheme is generated from.
    Public Class MetroColorGeneratorParameters
        ''' Keeps the canvas and base colours.
        Public Sub New(canvasColor As Color, baseColor As Color)
            Me.CanvasColor = canvasColor
            Me.BaseColor = baseColor
        End Sub
        Public Property CanvasColor As Color
        Public Property BaseColor As Color
    End Class

End Namespace

Namespace DevComponents.Editors
    ''' Marks the editors namespace, which the add-in imports but does not use.
    Friend NotInheritable Class EditorsNamespace
    End Class
End Namespace
