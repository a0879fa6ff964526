' Stand-in for Prism 4's DelegateCommand (Microsoft.Practices.Prism.Commands), which is not served:
' a command that calls the given delegates.
Namespace Microsoft.Practices.Prism.Commands

    Public Class DelegateCommand(Of T)
        Implements System.Windows.Input.ICommand

        Private ReadOnly m_Execute As Action(Of T)
        Private ReadOnly m_CanExecute As Func(Of T, Boolean)

        Public Event CanExecuteChanged As EventHandler Implements System.Windows.Input.ICommand.CanExecuteChanged

        ''' <summary>
        ''' Null delegates are accepted here, and a missing canExecuteMethod means always
        ''' executable; Prism 4's constructor throws ArgumentNullException when either delegate is
        ''' null.
        ''' </summary>
        Public Sub New(ByVal executeMethod As Action(Of T), Optional ByVal canExecuteMethod As Func(Of T, Boolean) = Nothing)
            m_Execute = executeMethod
            m_CanExecute = canExecuteMethod
        End Sub

        Public Function CanExecute(ByVal parameter As T) As Boolean
            Return m_CanExecute Is Nothing OrElse m_CanExecute(parameter)
        End Function

        Public Sub Execute(ByVal parameter As T)
            m_Execute(parameter)
        End Sub

        Public Sub RaiseCanExecuteChanged()
            RaiseEvent CanExecuteChanged(Me, EventArgs.Empty)
        End Sub

        Private Function ICommand_CanExecute(parameter As Object) As Boolean Implements System.Windows.Input.ICommand.CanExecute
            Return CanExecute(CType(parameter, T))
        End Function

        Private Sub ICommand_Execute(parameter As Object) Implements System.Windows.Input.ICommand.Execute
            Execute(CType(parameter, T))
        End Sub
    End Class

End Namespace
