' Code-behind for the main WPF window. Its handlers check that the DataContext is a
' LaserConvertersViewModel and, only then, call a command on it. ReportError logs through Serilog
' and shows the message in a dialog. The shell-modify handler is the only one wrapped in error
' reporting; exceptions from the other forwarding handlers propagate to the caller.
Imports System.Windows
Imports System.Windows.Controls
Imports LaserConverter.ViewModel
Imports Serilog

Namespace View
Class AppWindow

    Private Sub ReportError(ex As Exception, header As String)
        Log.Error(ex, "{Header}: {Message}", header, ex.Message)

        ' TryCast yields Nothing instead of throwing. The null-conditional access then makes the
        ' If fall back to the shared default dialog service when there is no view model or it has
        ' no service.
        Dim viewModel = TryCast(DataContext, LaserConvertersViewModel)
        Dim dialogService = If(viewModel?.DialogService, Services.DefaultDialogService.Instance)
        dialogService.ShowError(ex.Message, header)
    End Sub

    Private Sub ClipAuto_Click(sender As Object, e As RoutedEventArgs) Handles BtnClipAuto.Click
        If TypeOf Me.DataContext Is LaserConverter.ViewModel.LaserConvertersViewModel Then
            ' The TypeOf test just above guarantees that this conversion from Object succeeds.
            Dim viewModel As LaserConvertersViewModel = Me.DataContext
            ' The clipping command runs only for these four conversion types. For any other type
            ' the click is silently ignored.
            If {ConversionTypeEnum.ConvertEdgePoints, ConversionTypeEnum.Conversion2D, ConversionTypeEnum.Conversion3D, ConversionTypeEnum.ConversionCylinders}.Contains(viewModel.LaserConverter.ParamsModel.ConversionType) Then
                Log.Debug("LC - Sub ClipAuto_Click(): Invoking ClippingParamsCmd to select the Shell")
                viewModel.ClippingParamsCmd()
            End If
        End If
    End Sub

    Private Sub Help_Click(sender As Object, e As RoutedEventArgs) Handles BtnHelp.Click

    End Sub

    Private Sub RadioButton_Checked(sender As Object, e As RoutedEventArgs)
        ' DirectCast throws InvalidCastException if the sender is not a RadioButton.
        Log.Debug("LC - RadioButton selected: {name}", DirectCast(sender, RadioButton).Name)
    End Sub

    Private Sub C2DCombo_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles CbProbeFileArm2.SelectionChanged
        Log.Debug("LC - Selected Item: {item}", CbProbeFileArm2.SelectedItem)

    End Sub


    Private Sub BtnModifyShell_Click(sender As Object, e As RoutedEventArgs) Handles BtnModifyShell.Click
        Try
            If TypeOf Me.DataContext Is LaserConverter.ViewModel.LaserConvertersViewModel Then
                Dim viewModel As LaserConvertersViewModel = Me.DataContext
                viewModel.ModifyShellCmd()
            End If
        Catch ex As Exception
            ' Catching here turns a failure in ModifyShellCmd into a logged error plus an error
            ' dialog, rather than an exception escaping the click handler.
            ReportError(ex, "LaserConverterView - BtnModifyShell_Click")
        End Try


    End Sub


    Private Sub CylAdapt_Click(sender As Object, e As RoutedEventArgs) Handles ChbCylAdapt.Click
        If TypeOf Me.DataContext Is LaserConverter.ViewModel.LaserConvertersViewModel Then
            Dim viewModel As LaserConvertersViewModel = Me.DataContext
            viewModel.DefineCylAdapt()
        End If
    End Sub
    Private Sub UC_Clipping_Params_Click(sender As Object, e As RoutedEventArgs) Handles UC_ClippingPanel.Click

    End Sub
End Class
End Namespace
