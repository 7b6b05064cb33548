' Written by hand in the shape the Visual Basic settings generator gives it, from
' Settings.settings beside it (nothing generates it here): keep the two files in step. The
' generator's auto-save on exit is left out: it hangs on My.Application.Shutdown, which the
' project's MyType (WindowsFormsWithCustomSubMain) does not have; the code saves itself.
Option Strict On
Option Explicit On


Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property SettingsUpgraded() As Boolean
            Get
                Return CType(Me("SettingsUpgraded"),Boolean)
            End Get
            Set
                Me("SettingsUpgraded") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property HasSavedSettings() As Boolean
            Get
                Return CType(Me("HasSavedSettings"),Boolean)
            End Get
            Set
                Me("HasSavedSettings") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property LastProbeArm1() As String
            Get
                Return CType(Me("LastProbeArm1"),String)
            End Get
            Set
                Me("LastProbeArm1") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property LastProbeArm2() As String
            Get
                Return CType(Me("LastProbeArm2"),String)
            End Get
            Set
                Me("LastProbeArm2") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property IsPCDMISVisible() As Boolean
            Get
                Return CType(Me("IsPCDMISVisible"),Boolean)
            End Get
            Set
                Me("IsPCDMISVisible") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property IsConvertEdgePoints() As Boolean
            Get
                Return CType(Me("IsConvertEdgePoints"),Boolean)
            End Get
            Set
                Me("IsConvertEdgePoints") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property IsClipAuto() As Boolean
            Get
                Return CType(Me("IsClipAuto"),Boolean)
            End Get
            Set
                Me("IsClipAuto") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property IsConversionMode1() As Boolean
            Get
                Return CType(Me("IsConversionMode1"),Boolean)
            End Get
            Set
                Me("IsConversionMode1") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property IsPartialConversion() As Boolean
            Get
                Return CType(Me("IsPartialConversion"),Boolean)
            End Get
            Set
                Me("IsPartialConversion") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("-1")>  _
        Public Property ScanConversionTypeIndex() As Integer
            Get
                Return CType(Me("ScanConversionTypeIndex"),Integer)
            End Get
            Set
                Me("ScanConversionTypeIndex") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("2")>  _
        Public Property ClipSP_H() As Double
            Get
                Return CType(Me("ClipSP_H"),Double)
            End Get
            Set
                Me("ClipSP_H") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("3")>  _
        Public Property ClipSP_V() As Double
            Get
                Return CType(Me("ClipSP_V"),Double)
            End Get
            Set
                Me("ClipSP_V") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("3.5")>  _
        Public Property ClipEP_Indent() As Double
            Get
                Return CType(Me("ClipEP_Indent"),Double)
            End Get
            Set
                Me("ClipEP_Indent") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("2")>  _
        Public Property ClipEP_Spacer() As Double
            Get
                Return CType(Me("ClipEP_Spacer"),Double)
            End Get
            Set
                Me("ClipEP_Spacer") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1.5")>  _
        Public Property ClipEP_H() As Double
            Get
                Return CType(Me("ClipEP_H"),Double)
            End Get
            Set
                Me("ClipEP_H") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("2.5")>  _
        Public Property ClipEP_V() As Double
            Get
                Return CType(Me("ClipEP_V"),Double)
            End Get
            Set
                Me("ClipEP_V") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("2.5")>  _
        Public Property Clip2D_H() As Double
            Get
                Return CType(Me("Clip2D_H"),Double)
            End Get
            Set
                Me("Clip2D_H") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("3")>  _
        Public Property Clip2D_V() As Double
            Get
                Return CType(Me("Clip2D_V"),Double)
            End Get
            Set
                Me("Clip2D_V") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1.8")>  _
        Public Property Clip2DInternal() As Double
            Get
                Return CType(Me("Clip2DInternal"),Double)
            End Get
            Set
                Me("Clip2DInternal") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("2.3")>  _
        Public Property Clip2DExternal() As Double
            Get
                Return CType(Me("Clip2DExternal"),Double)
            End Get
            Set
                Me("Clip2DExternal") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("10")>  _
        Public Property Clip3D_H() As Double
            Get
                Return CType(Me("Clip3D_H"),Double)
            End Get
            Set
                Me("Clip3D_H") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("10")>  _
        Public Property Clip3D_V() As Double
            Get
                Return CType(Me("Clip3D_V"),Double)
            End Get
            Set
                Me("Clip3D_V") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("8")>  _
        Public Property CylInternal() As Double
            Get
                Return CType(Me("CylInternal"),Double)
            End Get
            Set
                Me("CylInternal") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("9")>  _
        Public Property CylExternal() As Double
            Get
                Return CType(Me("CylExternal"),Double)
            End Get
            Set
                Me("CylExternal") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property IsClipPlane() As Boolean
            Get
                Return CType(Me("IsClipPlane"),Boolean)
            End Get
            Set
                Me("IsClipPlane") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property IsCylinderStud() As Boolean
            Get
                Return CType(Me("IsCylinderStud"),Boolean)
            End Get
            Set
                Me("IsCylinderStud") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property IsCylAdapt() As Boolean
            Get
                Return CType(Me("IsCylAdapt"),Boolean)
            End Get
            Set
                Me("IsCylAdapt") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property HasSavedWindowBounds() As Boolean
            Get
                Return CType(Me("HasSavedWindowBounds"),Boolean)
            End Get
            Set
                Me("HasSavedWindowBounds") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1175")>  _
        Public Property MainWindowWidth() As Double
            Get
                Return CType(Me("MainWindowWidth"),Double)
            End Get
            Set
                Me("MainWindowWidth") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("775")>  _
        Public Property MainWindowHeight() As Double
            Get
                Return CType(Me("MainWindowHeight"),Double)
            End Get
            Set
                Me("MainWindowHeight") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("NaN")>  _
        Public Property MainWindowLeft() As Double
            Get
                Return CType(Me("MainWindowLeft"),Double)
            End Get
            Set
                Me("MainWindowLeft") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("NaN")>  _
        Public Property MainWindowTop() As Double
            Get
                Return CType(Me("MainWindowTop"),Double)
            End Get
            Set
                Me("MainWindowTop") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property MainWindowState() As Integer
            Get
                Return CType(Me("MainWindowState"),Integer)
            End Get
            Set
                Me("MainWindowState") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property ClippingPropertyGridNameColumnWidth() As Double
            Get
                Return CType(Me("ClippingPropertyGridNameColumnWidth"),Double)
            End Get
            Set
                Me("ClippingPropertyGridNameColumnWidth") = value
            End Set
        End Property
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.LaserConverter.My.MySettings
            Get
                Return Global.LaserConverter.My.MySettings.[Default]
            End Get
        End Property
    End Module
End Namespace
