' Plain stand-in for Prism 4's DelegateCommand (Microsoft.Practices.Prism.Commands), which no
' package registry here serves: a command that runs one delegate and asks another whether it may.
Imports System.Windows.Input

Namespace Microsoft.Practices.Prism.Commands

    Public Class DelegateCommand(Of T)
        Implements ICommand

        Private ReadOnly m_Execute As Action(Of T)
        Private ReadOnly m_CanExecute As Func(Of T, Boolean)

        Public Sub New(execute As Action(Of T))
            Me.New(execute, Function(parameter) True)
        End Sub

        Public Sub New(execute As Action(Of T), canExecute As Func(Of T, Boolean))
            m_Execute = execute
            m_CanExecute = canExecute
        End Sub

        Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

        Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
            Return m_CanExecute(CType(parameter, T))
        End Function

        Public Sub Execute(parameter As Object) Implements ICommand.Execute
            m_Execute(CType(parameter, T))
        End Sub
    End Class

End Namespace
