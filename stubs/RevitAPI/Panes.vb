' Stand-in for Revit's API (Autodesk.Revit.UI: dockable panes and the ribbon), written for this
' project's tests. WPF objects (the pane's FrameworkElement, the buttons' images) are kept in
' fields typed Object so that these classes also work under Mono, which has no WPF; only the
' properties typed with WPF classes need WPF, when they are called.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI.Events

Namespace Autodesk.Revit.UI

    ''' <summary>Identifies a dockable pane.</summary>
    Public Class DockablePaneId
        Public Sub New(guid As Guid)
            Me.Guid = guid
        End Sub

        Public ReadOnly Property Guid As Guid
    End Class

    ''' <summary>A registered dockable pane, which remembers whether it is shown.</summary>
    Public Class DockablePane
        Private ReadOnly s As UISession
        Private shown As Boolean = True

        Friend Sub New(s As UISession, id As DockablePaneId, data As DockablePaneProviderData)
            Me.s = s
            Me.Id = id
            Me.Data = data
        End Sub

        Public ReadOnly Property Id As DockablePaneId
        ''' <summary>What the provider set up at registration (host).</summary>
        Public ReadOnly Property Data As DockablePaneProviderData

        Public Sub Show()
            SetShown(True)
        End Sub

        Public Sub Hide()
            SetShown(False)
        End Sub

        Public Function IsShown() As Boolean
            Return shown
        End Function

        ''' <summary>The user clicks into (True) or out of (False) the pane (host): raises DockableFrameFocusChanged.</summary>
        Public Sub ChangeFocus(gained As Boolean)
            s.Raise("DockableFrameFocusChanged", New DockableFrameFocusChangedEventArgs(Id, gained))
        End Sub

        Private Sub SetShown(value As Boolean)
            If shown = value Then Return
            shown = value
            s.Raise("DockableFrameVisibilityChanged", New DockableFrameVisibilityChangedEventArgs(Id, value))
        End Sub
    End Class

    ''' <summary>Where a pane docks.</summary>
    Public Enum DockPosition
        Top = 56
        Left = 57
        Right = 58
        Bottom = 59
        Tabbed = 62
        Floating = 1
    End Enum

    ''' <summary>The initial placement of a pane.</summary>
    Public Class DockablePaneState
        Private floating As Rectangle

        Public Property DockPosition As DockPosition

        Public Sub SetFloatingRectangle(rect As Rectangle)
            floating = rect
        End Sub

        Public Function GetFloatingRectangle() As Rectangle
            Return floating
        End Function
    End Class

    ''' <summary>What a pane provider sets up: its WPF content and initial state.</summary>
    Public Class DockablePaneProviderData
        Private element As Object

        Friend Sub New()
        End Sub

        ''' <summary>The pane's WPF content.</summary>
        Public Property FrameworkElement As System.Windows.FrameworkElement
            Get
                Return CType(element, System.Windows.FrameworkElement)
            End Get
            Set(value As System.Windows.FrameworkElement)
                element = value
            End Set
        End Property

        Public ReadOnly Property InitialState As New DockablePaneState()
    End Class

    ''' <summary>Provides a dockable pane's content (a WPF page of the add-in).</summary>
    Public Interface IDockablePaneProvider
        Sub SetupDockablePane(data As DockablePaneProviderData)
    End Interface

    ''' <summary>A panel on the add-ins ribbon tab, keeping its buttons.</summary>
    Public Class RibbonPanel
        Private ReadOnly items As New List(Of RibbonItem)

        Friend Sub New(name As String)
            Me.Name = name
        End Sub

        Public ReadOnly Property Name As String

        ''' <summary>Adds a button made from the data (its tooltip as set so far).</summary>
        Public Function AddItem(itemData As RibbonItemData) As RibbonItem
            Dim data = CType(itemData, PushButtonData)
            Dim button As New PushButton(data.Name, data.Text, data.AssemblyName, data.ClassName) With {.ToolTip = data.ToolTip}
            items.Add(button)
            Return button
        End Function

        Public Function GetItems() As IList(Of RibbonItem)
            Return items.ToList()
        End Function
    End Class

    ''' <summary>The description of a ribbon item to create.</summary>
    Public Class RibbonItemData
        Friend Sub New(name As String)
            Me.Name = name
        End Sub

        Public ReadOnly Property Name As String
        Public Property ToolTip As String = ""
    End Class

    ''' <summary>The description of a button that runs an external command class.</summary>
    Public Class PushButtonData
        Inherits RibbonItemData

        Public Sub New(name As String, text As String, assemblyName As String, className As String)
            MyBase.New(name)
            Me.Text = text
            Me.AssemblyName = assemblyName
            Me.ClassName = className
        End Sub

        Public ReadOnly Property Text As String
        Public ReadOnly Property AssemblyName As String
        Public ReadOnly Property ClassName As String
    End Class

    ''' <summary>An item on a ribbon panel.</summary>
    Public Class RibbonItem
        Friend Sub New(name As String, text As String)
            Me.Name = name
            ItemText = text
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property ItemText As String
        Public Property ToolTip As String = ""
    End Class

    ''' <summary>A ribbon button; the host runs ClassName from AssemblyName when it is pressed.</summary>
    Public Class PushButton
        Inherits RibbonItem
        Private large As Object
        Private small As Object

        Friend Sub New(name As String, text As String, assemblyName As String, className As String)
            MyBase.New(name, text)
            Me.AssemblyName = assemblyName
            Me.ClassName = className
        End Sub

        Public ReadOnly Property AssemblyName As String
        Public ReadOnly Property ClassName As String

        Public Property LargeImage As System.Windows.Media.ImageSource
            Get
                Return CType(large, System.Windows.Media.ImageSource)
            End Get
            Set(value As System.Windows.Media.ImageSource)
                large = value
            End Set
        End Property

        Public Property Image As System.Windows.Media.ImageSource
            Get
                Return CType(small, System.Windows.Media.ImageSource)
            End Get
            Set(value As System.Windows.Media.ImageSource)
                small = value
            End Set
        End Property
    End Class

End Namespace
