' Small working replacement for the SimplePropertyGrid control of the control library
' Common.WpfCustomControlLib, which is not to be had; written from the program's callers
' (View/ClippingPropertyGridPanel.xaml and .xaml.vb, Models/ClippingValues.vb). It lists the
' browsable properties of SelectedObject by category (in the order the categories first appear),
' within a category by PropertyOrder, each with its display name and description, and edits them:
' a check box for a Boolean, a text box bound two-way for any other value. A property marked
' DependsOn is editable only while the Boolean property it names is True.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Namespace Common.WpfCustomControlLib.SimplePropertyGrid

    Public Class SimplePropertyGrid
        Inherits ContentControl

        Public Shared ReadOnly SelectedObjectProperty As DependencyProperty =
            DependencyProperty.Register(NameOf(SelectedObject), GetType(Object), GetType(SimplePropertyGrid),
                                        New PropertyMetadata(Nothing, AddressOf OnSelectedObjectChanged))

        ''' <summary>The grids alive, for RefreshAllLocalization.</summary>
        Private Shared ReadOnly Instances As New List(Of WeakReference(Of SimplePropertyGrid))

        Public Sub New()
            SyncLock Instances
                Instances.RemoveAll(Function(reference) GetGrid(reference) Is Nothing)
                Instances.Add(New WeakReference(Of SimplePropertyGrid)(Me))
            End SyncLock
        End Sub

        Public Property SelectedObject As Object
            Get
                Return GetValue(SelectedObjectProperty)
            End Get
            Set(value As Object)
                SetValue(SelectedObjectProperty, value)
            End Set
        End Property

        Private Shared Sub OnSelectedObjectChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            CType(d, SimplePropertyGrid).Refresh()
        End Sub

        Private Shared Function GetGrid(reference As WeakReference(Of SimplePropertyGrid)) As SimplePropertyGrid
            Dim grid As SimplePropertyGrid = Nothing
            If reference.TryGetTarget(grid) Then Return grid
            Return Nothing
        End Function

        ''' <summary>Builds the rows anew, reading names, categories and descriptions again.</summary>
        Public Sub Refresh()
            Dim target = SelectedObject
            If target Is Nothing Then
                Content = Nothing
                Return
            End If

            Dim properties = TypeDescriptor.GetProperties(target).Cast(Of PropertyDescriptor)().Where(Function(p) p.IsBrowsable).ToList()
            Dim categories = properties.Select(Function(p) p.Category).Distinct().ToList()
            Dim ordered = properties.OrderBy(Function(p) categories.IndexOf(p.Category)).ThenBy(AddressOf GetOrder).ToList()

            Dim rows As New Grid() With {.Margin = New Thickness(2)}
            rows.ColumnDefinitions.Add(New ColumnDefinition() With {.Width = GridLength.Auto})
            rows.ColumnDefinitions.Add(New ColumnDefinition() With {.Width = New GridLength(1.0, GridUnitType.Star)})
            Dim category As String = Nothing
            For Each descriptor In ordered
                If Not String.Equals(descriptor.Category, category, StringComparison.Ordinal) Then
                    category = descriptor.Category
                    Dim header As New TextBlock() With {.Text = category, .FontWeight = FontWeights.Bold, .Margin = New Thickness(2, 6, 2, 2)}
                    AddRow(rows, header, Nothing)
                End If
                Dim label As New TextBlock() With {
                    .Text = descriptor.DisplayName, .ToolTip = NullIfEmpty(descriptor.Description),
                    .Margin = New Thickness(8, 2, 6, 2), .VerticalAlignment = VerticalAlignment.Center}
                AddRow(rows, label, CreateEditor(target, descriptor, properties))
            Next
            Content = New ScrollViewer() With {.Content = rows, .VerticalScrollBarVisibility = ScrollBarVisibility.Auto}
        End Sub

        ''' <summary>Refreshes every SimplePropertyGrid alive, after a change of language.</summary>
        Public Shared Sub RefreshAllLocalization()
            Dim grids As List(Of SimplePropertyGrid)
            SyncLock Instances
                Instances.RemoveAll(Function(reference) GetGrid(reference) Is Nothing)
                grids = Instances.Select(AddressOf GetGrid).Where(Function(grid) grid IsNot Nothing).ToList()
            End SyncLock
            For Each grid In grids
                grid.Refresh()
            Next
        End Sub

        Private Shared Function GetOrder(descriptor As PropertyDescriptor) As Integer
            Dim order = TryCast(descriptor.Attributes(GetType(PropertyOrderAttribute)), PropertyOrderAttribute)
            Return If(order Is Nothing, Integer.MaxValue, order.Order)
        End Function

        Private Shared Function NullIfEmpty(text As String) As String
            Return If(String.IsNullOrEmpty(text), Nothing, text)
        End Function

        Private Shared Function CreateEditor(target As Object, descriptor As PropertyDescriptor, properties As List(Of PropertyDescriptor)) As FrameworkElement
            Dim valueBinding As New Binding(descriptor.Name) With {
                .Source = target,
                .Mode = If(descriptor.IsReadOnly, BindingMode.OneWay, BindingMode.TwoWay),
                .ConverterCulture = CultureInfo.CurrentCulture}
            Dim editor As FrameworkElement
            If descriptor.PropertyType Is GetType(Boolean) OrElse descriptor.PropertyType Is GetType(Boolean?) Then
                editor = New CheckBox() With {.IsEnabled = Not descriptor.IsReadOnly, .VerticalAlignment = VerticalAlignment.Center}
                editor.SetBinding(CheckBox.IsCheckedProperty, valueBinding)
            Else
                editor = New TextBox() With {.IsReadOnly = descriptor.IsReadOnly}
                editor.SetBinding(TextBox.TextProperty, valueBinding)
            End If
            editor.Margin = New Thickness(2)
            editor.ToolTip = NullIfEmpty(descriptor.Description)

            Dim dependsOn = TryCast(descriptor.Attributes(GetType(DependsOnAttribute)), DependsOnAttribute)
            If dependsOn IsNot Nothing AndAlso
               properties.Any(Function(p) p.Name = dependsOn.PropertyName AndAlso p.PropertyType Is GetType(Boolean)) Then
                editor.SetBinding(UIElement.IsEnabledProperty, New Binding(dependsOn.PropertyName) With {.Source = target, .Mode = BindingMode.OneWay})
            End If
            Return editor
        End Function

        Private Shared Sub AddRow(rows As Grid, label As FrameworkElement, editor As FrameworkElement)
            rows.RowDefinitions.Add(New RowDefinition() With {.Height = GridLength.Auto})
            Dim row = rows.RowDefinitions.Count - 1
            Grid.SetRow(label, row)
            rows.Children.Add(label)
            If editor Is Nothing Then
                Grid.SetColumnSpan(label, 2)
            Else
                Grid.SetRow(editor, row)
                Grid.SetColumn(editor, 1)
                rows.Children.Add(editor)
            End If
        End Sub
    End Class

End Namespace
