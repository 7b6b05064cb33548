Imports System.Windows
Imports System.Windows.Input
Imports LaserConverter.Services

Namespace ViewModel

    ''' <summary>
    ''' A general purpose command helper class. The methods relayed are <see cref="RelayCommand.CanExecute(Object)"/> <see cref="RelayCommand.Execute(Object)"/>
    ''' </summary>
    Public Class RelayCommand
        Implements ICommand

#Region "Constructors"

        ''' <summary>
        ''' Creates a new command for transforming to other model
        ''' </summary>
        ''' <param name="execute">The execution logic.</param>
        Public Sub New(ByVal execute As Action(Of Object))
            ' Passing Nothing as canExecute makes the command always executable.
            Me.New(execute, Nothing)
        End Sub

        ''' <summary>
        ''' Creates a new command for transforming to other model
        ''' </summary>
        ''' <param name="execute">The execution logic.</param>
        ''' <param name="canExecute">The execution status logic.</param>
        Public Sub New(execute As Action(Of Object), canExecute As Predicate(Of Object))
            ' A missing execute delegate fails here, at construction, instead of on the first
            ' Execute.
            ArgumentNullException.ThrowIfNull(execute, NameOf(execute))
            _execute = execute
            _canExecute = canExecute
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' WPF polls CanExecute often, so the debugger steps over it rather than into it.
        ''' </summary>
        <DebuggerStepThrough>
        Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
            ' With no predicate the command is always enabled.
            Return _canExecute Is Nothing OrElse _canExecute(parameter)
        End Function

        ''' <summary>
        ''' There is no own raise: WPF re-queries CanExecute whenever
        ''' CommandManager.RequerySuggested fires, after input or focus changes or
        ''' CommandManager.InvalidateRequerySuggested.
        ''' </summary>
        Public Custom Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
            AddHandler(value As EventHandler)
                AddHandler CommandManager.RequerySuggested, value
            End AddHandler
            RemoveHandler(value As EventHandler)
                ' Handlers must be removed from the same static event they were added to.
                RemoveHandler CommandManager.RequerySuggested, value
            End RemoveHandler
            RaiseEvent(sender As Object, e As EventArgs)
            End RaiseEvent
        End Event

        Public Sub Execute(parameter As Object) Implements ICommand.Execute
            _execute(parameter)
        End Sub

#End Region

#Region "Fields"

        ReadOnly _execute As Action(Of Object)
        ReadOnly _canExecute As Predicate(Of Object)

#End Region

#Region "Liste Déroulante Dynamique"

        Public Shared Function GetSelectedItem(obj As DependencyObject) As Object
            Return Nothing
        End Function

#End Region

    End Class

    ''' <summary>
    ''' A relay command for commands with a preferred type as parameter
    ''' </summary>
    ''' <typeparam name="T">The parameter type.</typeparam>
    Public Class RelayCommand(Of T)
        Implements ICommand

#Region "Constructors"

        ''' <summary>
        ''' Creates a new command for transforming to other class model
        ''' </summary>
        ''' <param name="execute">The execution logic.</param>
        Public Sub New(ByVal execute As Action(Of T))
            Me.New(execute, Nothing)
        End Sub

        ''' <summary>
        ''' Creates a new command.
        ''' </summary>
        ''' <param name="execute">The execution logic.</param>
        ''' <param name="canExecute">The execution status logic.</param>
        Public Sub New(execute As Action(Of T), canExecute As Predicate(Of T))
            ArgumentNullException.ThrowIfNull(execute, NameOf(execute))
            _execute = execute
            _canExecute = canExecute
        End Sub


#End Region

#Region "Methods"

        <DebuggerStepThrough>
        Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
            ' CType turns a Nothing parameter into the default of T for value types, for example 0
            ' for Integer; a parameter of another type throws InvalidCastException.
            Return _canExecute Is Nothing OrElse _canExecute(CType(parameter, T))
        End Function

        Public Custom Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
            AddHandler(value As EventHandler)
                ' Shares the global requery event, so every RelayCommand(Of T) is re-evaluated
                ' together.
                AddHandler CommandManager.RequerySuggested, value
            End AddHandler
            RemoveHandler(value As EventHandler)
                RemoveHandler CommandManager.RequerySuggested, value
            End RemoveHandler
            RaiseEvent(sender As Object, e As EventArgs)
            End RaiseEvent
        End Event

        Public Sub Execute(parameter As Object) Implements ICommand.Execute
            ' Uses the same cast as CanExecute, so a wrongly typed parameter throws here too.
            _execute(CType(parameter, T))
        End Sub

#End Region

#Region "Fields"

        ReadOnly _execute As Action(Of T)
        ReadOnly _canExecute As Predicate(Of T)

#End Region

    End Class

    Public Enum ProbeSelectionStatus
        PendingSelection = 0     ' "click on the arm-name you want to convert"
        Selected = 1             ' arm-name is selected
        DropDownOpen = 2         ' probe dropdown is open (either on user click or auto-open)
        ' Other names the hosts give these states. A choice still missing is a pending one, which
        ' Form1 highlights. The blinkers alternate the pending look and the normal look: WinForms
        ' as Warning/Default, WPF as Yellow/Green (the colours ProbeStatusToColorConverter gives
        ' pending and selected). An arm 2 the program lacks needs no choice and counts as done,
        ' as Form1 marks it Selected.
        Missing = PendingSelection
        Warning = PendingSelection
        Yellow = PendingSelection
        [Default] = Selected
        Green = Selected
        None = Selected
        NotApplicable = Selected
    End Enum

End Namespace
