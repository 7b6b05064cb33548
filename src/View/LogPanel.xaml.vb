' Shows a live tail of the application's current log file. On load it attaches to the path in
' AppWindowView.CurrentLogFile. A 750 ms timer then polls the file and appends only the bytes
' written since the last read. It reattaches when that path changes. _path and _lastLength hold
' the file being followed and the byte offset already shown. The timer runs only while the panel
' is loaded and not in the designer.
Imports System
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports LaserConverter.ViewModel

Namespace View

  Partial Public Class LogPanel
    Inherits UserControl

    Private ReadOnly _timer As DispatcherTimer
    Private _path As String
    Private _lastLength As Long

    Public Sub New()
      InitializeComponent()
      _timer = New DispatcherTimer With {.Interval = TimeSpan.FromMilliseconds(750)}
      AddHandler _timer.Tick, AddressOf OnTimerTick
      AddHandler Loaded, AddressOf OnLoadedHandler
      AddHandler Unloaded, AddressOf OnUnloadedHandler
    End Sub

    Private Sub OnLoadedHandler(sender As Object, e As RoutedEventArgs)
      If Not DesignerProperties.GetIsInDesignMode(Me) Then
        AttachToCurrentLogfile()
        _timer.Start()
      End If
    End Sub

    Private Sub OnUnloadedHandler(sender As Object, e As RoutedEventArgs)
      _timer.Stop()
    End Sub

    Private Sub AttachToCurrentLogfile()
      ' Reattaching resets the offset and clears the view, so the new file is read from its start.
      _path = AppWindowView.CurrentLogFile
      _lastLength = 0L
      txtLog.Clear()

      If String.IsNullOrEmpty(_path) Then
        txtPath.Text = "(no active logfile)"
        Return
      End If

      txtPath.Text = _path
      ReadAppend()
    End Sub

    Private Sub OnTimerTick(sender As Object, e As EventArgs)
      ' The comparison ignores case, so a path differing only in letter case counts as the same
      ' file and is not reloaded.
      If Not String.Equals(_path, AppWindowView.CurrentLogFile, StringComparison.OrdinalIgnoreCase) Then
        AttachToCurrentLogfile()
        Return
      End If

      ReadAppend()
    End Sub

    Private Sub ReadAppend()
      If String.IsNullOrEmpty(_path) Then Return

      Try
        Dim file_info = New FileInfo(_path)
        If Not file_info.Exists Then Return

        ' A file shorter than the offset already read has been truncated or replaced, so reading
        ' restarts at offset 0 with an empty view.
        If file_info.Length < _lastLength Then
          _lastLength = 0L
          txtLog.Clear()
        End If

        If file_info.Length = _lastLength Then Return

        ' Sharing ReadWrite and Delete lets the logger keep writing to the file, or remove it,
        ' while the panel reads.
        Using logStream = New FileStream(_path, FileMode.Open, FileAccess.Read, FileShare.[ReadWrite] Or FileShare.Delete)
          logStream.Seek(_lastLength, SeekOrigin.Begin)
          Using logReader = New StreamReader(logStream)
            Dim newText As String = logReader.ReadToEnd()
            If Not String.IsNullOrEmpty(newText) Then
              txtLog.AppendText(newText)
              ' IsChecked is a nullable Boolean, and an indeterminate (Nothing) state counts as
              ' unchecked here.
              If btnAutoScroll.IsChecked Then
                txtLog.CaretIndex = txtLog.Text.Length
                txtLog.ScrollToEnd()
                scroller.ScrollToEnd()
              End If
            End If
            ' The offset advances only after a completed read, to where the read ended, which is
            ' past the sampled Length when the logger wrote more meanwhile. An exception before
            ' this point leaves it unchanged, so the next tick retries.
            _lastLength = logStream.Position
          End Using
        End Using
      Catch
      End Try
    End Sub

    Private Sub OnClearView(sender As Object, e As RoutedEventArgs)
      txtLog.Clear()
    End Sub

    Private Sub OnReload(sender As Object, e As RoutedEventArgs)
      AttachToCurrentLogfile()
    End Sub
  End Class

End Namespace
