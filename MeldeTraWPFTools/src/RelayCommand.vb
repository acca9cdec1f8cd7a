Imports System.Windows.Input

''' <summary>
''' A command over the execute and can-execute delegates a view model passes, with the command
''' parameter handed to both. WPF asks CanExecute again whenever the CommandManager suggests a
''' requery.
''' </summary>
Public Class RelayCommand(Of T)
    Implements ICommand

    Private ReadOnly mExecute As Action(Of T)
    Private ReadOnly mCanExecute As Func(Of T, Boolean)

    Public Sub New(ByVal execute As Action(Of T), ByVal canExecute As Func(Of T, Boolean))
        mExecute = execute
        mCanExecute = canExecute
    End Sub

    Public Custom Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
        AddHandler(ByVal value As EventHandler)
            AddHandler CommandManager.RequerySuggested, value
        End AddHandler
        RemoveHandler(ByVal value As EventHandler)
            RemoveHandler CommandManager.RequerySuggested, value
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
        End RaiseEvent
    End Event

    Public Function CanExecute(ByVal parameter As Object) As Boolean Implements ICommand.CanExecute
        Return mCanExecute Is Nothing OrElse mCanExecute(CType(parameter, T))
    End Function

    Public Sub Execute(ByVal parameter As Object) Implements ICommand.Execute
        mExecute(CType(parameter, T))
    End Sub

End Class

''' <summary>
''' The same command for delegates that take no parameter.
''' </summary>
Public Class RelayCommand
    Inherits RelayCommand(Of Object)

    Public Sub New(ByVal execute As Action, ByVal canExecute As Func(Of Boolean))
        MyBase.New(Sub(parameter) execute(), Function(parameter) canExecute())
    End Sub

End Class
