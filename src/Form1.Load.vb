#Region "Imports"

Option Explicit On

Imports System.Threading
Imports LaserConverter.Models.Localization
Imports LaserConverter.Services
Imports LaserConverter.View
Imports LaserConverter.ViewModel

#End Region

Partial Friend Class Form1
    Inherits Form

    Private _conversionService As IConversionService

#Region "SignalR"

#Region "Private"

#Region "Log Comments"

#Region "Write log file (Comments)"

    ''' <summary>
    ''' Async Sub returns no Task, so a caller cannot observe its failures. Every exception must be
    ''' caught here, or it would be raised on the UI thread.
    ''' </summary>
    Private Async Sub GlobalConversionType1_Comments()

        Try

            Await _conversionTypeCommentWriter.WriteType1Async

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Form1 - GlobalConversionType1_Comments()", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Sub

    ''' <summary>
    ''' Same rule as type 1: Async Sub gives callers no Task, so failures are shown here.
    ''' </summary>
    Private Async Sub GlobalConversionType2_Comments()

        Try

            Await _conversionTypeCommentWriter.WriteType2Async

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Form1 - GlobalConversionType2_Comments()", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Sub

#End Region

#End Region

#End Region

#End Region

    Private Async Sub StartConversionCommand_Click(eventSender As Object, eventArgs As EventArgs) Handles StartConversionCommand.Click
        Dim procedureName As String = $"{ConstClassName} - {NameOf(StartConversionCommand_Click)}"

        Try

            ' Exceptions from the conversion come back through the Await and end up in the message
            ' box below. With CancellationToken.None a started run cannot be cancelled from this
            ' handler.
            Await StaTaskFactory.Run(Function() _conversionService.RunAsync(_conversionProgress, CancellationToken.None))

        Catch ex As Exception
            MessageBox.Show(ex.Message, procedureName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Sub

    ''' <summary>
    ''' Kept apart from Form1_Load: where WPF is missing, a method that names its types fails as a
    ''' whole, and the caller's silent catch keeps the default icon.
    ''' </summary>
    Private Shared Function LoadResourceIcon() As System.Drawing.Icon
        Dim uri = New Uri("pack://application:,,,/Resources/TactileToLaser.ico", UriKind.Absolute)
        ' GetResourceStream returns Nothing for a missing resource. Reading .Stream
        ' then throws, and the silent catch keeps the default icon.
        Using stream = System.Windows.Application.GetResourceStream(uri).Stream
            Return New System.Drawing.Icon(stream)
        End Using
    End Function

    Private Async Sub Form1_Load(eventSender As Object, eventArgs As EventArgs) Handles MyBase.Load
        Try

            Try
                Dim ico = System.Drawing.Icon.ExtractAssociatedIcon(System.Windows.Forms.Application.ExecutablePath)
                If ico IsNot Nothing Then
                    Me.Icon = ico
                Else
                    ' Fall back to resource file if no exe icon found
                    Me.Icon = LoadResourceIcon()
                End If
            Catch
                ' Silent fallback - window will use default icon
            End Try

            Me.AppWindowView.IsProbeArm1Enabled = False
            Me.AppWindowView.IsProbeArm2Enabled = False

            Try
                ' Each value is an empty string, so only the label prefix shows until timing
                ' starts. If a lookup throws, the remaining labels keep their designer text.
                Me.Label3.Text = LocalizedResource.LookupFormat("Status_StartTime_Format", "Start time: {0}", String.Empty)
                Me.Label4.Text = LocalizedResource.LookupFormat("Status_Elapsed_Format", "Elapsed time: {0}", String.Empty)
                Me.Label5.Text = LocalizedResource.LookupFormat("Status_Estimated_Format", "Estimated remaining time: {0}", String.Empty)
            Catch
            End Try


            ChangeRegionalSettings()

            'define general purpose keys
            DefineKeys()

            Me.Text = "PC?DMIS Tactile >>> Laser (CMS) converter   - Sample Instruments,  Version " & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build

            'create the .NET versions of the global pcdmis variables
            _core.PcdmisVersionMirror.PopulateGlobals(AppWindowView)
            PCDVersionsCombobox.Visible = AppWindowView.IsPCDVersionSelectorVisible

            'force Check6 unchecked and Check7 (automatic clipping) checked, then the setup will be loaded from program.ini
            Check6.CheckState = CheckState.Indeterminate
            Check6.CheckState = CheckState.Unchecked
            Check7.CheckState = CheckState.Unchecked
            Check7.CheckState = CheckState.Checked

            'allow the window to render the visible state (cursor Wait) before the startup actions
            Await Task.Yield()

            '------------------------------------------------------------------------------
            'set the fields values (clipping parameters)
            Me.RadioButton1.Checked = True
            LoadDefaultClippingValues()
            DefineManualClippingValues()

            AppWindowView.IsPCDMISVisibleCheckEnabled = False

            'mark Convert Features To Edge Points 
            ConvertFeaturesToEdgePoints = False

            'create the three options in ComboBox3
            ComboBox3.Items.Add("Scans as Generic features")
            ComboBox3.Items.Add("Scans as Surface Points")
            ComboBox3.Items.Add("Scans as Scans + Surface Points")
            'select the scan conversion type kept in the view model
            Dim savedScanTypeIndex = AppWindowView.ScanConversionTypeIndex
            ' A negative or out-of-range saved index leaves the three-item list with no selection.
            If savedScanTypeIndex >= 0 AndAlso savedScanTypeIndex < ComboBox3.Items.Count Then
                ComboBox3.SelectedIndex = savedScanTypeIndex
            End If

            'optimize the form position
            Location = New Point(Screen.PrimaryScreen.Bounds.Width - Width - 100, 100)
            Size = New Size(Size.Width, 434) 'the designer can't resize the form correctly, so the height is set here
            ' This fixed position assumes the 434-pixel height set above.
            ProgressBar1.Location = New Point(128, 362)

            'restore the previous set of user settings 
            RestoreUserSettings()

            PreselectRunningPcdmisVersion()


            ' Reached only if no earlier step threw. Refresh paints at once instead of waiting for
            ' the message loop.
            Visible = True
            Refresh()

        Catch ex As Exception
            MessageBox.Show(ex.Message, $"{NameOf(Form1_Load)}()", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Sub

End Class
