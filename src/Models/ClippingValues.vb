' Holds the clipping distances and flags edited in a property grid, grouped by localized
' attributes into surface point, edge point, 2D feature and 3D feature categories. Every property
' setter compares the new value with its backing field, stores it only when it differs, and then
' raises PropertyChanged through OnPropertyChanged with the property's own name, so bound views
' refresh only on real changes. CopyFrom pushes another instance's values through those same
' setters. Clone builds a fresh default instance and fills it with CopyFrom, giving an independent
' copy.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports Common.WpfCustomControlLib.SimplePropertyGrid

Namespace Models
    ''' <summary>Cliping related options.</summary>
    Public Class ClippingValues
        Implements INotifyPropertyChanged


        ' SP Parameters
        Private _ClipSP_H As Double = 2
        Private _ClipSP_V As Double = 3

        ''' <summary>
        ''' The category, display name and description attributes carry resource keys, not text.
        ''' They resolve through LocalizedResource.Lookup when queried, so a key that is absent from
        ''' the application resources is shown literally as the key.
        ''' </summary>
        <Localization.LocalizedCategory("ClipHeader_SurfacePoints")>
        <Localization.LocalizedDisplayName("ClipLabel_Horizontal")>
        <Localization.LocalizedDescription("Clip_SP_Horizontal_ToolTip")>
        <PropertyOrder(1)>
        Public Property ClipSP_H() As Double
            Get
                Return _ClipSP_H
            End Get
            Set(Value As Double)
                ' The guard suppresses redundant notifications, so assigning the current value
                ' raises nothing. Because Double comparison treats NaN as unequal to itself,
                ' assigning Double.NaN raises the event on every assignment.
                If _ClipSP_H = Value Then Exit Property
                _ClipSP_H = Value
                ' The string must match the property name exactly, because listeners that filter
                ' notifications by name would not see the change if the property were renamed
                ' without updating this argument.
                OnPropertyChanged("ClipSP_H")
            End Set
        End Property

        <Localization.LocalizedCategory("ClipHeader_SurfacePoints")>
        <Localization.LocalizedDisplayName("ClipLabel_Vertical")>
        <Localization.LocalizedDescription("Clip_SP_Vertical_ToolTip")>
        <PropertyOrder(2)>
        Public Property ClipSP_V() As Double
            Get
                Return _ClipSP_V
            End Get
            Set(Value As Double)
                If _ClipSP_V = Value Then Exit Property
                _ClipSP_V = Value
                OnPropertyChanged("ClipSP_V")
            End Set
        End Property

        ' EP Parameters
        Private _ClipEP_H As Double = 1.5
        Private _ClipEP_V As Double = 2.5
        Private _ClipEP_Indent As Double = 3.5
        Private _ClipEP_Spacer As Double = 2

        ''' <summary>
        ''' ClipLabel_Horizontal is the same display key used by the surface point, 2D and 3D
        ''' horizontal properties, so only the category and description keys set this one apart in
        ''' the grid.
        ''' </summary>
        <Localization.LocalizedCategory("ClipHeader_EdgePoints")>
        <Localization.LocalizedDisplayName("ClipLabel_Horizontal")>
        <Localization.LocalizedDescription("Clip_EP_Horizontal_ToolTip")>
        <PropertyOrder(1)>
        Public Property ClipEP_H() As Double
            Get
                Return _ClipEP_H
            End Get
            Set(Value As Double)
                ' Like every setter here, this one makes no range check, so zero or negative
                ' distances are stored and announced like any other value.
                If _ClipEP_H = Value Then Exit Property
                _ClipEP_H = Value
                OnPropertyChanged("ClipEP_H")
            End Set
        End Property

        <Localization.LocalizedCategory("ClipHeader_EdgePoints")>
        <Localization.LocalizedDisplayName("ClipLabel_Vertical")>
        <Localization.LocalizedDescription("Clip_EP_Vertical_ToolTip")>
        <PropertyOrder(2)>
        Public Property ClipEP_V() As Double
            Get
                Return _ClipEP_V
            End Get
            Set(Value As Double)
                If _ClipEP_V = Value Then Exit Property
                _ClipEP_V = Value
                OnPropertyChanged("ClipEP_V")
            End Set
        End Property

        ''' <summary>
        ''' Indent and spacer carry orders 3 and 4, after the horizontal and vertical values, yet
        ''' CopyFrom copies them before those two, so the copy order does not follow the display
        ''' order.
        ''' </summary>
        <Localization.LocalizedCategory("ClipHeader_EdgePoints")>
        <Localization.LocalizedDisplayName("ClipLabel_Indent")>
        <Localization.LocalizedDescription("Clip_EP_Indent_ToolTip")>
        <PropertyOrder(3)>
        Public Property ClipEP_Indent() As Double
            Get
                Return _ClipEP_Indent
            End Get
            Set(Value As Double)
                If _ClipEP_Indent = Value Then Exit Property
                _ClipEP_Indent = Value
                OnPropertyChanged("ClipEP_Indent")
            End Set
        End Property

        <Localization.LocalizedCategory("ClipHeader_EdgePoints")>
        <Localization.LocalizedDisplayName("ClipLabel_Spacer")>
        <Localization.LocalizedDescription("Clip_EP_Spacer_ToolTip")>
        <PropertyOrder(4)>
        Public Property ClipEP_Spacer() As Double
            Get
                Return _ClipEP_Spacer
            End Get
            Set(Value As Double)
                If _ClipEP_Spacer = Value Then Exit Property
                _ClipEP_Spacer = Value
                OnPropertyChanged("ClipEP_Spacer")
            End Set
        End Property

        ' 2D Parameters
        Private _Clip2D_H As Double = 2.5
        Private _Clip2D_V As Double = 3
        Private _Clip2DInternal As Double = 1.8
        Private _Clip2DExternal As Double = 2.3
        Private _IsClipPlane As Boolean = False
        ''' <summary>
        ''' The two cylinder flags are declared with the 2D fields, but they are exposed only
        ''' through properties in the 3D features category, and both start False.
        ''' </summary>
        Private _IsCylinderStud As Boolean = False
        Private _IsCylAdapt As Boolean = False

        <Localization.LocalizedCategory("ClipHeader_2DFeatures")>
        <Localization.LocalizedDisplayName("ClipLabel_Horizontal")>
        <Localization.LocalizedDescription("Clip_2D_Horizontal_ToolTip")>
        <PropertyOrder(1)>
        Public Property Clip2D_H() As Double
            Get
                Return _Clip2D_H
            End Get
            Set(Value As Double)
                If _Clip2D_H = Value Then Exit Property
                _Clip2D_H = Value
                OnPropertyChanged("Clip2D_H")
            End Set
        End Property

        <Localization.LocalizedCategory("ClipHeader_2DFeatures")>
        <Localization.LocalizedDisplayName("ClipLabel_Vertical")>
        <Localization.LocalizedDescription("Clip_2D_Vertical_ToolTip")>
        <PropertyOrder(2)>
        Public Property Clip2D_V() As Double
            Get
                Return _Clip2D_V
            End Get
            Set(Value As Double)
                If _Clip2D_V = Value Then Exit Property
                _Clip2D_V = Value
                OnPropertyChanged("Clip2D_V")
            End Set
        End Property

        ''' <summary>
        ''' Within the 2D category the distance properties use orders 1, 2, 4 and 5, leaving 3 for
        ''' IsClipPlane even though it is declared after them. A new property here needs an order
        ''' value that fits this sequence.
        ''' </summary>
        <Localization.LocalizedCategory("ClipHeader_2DFeatures")>
        <Localization.LocalizedDisplayName("ClipLabel_Internal")>
        <Localization.LocalizedDescription("Clip_2D_Internal_ToolTip")>
        <PropertyOrder(4)>
        Public Property Clip2DInternal() As Double
            Get
                Return _Clip2DInternal
            End Get
            Set(Value As Double)
                If _Clip2DInternal = Value Then Exit Property
                _Clip2DInternal = Value
                OnPropertyChanged("Clip2DInternal")
            End Set
        End Property

        <Localization.LocalizedCategory("ClipHeader_2DFeatures")>
        <Localization.LocalizedDisplayName("ClipLabel_External")>
        <Localization.LocalizedDescription("Clip_2D_External_ToolTip")>
        <PropertyOrder(5)>
        Public Property Clip2DExternal() As Double
            Get
                Return _Clip2DExternal
            End Get
            Set(Value As Double)
                If _Clip2DExternal = Value Then Exit Property
                _Clip2DExternal = Value
                OnPropertyChanged("Clip2DExternal")
            End Set
        End Property

        <Localization.LocalizedCategory("ClipHeader_2DFeatures")>
        <Localization.LocalizedDisplayName("Check_ClipPlane")>
        <Localization.LocalizedDescription("Check_ClipPlane_ToolTip")>
        <PropertyOrder(3)>
        Public Property IsClipPlane() As Boolean
            Get
                Return _IsClipPlane
            End Get
            Set(Value As Boolean)
                If _IsClipPlane = Value Then Exit Property
                _IsClipPlane = Value
                OnPropertyChanged("IsClipPlane")
            End Set
        End Property
        ' 3D Parameters
        Private _Clip3D_H As Double = 10
        Private _Clip3D_V As Double = 10
        Private _CylInternal As Double = 8
        Private _CylExternal As Double = 9


        <Localization.LocalizedCategory("ClipHeader_3DFeatures")>
        <Localization.LocalizedDisplayName("ClipLabel_Horizontal")>
        <Localization.LocalizedDescription("Clip_3D_Horizontal_ToolTip")>
        <PropertyOrder(1)>
        Public Property Clip3D_H() As Double
            Get
                Return _Clip3D_H
            End Get
            Set(Value As Double)
                If _Clip3D_H = Value Then Exit Property
                _Clip3D_H = Value
                OnPropertyChanged("Clip3D_H")
            End Set
        End Property

        <Localization.LocalizedCategory("ClipHeader_3DFeatures")>
        <Localization.LocalizedDisplayName("ClipLabel_Vertical")>
        <Localization.LocalizedDescription("Clip_3D_Vertical_ToolTip")>
        <PropertyOrder(2)>
        Public Property Clip3D_V() As Double
            Get
                Return _Clip3D_V
            End Get
            Set(Value As Double)
                If _Clip3D_V = Value Then Exit Property
                _Clip3D_V = Value
                OnPropertyChanged("Clip3D_V")
            End Set
        End Property

        ''' <summary>
        ''' CylInternal and CylExternal break the Clip3D_ naming, but their resource keys still use
        ''' the Clip_3D_ prefix, so searching by property name and searching by key give different
        ''' results.
        ''' </summary>
        <Localization.LocalizedCategory("ClipHeader_3DFeatures")>
        <Localization.LocalizedDisplayName("ClipLabel_Internal")>
        <Localization.LocalizedDescription("Clip_3D_Internal_ToolTip")>
        <PropertyOrder(4)>
        Public Property CylInternal() As Double
            Get
                Return _CylInternal
            End Get
            Set(Value As Double)
                If _CylInternal = Value Then Exit Property
                _CylInternal = Value
                OnPropertyChanged("CylInternal")
            End Set
        End Property

        <Localization.LocalizedCategory("ClipHeader_3DFeatures")>
        <Localization.LocalizedDisplayName("ClipLabel_External")>
        <Localization.LocalizedDescription("Clip_3D_External_ToolTip")>
        <PropertyOrder(5)>
        Public Property CylExternal() As Double
            Get
                Return _CylExternal
            End Get
            Set(Value As Double)
                If _CylExternal = Value Then Exit Property
                _CylExternal = Value
                OnPropertyChanged("CylExternal")
            End Set
        End Property

        ''' <summary>
        ''' IsCylinderStud holds order 3 in the 3D category, between the vertical distance at 2 and
        ''' CylInternal at 4, while IsCylAdapt takes 6, after CylExternal.
        ''' </summary>
        <Localization.LocalizedCategory("ClipHeader_3DFeatures")>
        <Localization.LocalizedDisplayName("Check_CylinderStud")>
        <Localization.LocalizedDescription("Check_CylinderStud_ToolTip")>
        <PropertyOrder(3)>
        Public Property IsCylinderStud() As Boolean
            Get
                Return _IsCylinderStud
            End Get
            Set(Value As Boolean)
                If _IsCylinderStud = Value Then Exit Property
                _IsCylinderStud = Value
                OnPropertyChanged("IsCylinderStud")
            End Set
        End Property

        ''' <summary>
        ''' DependsOn refers to IsCylinderStud by string, so renaming that property means updating
        ''' this argument too. CopyFrom also sets IsCylinderStud before this flag.
        ''' </summary>
        <Localization.LocalizedCategory("ClipHeader_3DFeatures")>
        <Localization.LocalizedDisplayName("Check_CylAdapt")>
        <Localization.LocalizedDescription("Check_CylAdapt_ToolTip")>
        <PropertyOrder(6)>
        <DependsOn("IsCylinderStud")>
        Public Property IsCylAdapt() As Boolean
            Get
                Return _IsCylAdapt
            End Get
            Set(Value As Boolean)
                If _IsCylAdapt = Value Then Exit Property
                _IsCylAdapt = Value
                OnPropertyChanged("IsCylAdapt")
            End Set
        End Property

        'Needed for NotifyPropertyChanged interface
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        ''' <summary>
        ''' All setters funnel through here. RaiseEvent with no subscribers does nothing, and a
        ''' derived class can override this method to react to every notification.
        ''' </summary>
        Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

        ''' <summary>
        ''' Copies value by value through the public setters, so this instance raises one
        ''' PropertyChanged for each value that actually differs. For example, if only
        ''' other.ClipSP_H is 4 and everything else matches, a single ClipSP_H notification fires.
        ''' Event subscribers are not copied.
        ''' </summary>
        Public Sub CopyFrom(other As ClippingValues)
            ' A Nothing source leaves every value unchanged and raises nothing.
            If other Is Nothing Then Return
            Me.ClipSP_H = other.ClipSP_H
            Me.ClipSP_V = other.ClipSP_V
            Me.ClipEP_Indent = other.ClipEP_Indent
            Me.ClipEP_Spacer = other.ClipEP_Spacer
            Me.ClipEP_H = other.ClipEP_H
            Me.ClipEP_V = other.ClipEP_V
            Me.Clip2D_H = other.Clip2D_H
            Me.Clip2D_V = other.Clip2D_V
            Me.Clip2DInternal = other.Clip2DInternal
            Me.Clip2DExternal = other.Clip2DExternal
            Me.Clip3D_H = other.Clip3D_H
            Me.Clip3D_V = other.Clip3D_V
            Me.CylInternal = other.CylInternal
            Me.CylExternal = other.CylExternal
            ' The flags come last, with IsCylinderStud before IsCylAdapt, so a listener reacting
            ' to IsCylAdapt already sees the copied IsCylinderStud and all the copied distances.
            Me.IsClipPlane = other.IsClipPlane
            Me.IsCylinderStud = other.IsCylinderStud
            Me.IsCylAdapt = other.IsCylAdapt
        End Sub

        ''' <summary>
        ''' Starts from a default instance, so the notifications CopyFrom raises on it reach no
        ''' subscribers. Every member is a Double or a Boolean, so later edits to either object
        ''' never affect the other.
        ''' </summary>
        Public Function Clone() As ClippingValues
            Dim cv As New ClippingValues
            cv.CopyFrom(Me)
            Return cv
        End Function

    End Class

End Namespace
