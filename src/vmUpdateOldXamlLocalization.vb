' View model for a WPF confirmation dialog that shows a list of component names. The caller must
' set Wnd to the dialog window. OK and Cancel then set its DialogResult and close it, and they do
' nothing while Wnd is unset.
Imports System.Collections.ObjectModel
Imports System.Windows

Public Class vmUpdateOldXamlLocalization

    Friend Property Wnd() As Window

    Private _OKCommand As System.Windows.Input.ICommand = New RelayCommand(AddressOf Execute_OKCommand)
    Public ReadOnly Property OKCommand() As System.Windows.Input.ICommand
        Get
            Return _OKCommand
        End Get
    End Property

    Private _CancelCommand As System.Windows.Input.ICommand = New RelayCommand(AddressOf Execute_CancelCommand)
    Public ReadOnly Property CancelCommand() As System.Windows.Input.ICommand
        Get
            Return _CancelCommand
        End Get
    End Property

    ''' <summary>
    ''' Filled by the caller, and because it is observable, additions made after binding still reach
    ''' the view.
    ''' </summary>
    Private _ComponentList As New ObservableCollection(Of String)
    Public ReadOnly Property ComponentList() As ObservableCollection(Of String)
        Get
            Return _ComponentList
        End Get
    End Property

    Private Sub Execute_OKCommand(ByVal obj As Object)
        If Wnd IsNot Nothing Then
            Wnd.DialogResult = True
            Wnd.Close()
        End If
    End Sub

    Private Sub Execute_CancelCommand(ByVal obj As Object)
        If Wnd IsNot Nothing Then
            Wnd.DialogResult = False
            Wnd.Close()
        End If
    End Sub

End Class
