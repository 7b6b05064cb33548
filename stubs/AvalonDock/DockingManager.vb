' Small working replacement for the DockingManager control of the docking library AvalonDock,
' which is not served here; written from the program's callers (View/MainWindow.xaml and
' MainWindow.xaml.vb). It shows the contents of its Layout: panels as grids with splitters, a pane
' as its one content (with a title bar) or as tabs, auto-hidden anchorables as buttons in a strip at
' the bottom, hidden ones not at all. It builds the view anew whenever the layout changes.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports AvalonDock.Layout

Namespace AvalonDock

    <System.Windows.Markup.ContentProperty("Layout")>
    Public Class DockingManager
        Inherits ContentControl

        Private _layout As LayoutRoot
        ''' <summary>The hosts of the user contents in the current view; emptied before each rebuild.</summary>
        Private ReadOnly _hosts As New List(Of ContentControl)

        Public Property Layout As LayoutRoot
            Get
                Return _layout
            End Get
            Set(value As LayoutRoot)
                If _layout IsNot Nothing Then RemoveHandler _layout.LayoutChanged, AddressOf OnLayoutChanged
                _layout = value
                If _layout IsNot Nothing Then AddHandler _layout.LayoutChanged, AddressOf OnLayoutChanged
                RebuildView()
            End Set
        End Property

        Private Sub OnLayoutChanged(sender As Object, e As EventArgs)
            RebuildView()
        End Sub

        Private Sub RebuildView()
            ' A user content can have one parent only, so the old hosts let go of theirs first.
            For Each host In _hosts
                host.Content = Nothing
            Next
            _hosts.Clear()
            If _layout Is Nothing OrElse _layout.RootPanel Is Nothing Then
                Content = Nothing
                Return
            End If

            Dim view As New DockPanel()
            Dim strip As New WrapPanel()
            For Each anchorable In _layout.Descendents().OfType(Of LayoutAnchorable)()
                ' Every auto-hidden anchorable gets its button in one strip at the bottom,
                ' whatever side it was docked on; AvalonDock instead puts it on the side of the
                ' window where it was docked.
                If anchorable.IsAutoHidden Then strip.Children.Add(CreateAutoHideButton(anchorable))
            Next
            If strip.Children.Count > 0 Then
                DockPanel.SetDock(strip, Dock.Bottom)
                view.Children.Add(strip)
            End If
            Dim main = BuildElement(_layout.RootPanel)
            If main IsNot Nothing Then view.Children.Add(main)
            Content = view
        End Sub

        Private Shared Function IsShown(content As LayoutContent) As Boolean
            Dim anchorable = TryCast(content, LayoutAnchorable)
            Return anchorable Is Nothing OrElse (Not anchorable.IsHidden AndAlso Not anchorable.IsAutoHidden)
        End Function

        Private Function BuildElement(element As LayoutElement) As UIElement
            Dim panel = TryCast(element, LayoutPanel)
            If panel IsNot Nothing Then Return BuildPanel(panel)
            Dim contents = element.ChildElements.OfType(Of LayoutContent)().Where(AddressOf IsShown).ToList()
            If contents.Count = 0 Then Return Nothing
            ' A single shown content gets a title bar and no tab, even in a document pane, where
            ' AvalonDock always shows a tab strip.
            If contents.Count = 1 Then Return BuildContentView(contents(0))
            Dim tabs As New TabControl()
            For Each layoutContent In contents
                Dim tab As New TabItem() With {.Content = BuildContentView(layoutContent)}
                tab.SetBinding(HeaderedContentControl.HeaderProperty, New Binding(NameOf(LayoutContent.Title)) With {.Source = layoutContent})
                tab.SetBinding(TabItem.IsSelectedProperty, New Binding(NameOf(LayoutContent.IsActive)) With {.Source = layoutContent, .Mode = BindingMode.TwoWay})
                tabs.Items.Add(tab)
            Next
            Return tabs
        End Function

        Private Function BuildPanel(panel As LayoutPanel) As UIElement
            Dim parts As New List(Of Tuple(Of LayoutElement, UIElement))
            For Each child In panel.Children
                Dim part = BuildElement(child)
                If part IsNot Nothing Then parts.Add(Tuple.Create(child, part))
            Next
            If parts.Count = 0 Then Return Nothing

            Dim vertical = panel.Orientation = Orientation.Vertical
            Dim grid As New Grid()
            For index = 0 To parts.Count - 1
                If index > 0 Then
                    ' A splitter between two parts.
                    Dim splitter As New GridSplitter() With {
                        .HorizontalAlignment = HorizontalAlignment.Stretch,
                        .VerticalAlignment = VerticalAlignment.Stretch,
                        .ResizeBehavior = GridResizeBehavior.PreviousAndNext}
                    AddPart(grid, splitter, New GridLength(4.0), vertical)
                End If
                Dim size As New GridLength(1.0, GridUnitType.Star)
                Dim pane = TryCast(parts(index).Item1, LayoutAnchorablePane)
                ' Only a vertical panel reads a pane's DockHeight; in a horizontal panel each part
                ' gets one star, as this stub has no DockWidth, unlike AvalonDock, which sizes
                ' columns by it.
                If vertical AndAlso pane IsNot Nothing Then size = pane.DockHeight
                AddPart(grid, parts(index).Item2, size, vertical)
            Next
            Return grid
        End Function

        Private Shared Sub AddPart(grid As Grid, part As UIElement, size As GridLength, vertical As Boolean)
            If vertical Then
                grid.RowDefinitions.Add(New RowDefinition() With {.Height = size})
                Grid.SetRow(part, grid.RowDefinitions.Count - 1)
            Else
                grid.ColumnDefinitions.Add(New ColumnDefinition() With {.Width = size})
                Grid.SetColumn(part, grid.ColumnDefinitions.Count - 1)
            End If
            grid.Children.Add(part)
        End Sub

        ''' <summary>
        ''' Title bar over the user content. The title bar's DataContext is the layout content; the
        ''' user content keeps the DataContext it inherits from the manager.
        ''' </summary>
        Private Function BuildContentView(layoutContent As LayoutContent) As UIElement
            Dim view As New DockPanel()
            Dim header As New DockPanel() With {.DataContext = layoutContent, .Margin = New Thickness(2)}
            DockPanel.SetDock(header, Dock.Top)

            Dim anchorable = TryCast(layoutContent, LayoutAnchorable)
            If anchorable IsNot Nothing Then
                Dim hideButton As New Button() With {.Content = "x", .ToolTip = "Hide", .Padding = New Thickness(4, 0, 4, 0)}
                AddHandler hideButton.Click, Sub(sender, e) anchorable.Hide()
                DockPanel.SetDock(hideButton, Dock.Right)
                header.Children.Add(hideButton)

                Dim pinButton As New Button() With {
                    .Name = "PART_AutoHidePin", .Content = "_", .ToolTip = "Auto Hide", .Padding = New Thickness(4, 0, 4, 0),
                    .Visibility = If(anchorable.CanAutoHide, Visibility.Visible, Visibility.Collapsed)}
                AddHandler pinButton.Click, Sub(sender, e) anchorable.ToggleAutoHide()
                DockPanel.SetDock(pinButton, Dock.Right)
                header.Children.Add(pinButton)
            End If

            Dim icon As New Image() With {.Width = 16, .Height = 16, .Margin = New Thickness(0, 0, 4, 0)}
            icon.SetBinding(Image.SourceProperty, New Binding(NameOf(LayoutContent.IconSource)) With {.Source = layoutContent})
            DockPanel.SetDock(icon, Dock.Left)
            header.Children.Add(icon)
            Dim title As New TextBlock() With {.VerticalAlignment = VerticalAlignment.Center}
            title.SetBinding(TextBlock.TextProperty, New Binding(NameOf(LayoutContent.Title)) With {.Source = layoutContent})
            header.Children.Add(title)
            view.Children.Add(header)

            Dim host As New ContentControl() With {.Content = layoutContent.Content}
            _hosts.Add(host)
            view.Children.Add(host)
            Return view
        End Function

        ''' <summary>Button in the bottom strip for an auto-hidden anchorable; a click docks it again.</summary>
        Private Shared Function CreateAutoHideButton(anchorable As LayoutAnchorable) As Button
            Dim button As New Button() With {.Margin = New Thickness(2), .Padding = New Thickness(6, 1, 6, 1), .DataContext = anchorable}
            button.SetBinding(ContentControl.ContentProperty, New Binding(NameOf(LayoutContent.Title)) With {.Source = anchorable})
            AddHandler button.Click,
                Sub(sender, e)
                    ' A click docks the anchorable again; in AvalonDock a click on an auto-hidden
                    ' anchorable only slides it out over the layout, and it stays auto-hidden.
                    anchorable.ToggleAutoHide()
                    anchorable.IsActive = True
                End Sub
            Return button
        End Function
    End Class

End Namespace
