Namespace Services

    ''' <summary>
    ''' Single point of truth for the Laser-PCDMIS COM instance.
    ''' Implementation lives in the UI layer.
    ''' </summary>
    Public Interface IPcdmisLifecycleService

        ' Currently attached instance, or Nothing
        ReadOnly Property Application As PCDLRN.Application

        ' Instantiate a brand-new instance of the selected PC-DMIS version
        Function CreateApplication(versionNumberSuffix As String) As PCDLRN.Application
        Function IsPartProgramOpen() As Boolean
        ''' <summary>
        ''' Destroy and Reset are separate operations; neither stands in for the other.
        ''' </summary>
        Sub Destroy()
        Sub Reset()

        ' Attach an existing instance
        Sub AttachApplication(app As PCDLRN.Application)
        ''' <summary>
        ''' RestoreInteractive and SetVisible act on the attached Application, so an instance must
        ''' be attached or created first.
        ''' </summary>
        Sub RestoreInteractive()
        Sub SetVisible(visible As Boolean)

    End Interface

End Namespace
