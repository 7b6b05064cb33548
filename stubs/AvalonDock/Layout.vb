' Small working replacement for the layout model of the docking library AvalonDock, which is not
' served here; written from the program's callers (View/MainWindow.xaml and MainWindow.xaml.vb).
' It holds the layout elements that MainWindow.xaml nests, the show, hide and auto-hide state of
' the anchorables, and Descendents(). Every change is reported to the LayoutRoot, so that the
' DockingManager showing the layout follows it.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.Windows.Media

Namespace AvalonDock.Layout

    ''' <summary>Base of all layout elements: knows its parent and reports changes to the root.</summary>
    Public MustInherit Class LayoutElement
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Friend Property Parent As LayoutElement

        Friend ReadOnly Property Root As LayoutRoot
            Get
                Dim element As LayoutElement = Me
                While element.Parent IsNot Nothing
                    element = element.Parent
                End While
                Return TryCast(element, LayoutRoot)
            End Get
        End Property

        ''' <summary>The direct children, in order.</summary>
        Friend Overridable ReadOnly Property ChildElements As IEnumerable(Of LayoutElement)
            Get
                Return Enumerable.Empty(Of LayoutElement)()
            End Get
        End Property

        Friend Overridable Sub RemoveChild(child As LayoutElement)
        End Sub

        Protected Sub OnPropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

        ''' <summary>Tells the root (and so the DockingManager) that what is shown has changed.</summary>
        Friend Sub NotifyLayoutChanged()
            Dim layoutRoot = Root
            If layoutRoot IsNot Nothing Then layoutRoot.RaiseLayoutChanged()
        End Sub
    End Class

    ''' <summary>Child list of a layout container: sets the parent of each element added.</summary>
    Public Class LayoutElementCollection(Of T As LayoutElement)
        Inherits Collection(Of T)

        Private ReadOnly _owner As LayoutElement

        Friend Sub New(owner As LayoutElement)
            _owner = owner
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As T)
            MyBase.InsertItem(index, item)
            item.Parent = _owner
            _owner.NotifyLayoutChanged()
        End Sub

        Protected Overrides Sub SetItem(index As Integer, item As T)
            Items(index).Parent = Nothing
            MyBase.SetItem(index, item)
            item.Parent = _owner
            _owner.NotifyLayoutChanged()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Items(index).Parent = Nothing
            MyBase.RemoveItem(index)
            _owner.NotifyLayoutChanged()
        End Sub

        Protected Overrides Sub ClearItems()
            For Each element In Items
                element.Parent = Nothing
            Next
            MyBase.ClearItems()
            _owner.NotifyLayoutChanged()
        End Sub
    End Class

    ''' <summary>Top of the layout; holds the root panel.</summary>
    <ContentProperty("RootPanel")>
    Public Class LayoutRoot
        Inherits LayoutElement

        Private _rootPanel As LayoutPanel

        ''' <summary>Raised on every change of what the layout shows.</summary>
        Friend Event LayoutChanged As EventHandler

        Public Property RootPanel As LayoutPanel
            Get
                Return _rootPanel
            End Get
            Set(value As LayoutPanel)
                If _rootPanel IsNot Nothing Then _rootPanel.Parent = Nothing
                _rootPanel = value
                If _rootPanel IsNot Nothing Then _rootPanel.Parent = Me
                RaiseLayoutChanged()
            End Set
        End Property

        Friend Overrides ReadOnly Property ChildElements As IEnumerable(Of LayoutElement)
            Get
                If _rootPanel Is Nothing Then Return Enumerable.Empty(Of LayoutElement)()
                Return {CType(_rootPanel, LayoutElement)}
            End Get
        End Property

        Friend Overrides Sub RemoveChild(child As LayoutElement)
            If child Is _rootPanel Then RootPanel = Nothing
        End Sub

        Friend Sub RaiseLayoutChanged()
            RaiseEvent LayoutChanged(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>Places its children side by side (Horizontal) or one above the other (Vertical).</summary>
    <ContentProperty("Children")>
    Public Class LayoutPanel
        Inherits LayoutElement

        Private _orientation As Orientation = Orientation.Horizontal

        Public Sub New()
            Children = New LayoutElementCollection(Of LayoutElement)(Me)
        End Sub

        Public ReadOnly Property Children As LayoutElementCollection(Of LayoutElement)

        Public Property Orientation As Orientation
            Get
                Return _orientation
            End Get
            Set(value As Orientation)
                _orientation = value
                NotifyLayoutChanged()
            End Set
        End Property

        Friend Overrides ReadOnly Property ChildElements As IEnumerable(Of LayoutElement)
            Get
                Return Children
            End Get
        End Property

        Friend Overrides Sub RemoveChild(child As LayoutElement)
            Children.Remove(child)
        End Sub
    End Class

    ''' <summary>Pane of documents.</summary>
    <ContentProperty("Children")>
    Public Class LayoutDocumentPane
        Inherits LayoutElement

        Public Sub New()
            Children = New LayoutElementCollection(Of LayoutDocument)(Me)
        End Sub

        Public ReadOnly Property Children As LayoutElementCollection(Of LayoutDocument)

        Friend Overrides ReadOnly Property ChildElements As IEnumerable(Of LayoutElement)
            Get
                Return Children
            End Get
        End Property

        Friend Overrides Sub RemoveChild(child As LayoutElement)
            Children.Remove(TryCast(child, LayoutDocument))
        End Sub
    End Class

    ''' <summary>Pane of anchorables; DockHeight is its height in a vertical panel.</summary>
    <ContentProperty("Children")>
    Public Class LayoutAnchorablePane
        Inherits LayoutElement

        Private _dockHeight As New GridLength(1.0, GridUnitType.Star)

        Public Sub New()
            Children = New LayoutElementCollection(Of LayoutAnchorable)(Me)
        End Sub

        Public ReadOnly Property Children As LayoutElementCollection(Of LayoutAnchorable)

        Public Property DockHeight As GridLength
            Get
                Return _dockHeight
            End Get
            Set(value As GridLength)
                _dockHeight = value
                NotifyLayoutChanged()
            End Set
        End Property

        Friend Overrides ReadOnly Property ChildElements As IEnumerable(Of LayoutElement)
            Get
                Return Children
            End Get
        End Property

        Friend Overrides Sub RemoveChild(child As LayoutElement)
            Children.Remove(TryCast(child, LayoutAnchorable))
        End Sub
    End Class

    ''' <summary>A document or anchorable: the user's content with its id, title and icon.</summary>
    <ContentProperty("Content")>
    Public MustInherit Class LayoutContent
        Inherits LayoutElement

        Private _title As String
        Private _iconSource As ImageSource
        Private _content As Object
        Private _isActive As Boolean

        Public Property ContentId As String

        Public Property CanClose As Boolean = True

        Public Property Title As String
            Get
                Return _title
            End Get
            Set(value As String)
                _title = value
                OnPropertyChanged(NameOf(Title))
            End Set
        End Property

        Public Property IconSource As ImageSource
            Get
                Return _iconSource
            End Get
            Set(value As ImageSource)
                _iconSource = value
                OnPropertyChanged(NameOf(IconSource))
            End Set
        End Property

        Public Property Content As Object
            Get
                Return _content
            End Get
            Set(value As Object)
                _content = value
                NotifyLayoutChanged()
            End Set
        End Property

        ''' <summary>One content of the layout is active at a time; its tab is the selected one.</summary>
        Public Property IsActive As Boolean
            Get
                Return _isActive
            End Get
            Set(value As Boolean)
                If _isActive = value Then Return
                _isActive = value
                If value AndAlso Root IsNot Nothing Then
                    For Each other In Root.Descendents().OfType(Of LayoutContent)()
                        If other IsNot Me Then other.IsActive = False
                    Next
                End If
                OnPropertyChanged(NameOf(IsActive))
            End Set
        End Property
    End Class

    Public Class LayoutDocument
        Inherits LayoutContent
    End Class

    ''' <summary>
    ''' A pane that can be hidden and auto-hidden. A hidden anchorable remembers whether it was
    ''' auto-hidden and comes back so on Show, as it goes back to its former place.
    ''' </summary>
    Public Class LayoutAnchorable
        Inherits LayoutContent

        Private _canAutoHide As Boolean = True
        Private _isHidden As Boolean
        Private _isAutoHidden As Boolean

        Public Property CanAutoHide As Boolean
            Get
                Return _canAutoHide
            End Get
            Set(value As Boolean)
                _canAutoHide = value
                NotifyLayoutChanged()
            End Set
        End Property

        Public ReadOnly Property IsHidden As Boolean
            Get
                Return _isHidden
            End Get
        End Property

        Public ReadOnly Property IsAutoHidden As Boolean
            Get
                Return _isAutoHidden AndAlso Not _isHidden
            End Get
        End Property

        Public Sub Hide()
            If _isHidden Then Return
            _isHidden = True
            IsActive = False
            NotifyLayoutChanged()
        End Sub

        Public Sub Show()
            If Not _isHidden Then Return
            _isHidden = False
            NotifyLayoutChanged()
        End Sub

        ''' <summary>Docks an auto-hidden pane, or auto-hides a docked one. A hidden pane stays as it is.</summary>
        Public Sub ToggleAutoHide()
            If _isHidden Then Return
            _isAutoHidden = Not _isAutoHidden
            NotifyLayoutChanged()
        End Sub

        ''' <summary>Stored state, as the XmlLayoutSerializer writes and reads it.</summary>
        Friend ReadOnly Property AutoHideState As Boolean
            Get
                Return _isAutoHidden
            End Get
        End Property

        Friend Sub SetState(hidden As Boolean, autoHidden As Boolean)
            _isHidden = hidden
            _isAutoHidden = autoHidden
            NotifyLayoutChanged()
        End Sub
    End Class

    Public Module LayoutExtensions
        ''' <summary>All elements below the given one, depth first, each parent before its children.</summary>
        <Extension>
        Public Iterator Function Descendents(element As LayoutElement) As IEnumerable(Of LayoutElement)
            If element Is Nothing Then Return
            For Each child In element.ChildElements.ToList()
                Yield child
                For Each nested In child.Descendents()
                    Yield nested
                Next
            Next
        End Function
    End Module

End Namespace
