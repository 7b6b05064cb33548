' Moves user preferences between the generated My.Settings store and a plain snapshot object that
' the rest of the program can read and edit. Load copies every stored value into a fresh
' UserSettingsSnapshot, Save copies a snapshot back, marks that settings exist and persists them,
' and UpgradeIfNeeded carries values over from a previous settings version once, guarded by a
' stored flag. The snapshot's clipping properties all forward to one ClippingValues object it
' owns, so the flat properties and that object share state. Storage errors are written to Trace
' and swallowed rather than thrown.
Imports LaserConverter.Models

Namespace Services
Public NotInheritable Class UserSettingsSnapshot
    Public Property HasSavedSettings As Boolean
    ''' <summary>
    ''' Start as empty strings so a snapshot that Load could not fill still never hands out Nothing
    ''' for the probe names.
    ''' </summary>
    Public Property LastProbeArm1 As String = String.Empty
    Public Property LastProbeArm2 As String = String.Empty
    Public Property IsPCDMISVisible As Boolean
    Public Property IsConvertEdgePoints As Boolean
    Public Property IsClipAuto As Boolean
    Public Property IsConversionMode1 As Boolean
    Public Property IsPartialConversion As Boolean
    Public Property ScanConversionTypeIndex As Integer

    ''' <summary>
    ''' Created with the snapshot and never replaced, because the field is ReadOnly; callers may
    ''' change its members, and each such change is what the matching flat property then reads.
    ''' </summary>
    Private ReadOnly _ClippingValues As New ClippingValues()

    Public ReadOnly Property ClippingValues As ClippingValues
        Get
            Return _ClippingValues
        End Get
    End Property

    ''' <summary>
    ''' This and each clipping property below store nothing themselves: get and set pass straight to
    ''' the ClippingValues member of the same name, so setting ClipSP_H to 2.5 makes
    ''' ClippingValues.ClipSP_H read 2.5.
    ''' </summary>
    Public Property ClipSP_H As Double
        Get
            Return ClippingValues.ClipSP_H
        End Get
        Set(value As Double)
            ClippingValues.ClipSP_H = value
        End Set
    End Property

    Public Property ClipSP_V As Double
        Get
            Return ClippingValues.ClipSP_V
        End Get
        Set(value As Double)
            ClippingValues.ClipSP_V = value
        End Set
    End Property

    Public Property ClipEP_Indent As Double
        Get
            Return ClippingValues.ClipEP_Indent
        End Get
        Set(value As Double)
            ClippingValues.ClipEP_Indent = value
        End Set
    End Property

    Public Property ClipEP_Spacer As Double
        Get
            Return ClippingValues.ClipEP_Spacer
        End Get
        Set(value As Double)
            ClippingValues.ClipEP_Spacer = value
        End Set
    End Property

    Public Property ClipEP_H As Double
        Get
            Return ClippingValues.ClipEP_H
        End Get
        Set(value As Double)
            ClippingValues.ClipEP_H = value
        End Set
    End Property

    Public Property ClipEP_V As Double
        Get
            Return ClippingValues.ClipEP_V
        End Get
        Set(value As Double)
            ClippingValues.ClipEP_V = value
        End Set
    End Property

    Public Property Clip2D_H As Double
        Get
            Return ClippingValues.Clip2D_H
        End Get
        Set(value As Double)
            ClippingValues.Clip2D_H = value
        End Set
    End Property

    Public Property Clip2D_V As Double
        Get
            Return ClippingValues.Clip2D_V
        End Get
        Set(value As Double)
            ClippingValues.Clip2D_V = value
        End Set
    End Property

    Public Property Clip2DInternal As Double
        Get
            Return ClippingValues.Clip2DInternal
        End Get
        Set(value As Double)
            ClippingValues.Clip2DInternal = value
        End Set
    End Property

    Public Property Clip2DExternal As Double
        Get
            Return ClippingValues.Clip2DExternal
        End Get
        Set(value As Double)
            ClippingValues.Clip2DExternal = value
        End Set
    End Property

    Public Property Clip3D_H As Double
        Get
            Return ClippingValues.Clip3D_H
        End Get
        Set(value As Double)
            ClippingValues.Clip3D_H = value
        End Set
    End Property

    Public Property Clip3D_V As Double
        Get
            Return ClippingValues.Clip3D_V
        End Get
        Set(value As Double)
            ClippingValues.Clip3D_V = value
        End Set
    End Property

    Public Property CylInternal As Double
        Get
            Return ClippingValues.CylInternal
        End Get
        Set(value As Double)
            ClippingValues.CylInternal = value
        End Set
    End Property

    Public Property CylExternal As Double
        Get
            Return ClippingValues.CylExternal
        End Get
        Set(value As Double)
            ClippingValues.CylExternal = value
        End Set
    End Property

    ''' <summary>
    ''' The boolean clipping switches forward the same way as the numeric values above.
    ''' </summary>
    Public Property IsClipPlane As Boolean
        Get
            Return ClippingValues.IsClipPlane
        End Get
        Set(value As Boolean)
            ClippingValues.IsClipPlane = value
        End Set
    End Property

    Public Property IsCylinderStud As Boolean
        Get
            Return ClippingValues.IsCylinderStud
        End Get
        Set(value As Boolean)
            ClippingValues.IsCylinderStud = value
        End Set
    End Property

    Public Property IsCylAdapt As Boolean
        Get
            Return ClippingValues.IsCylAdapt
        End Get
        Set(value As Boolean)
            ClippingValues.IsCylAdapt = value
        End Set
    End Property
End Class

''' <summary>
''' Holds no state of its own: each call works directly against My.Settings, so separate instances
''' read and write the same store.
''' </summary>
Public NotInheritable Class UserSettingsService
    Implements IUserSettingsService

    ''' <summary>
    ''' Upgrade runs only while the stored SettingsUpgraded flag reads False; once True has been
    ''' saved, later calls skip it. If Upgrade or Save throws, the flag is not persisted, so the
    ''' next call tries again.
    ''' </summary>
    Public Sub UpgradeIfNeeded() Implements IUserSettingsService.UpgradeIfNeeded
        Try
            If Not My.Settings.SettingsUpgraded Then
                My.Settings.Upgrade()
                My.Settings.SettingsUpgraded = True
                My.Settings.Save()
            End If
        Catch ex As Exception
            ' The failure is only traced, and the method returns normally to its caller.
            Trace.WriteLine($"{NameOf(UserSettingsService)}.{NameOf(UpgradeIfNeeded)} - {ex.Message}")
        End Try
    End Sub

    Public Function Load() As UserSettingsSnapshot Implements IUserSettingsService.Load
        ' Created outside the Try so a snapshot is returned even when reading the store fails.
        Dim snapshot As New UserSettingsSnapshot()

        ' If a read throws partway, values already copied stay in the snapshot and the remaining
        ' properties keep their initial values.
        Try
            snapshot.HasSavedSettings = My.Settings.HasSavedSettings
            ' If substitutes an empty string when the stored value is Nothing.
            snapshot.LastProbeArm1 = If(My.Settings.LastProbeArm1, String.Empty)
            snapshot.LastProbeArm2 = If(My.Settings.LastProbeArm2, String.Empty)
            snapshot.IsPCDMISVisible = My.Settings.IsPCDMISVisible
            snapshot.IsConvertEdgePoints = My.Settings.IsConvertEdgePoints
            snapshot.IsClipAuto = My.Settings.IsClipAuto
            snapshot.IsConversionMode1 = My.Settings.IsConversionMode1
            snapshot.IsPartialConversion = My.Settings.IsPartialConversion
            snapshot.ScanConversionTypeIndex = My.Settings.ScanConversionTypeIndex

            ' These assignments go through the forwarding properties and so land in
            ' snapshot.ClippingValues.
            snapshot.ClipSP_H = My.Settings.ClipSP_H
            snapshot.ClipSP_V = My.Settings.ClipSP_V
            snapshot.ClipEP_Indent = My.Settings.ClipEP_Indent
            snapshot.ClipEP_Spacer = My.Settings.ClipEP_Spacer
            snapshot.ClipEP_H = My.Settings.ClipEP_H
            snapshot.ClipEP_V = My.Settings.ClipEP_V
            snapshot.Clip2D_H = My.Settings.Clip2D_H
            snapshot.Clip2D_V = My.Settings.Clip2D_V
            snapshot.Clip2DInternal = My.Settings.Clip2DInternal
            snapshot.Clip2DExternal = My.Settings.Clip2DExternal
            snapshot.Clip3D_H = My.Settings.Clip3D_H
            snapshot.Clip3D_V = My.Settings.Clip3D_V
            snapshot.CylInternal = My.Settings.CylInternal
            snapshot.CylExternal = My.Settings.CylExternal
            snapshot.IsClipPlane = My.Settings.IsClipPlane
            snapshot.IsCylinderStud = My.Settings.IsCylinderStud
            snapshot.IsCylAdapt = My.Settings.IsCylAdapt
        Catch ex As Exception
            Trace.WriteLine($"{NameOf(UserSettingsService)}.{NameOf(Load)} - {ex.Message}")
        End Try

        Return snapshot
    End Function

    Public Sub Save(snapshot As UserSettingsSnapshot) Implements IUserSettingsService.Save
        ' Checked outside the Try, so a null snapshot reaches the caller as an
        ' ArgumentNullException, unlike storage errors, which are swallowed.
        ArgumentNullException.ThrowIfNull(snapshot, NameOf(snapshot))

        Try
            ' Nothing in the snapshot is stored as an empty string, matching what Load returns.
            My.Settings.LastProbeArm1 = If(snapshot.LastProbeArm1, String.Empty)
            My.Settings.LastProbeArm2 = If(snapshot.LastProbeArm2, String.Empty)
            My.Settings.IsPCDMISVisible = snapshot.IsPCDMISVisible
            My.Settings.IsConvertEdgePoints = snapshot.IsConvertEdgePoints
            My.Settings.IsClipAuto = snapshot.IsClipAuto
            My.Settings.IsConversionMode1 = snapshot.IsConversionMode1
            My.Settings.IsPartialConversion = snapshot.IsPartialConversion
            My.Settings.ScanConversionTypeIndex = snapshot.ScanConversionTypeIndex

            My.Settings.ClipSP_H = snapshot.ClipSP_H
            My.Settings.ClipSP_V = snapshot.ClipSP_V
            My.Settings.ClipEP_Indent = snapshot.ClipEP_Indent
            My.Settings.ClipEP_Spacer = snapshot.ClipEP_Spacer
            My.Settings.ClipEP_H = snapshot.ClipEP_H
            My.Settings.ClipEP_V = snapshot.ClipEP_V
            My.Settings.Clip2D_H = snapshot.Clip2D_H
            My.Settings.Clip2D_V = snapshot.Clip2D_V
            My.Settings.Clip2DInternal = snapshot.Clip2DInternal
            My.Settings.Clip2DExternal = snapshot.Clip2DExternal
            My.Settings.Clip3D_H = snapshot.Clip3D_H
            My.Settings.Clip3D_V = snapshot.Clip3D_V
            My.Settings.CylInternal = snapshot.CylInternal
            My.Settings.CylExternal = snapshot.CylExternal
            My.Settings.IsClipPlane = snapshot.IsClipPlane
            My.Settings.IsCylinderStud = snapshot.IsCylinderStud
            My.Settings.IsCylAdapt = snapshot.IsCylAdapt
            ' Set to True on every save regardless of snapshot.HasSavedSettings, so a later Load
            ' can tell stored values from store defaults.
            My.Settings.HasSavedSettings = True

            ' Save runs last; if any assignment above throws, nothing is persisted, though the
            ' assignments made before it remain in My.Settings for this process.
            My.Settings.Save()
        Catch ex As Exception
            ' As with Load, the error is traced and the caller sees no exception.
            Trace.WriteLine($"{NameOf(UserSettingsService)}.{NameOf(Save)} - {ex.Message}")
        End Try
    End Sub
End Class
End Namespace
