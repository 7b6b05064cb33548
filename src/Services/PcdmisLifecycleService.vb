' Wraps the shared Procedures.PCDApp reference that the rest of the program reads. Each member
' reads or writes only that field and objects reached through it. SetVisible and
' RestoreInteractive do nothing until CreateApplication or AttachApplication has stored an
' application. Reset only drops the reference, while Destroy hands teardown to
' Procedures.DestroyPCDMISObjects.
Namespace Services
''' <summary>
''' Default <see cref="IPcdmisLifecycleService"/> implementation that
''' delegates directly to the existing <see cref="Procedures"/> helpers.
''' </summary>
Public NotInheritable Class PcdmisLifecycleService
    Implements IPcdmisLifecycleService

    ''' <inheritdoc />
    Public ReadOnly Property Application As PCDLRN.Application Implements IPcdmisLifecycleService.Application
        Get
            Return Procedures.PCDApp
        End Get
    End Property

    ''' <inheritdoc />
    Public Function CreateApplication(versionNumberSuffix As String) As PCDLRN.Application Implements IPcdmisLifecycleService.CreateApplication
        If Not String.IsNullOrEmpty(versionNumberSuffix) Then
            ' A non-empty suffix is appended to the COM ProgID, so "X" requests
            ' "pcdlrn.application.X". The empty second argument makes CreateObject use the local
            ' machine.
            Procedures.PCDApp = DirectCast(CreateObject("pcdlrn.application." & versionNumberSuffix, ""), PCDLRN.Application)
        Else
            Procedures.PCDApp = DirectCast(CreateObject("pcdlrn.application", ""), PCDLRN.Application)
        End If

        Procedures.PCDApp.Visible = True
        ' Dialogs stay quiet while the program is driven by automation; RestoreInteractive
        ' switches them back on.
        Procedures.PCDApp.VerboseDialogs = 0

        Return Procedures.PCDApp
    End Function

    ''' <inheritdoc />
    Public Function IsPartProgramOpen() As Boolean Implements IPcdmisLifecycleService.IsPartProgramOpen
        If Procedures.PCDApp Is Nothing Then
            Return False
        End If

        ' The result depends only on the second read of ActivePartProgram below. Whenever PCDApp
        ' exists, PCDPPDummy is Nothing again by the time the method returns.
        If Procedures.PCDApp.ActivePartProgram IsNot Nothing Then
            Procedures.PCDPPDummy = Procedures.PCDApp.ActivePartProgram
        Else
            Procedures.PCDPPDummy = Nothing
        End If
        ' ASK FOR ACTIVE PART PROGRAM AND PUT IT INTO A DUMMY VARIABLE.
        ' 071818 - readded because apparently adding programmatically a points/commands through com fails the verification
        Procedures.PCDPPDummy = Procedures.PCDApp.ActivePartProgram
        If Procedures.PCDPPDummy IsNot Nothing Then
            'DESTROY THE DUMMY VARIABLE AND RETURN TRUE.
            Procedures.PCDPPDummy = Nothing
            Return True
        End If

        Return False
    End Function

    ''' <inheritdoc />
    Public Sub Destroy() Implements IPcdmisLifecycleService.Destroy
        Procedures.DestroyPCDMISObjects()
    End Sub

    ''' <inheritdoc />
    Public Sub Reset() Implements IPcdmisLifecycleService.Reset
        ' Only the reference is cleared; the application itself is left running, unlike Destroy.
        Procedures.PCDApp = Nothing
    End Sub

    ''' <inheritdoc />
    Public Sub AttachApplication(app As PCDLRN.Application) Implements IPcdmisLifecycleService.AttachApplication
        ' A Nothing argument is ignored, so the current application stays attached.
        If app IsNot Nothing Then
            Procedures.PCDApp = app
        End If
    End Sub

    ''' <inheritdoc />
    Public Sub RestoreInteractive() Implements IPcdmisLifecycleService.RestoreInteractive
        If Procedures.PCDApp IsNot Nothing Then
            Procedures.PCDApp.Visible = True
            Procedures.PCDApp.VerboseDialogs = True
        End If
    End Sub

    ''' <inheritdoc />
    Public Sub SetVisible(visible As Boolean) Implements IPcdmisLifecycleService.SetVisible
        ' With no application attached, the requested visibility is simply dropped.
        If Procedures.PCDApp IsNot Nothing Then
            Procedures.PCDApp.Visible = visible
        End If
    End Sub
End Class
End Namespace
