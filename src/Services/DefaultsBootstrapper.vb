Imports LaserConverter.Models
Imports LaserConverter.ViewModel

Namespace Services
''' <summary>
''' Single owner of the static defaults applied at startup:
''' regional settings, keys and clipping values.
'''
''' <para>
''' Callers resolve this service and call <see cref="BootstrapHostNeutral"/> so
''' the same defaults land in the shell, with no UI-specific palette
''' or layout state.
''' </para>
''' </summary>
Public NotInheritable Class DefaultsBootstrapper
    Implements IDefaultsBootstrapper

    ''' <summary>
    ''' In each horizontal/vertical pair the vertical default is the larger one: surface 2.0 vs 3.0,
    ''' edge 1.5 vs 2.5, and 2D 2.5 vs 3.0.
    ''' </summary>
    Private Const HCSurfacePoints_DEFAULT As Double = 2.0
    Private Const VCSurfacePoints_DEFAULT As Double = 3.0
    Private Const HCEdgePoints_DEFAULT As Double = 1.5          ' Default Horizontal Edge points Clipping Value
    Private Const VCEdgePoints_DEFAULT As Double = 2.5          ' Default Vertical Edge points Clipping Value

    Private Const INDENTEDGE_DEFAULT As Double = 3.5            ' Default Indent EP Clipping Value
    Private Const SPACEREDGE_DEFAULT As Double = 2.0            ' Default Spacer EP Clipping Value

    Private Const HC2DFeatures_DEFAULT As Double = 2.5          ' Default Horizontal 2D Clipping Value
    Private Const VC2DFeatures_DEFAULT As Double = 3.0          ' Default Vertical 2D Clipping Value

    Private Const CP2DINTERNAL As Double = 1.8                  ' Default Circle Internal 2D Clipping Value
    Private Const CP2DEXTERNAL As Double = 2.3                  ' Default Circle External 2D Clipping Value

    Private Const HC3DCYL As Double = 10.0                      ' Default 3D horizontal clipping distance
    Private Const VC3DCYL As Double = 10.0                      ' Default 3D vertical clipping distance
    Private Const CP3DINTERNAL As Double = 8.0                  ' Default Circle Internal 3D  Clipping Value
    Private Const CP3DEXTERNAL As Double = 9.0                  ' Default Circle External 3D Clipping Value

    Public Sub New()
        ' Intentionally empty: the bootstrapper has no
        ' per-instance state.
    End Sub

    ''' <summary>
    ''' Applies every Windows-host-neutral default. Idempotent.
    ''' </summary>
    Public Sub BootstrapHostNeutral(vm As AppWindowView) Implements IDefaultsBootstrapper.BootstrapHostNeutral
        ' The check runs before any step, so a null view model leaves every global at its previous
        ' value.
        ArgumentNullException.ThrowIfNull(vm, NameOf(vm))
        ChangeRegionalSettings()

        DefineKeys()

        ' The globals must be set before mirroring, because the mirror copies from the globals
        ' rather than from the constants. Reversing the two calls would push the old values into
        ' the view model.
        ApplyDefaultClippingGlobals()
        MirrorClippingDefaultsToViewModel(vm)
    End Sub

#Region "Defaults"


    Private Shared Sub ApplyDefaultClippingGlobals()
        HCSurfacePoints = HCSurfacePoints_DEFAULT          ' Default Horizontal Surface Points Clipping Value
        VCSurfacePoints = VCSurfacePoints_DEFAULT          ' Default Vertical Surface Points Clipping Value
        HCEdgePoints = HCEdgePoints_DEFAULT          ' Default Horizontal Edge Points Clipping Value
        VCEdgePoints = VCEdgePoints_DEFAULT                ' Default Vertical Edge Points Clipping Value

        IndentEdgePoints = INDENTEDGE_DEFAULT      ' Default Indent EP Clipping Value
        SpacerEdgePoints = SPACEREDGE_DEFAULT                   ' Default Spacer EP Clipping Value
        HC2DFeatures = HC2DFeatures_DEFAULT
        VC2DFeatures = VC2DFeatures_DEFAULT
        CPInternal2DFeatures = CP2DINTERNAL
        CPExternal2DFeatures = CP2DEXTERNAL
        HCCylinder = HC3DCYL
        VCCylinder = VC3DCYL
        CPInternalCylinder = CP3DINTERNAL
        CPExternalCylinder = CP3DEXTERNAL
    End Sub

    ''' <summary>
    ''' Mirrors the global Procedures-level clipping defaults
    ''' into <see cref="AppWindowView.ClippingValues"/> so any glue code or
    ''' DataContext binding sees the same starting values regardless of
    ''' which path consumes them first.
    ''' </summary>
    Private Shared Sub MirrorClippingDefaultsToViewModel(vm As AppWindowView)
        ' Any exception ends the copy silently. Properties assigned before it keep their new
        ' values, the rest keep their old ones, and the globals stay set either way.
        Try
            Dim cv As ClippingValues = vm.ClippingValues
            cv.ClipSP_H = HCSurfacePoints
            cv.ClipSP_V = VCSurfacePoints
            cv.ClipEP_Indent = IndentEdgePoints
            cv.ClipEP_Spacer = SpacerEdgePoints
            cv.ClipEP_H = HCEdgePoints
            cv.ClipEP_V = VCEdgePoints
            cv.Clip2D_H = HC2DFeatures
            cv.Clip2D_V = VC2DFeatures
            cv.Clip3D_H = HCCylinder
            cv.Clip3D_V = VCCylinder

            ' Internal and external values are copied one to one, giving defaults of cylinder 8.0
            ' and 9.0 and 2D circle 1.8 and 2.3.
            cv.CylInternal = CPInternalCylinder
            cv.CylExternal = CPExternalCylinder
            cv.Clip2DInternal = CPInternal2DFeatures
            cv.Clip2DExternal = CPExternal2DFeatures
        Catch
            ' Best-effort mirror - missing / null dependencies should
            ' not crash startup.
        End Try
    End Sub

#End Region

End Class
End Namespace
