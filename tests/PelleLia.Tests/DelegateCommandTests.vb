''' <summary>
''' Checks that DelegateCommand passes the ICommand parameter unchanged to its execute delegate and
''' answers CanExecute from its predicate, true for "yes" and false for "no". It also checks that
''' RaiseCanExecuteChanged reaches a subscribed handler.
''' </summary>
Public Class DelegateCommandTests
    <Fact>
    Public Sub RunsItsDelegatesAndRaisesCanExecuteChanged()
        Dim executedWith As Object = Nothing
        Dim command As New DelegateCommand(Of Object)(Sub(state) executedWith = state, Function(state) "yes".Equals(state))
        Dim raised As Boolean = False
        AddHandler command.CanExecuteChanged, Sub(sender, e) raised = True

        CType(command, Windows.Input.ICommand).Execute("Excel Addin")
        command.RaiseCanExecuteChanged()

        Assert.Equal("Excel Addin", executedWith)
        Assert.True(CType(command, Windows.Input.ICommand).CanExecute("yes"))
        Assert.False(CType(command, Windows.Input.ICommand).CanExecute("no"))
        Assert.True(raised)
    End Sub
End Class
