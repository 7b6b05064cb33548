' Plain stand-in for the property attributes of the control library Common.WpfCustomControlLib,
' which is not to be had; written from the program's caller (Models/ClippingValues.vb). The
' stand-in SimplePropertyGrid reads them.

Namespace Common.WpfCustomControlLib.SimplePropertyGrid

    ''' <summary>Position of a property within its category in the SimplePropertyGrid.</summary>
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=False)>
    Public NotInheritable Class PropertyOrderAttribute
        Inherits Attribute

        Public Sub New(order As Integer)
            Me.Order = order
        End Sub

        Public ReadOnly Property Order As Integer
    End Class

    ''' <summary>
    ''' Names the Boolean property that a property depends on: the SimplePropertyGrid enables the
    ''' property's editor only while that one is True.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=False)>
    Public NotInheritable Class DependsOnAttribute
        Inherits Attribute

        Public Sub New(propertyName As String)
            Me.PropertyName = propertyName
        End Sub

        Public ReadOnly Property PropertyName As String
    End Class

End Namespace
