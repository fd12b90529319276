Namespace Global.Evrinix_Shared
    ''' <summary>An ICommand that runs the delegates it is built from.</summary>
    Public Class DelegateCommand(Of T)
        Implements System.Windows.Input.ICommand

        Private ReadOnly _execute As Action(Of T)
        Private ReadOnly _canExecute As Func(Of T, Boolean)

        Public Event CanExecuteChanged As EventHandler Implements System.Windows.Input.ICommand.CanExecuteChanged

        ''' <summary>
        ''' Neither delegate is checked here, and CanExecute and Execute call them directly, so both
        ''' must be supplied.
        ''' </summary>
        Public Sub New(execute As Action(Of T), canExecute As Func(Of T, Boolean))
            _execute = execute
            _canExecute = canExecute
        End Sub

        Public Function CanExecute(parameter As Object) As Boolean Implements System.Windows.Input.ICommand.CanExecute
            ' ICommand hands the parameter over as Object, and it is converted to T with CType
            ' before the predicate sees it.
            Return _canExecute(CType(parameter, T))
        End Function

        Public Sub Execute(parameter As Object) Implements System.Windows.Input.ICommand.Execute
            _execute(CType(parameter, T))
        End Sub

        Public Sub RaiseCanExecuteChanged()
            ' Nothing raises this on its own: call it whenever the predicate's answer may have
            ' changed, so listeners ask CanExecute again.
            RaiseEvent CanExecuteChanged(Me, EventArgs.Empty)
        End Sub
    End Class
End Namespace
