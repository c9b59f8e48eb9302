' View model for a WPF dialog that lists missing resources with their languages and records
' whether the user confirmed or cancelled. The caller fills MissingResources, shows the window,
' and reads Result after it closes. Both commands expect the window itself as their command
' parameter.
Imports System.Windows

Public Class ResourceAndLanguage
    Public Property Resource As String
    Public Property Language As String
End Class
Public Class vmMissingUnmanagedResources
    ''' <summary>
    ''' One list instance lives as long as the object, and callers add to it directly.
    ''' </summary>
    Private _MissingResources As New List(Of ResourceAndLanguage)
    ''' <summary>
    ''' Starts as Cancel, so closing the window without either command reports Cancel.
    ''' </summary>
    Private _Result As System.Windows.Forms.DialogResult = System.Windows.Forms.DialogResult.Cancel

    Public ReadOnly Property MissingResources As List(Of ResourceAndLanguage)
        Get
            Return _MissingResources
        End Get
    End Property
    Public ReadOnly Property Result() As System.Windows.Forms.DialogResult
        Get
            Return _Result
        End Get
    End Property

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
    ''' Any failure while closing, including a parameter that is not a Window, is shown through
    ''' frmError instead of propagating to the caller.
    ''' </summary>
    Private Sub Execute_OKCommand(ByVal obj As Object)
        Try
            _Result = System.Windows.Forms.DialogResult.OK
            TryCast(obj, Window).Close()
        Catch ex As Exception
            Using ex2 As New frmError
                ex2.ShowError(ex, "")
            End Using
        End Try
    End Sub

    Private Sub Execute_CancelCommand(ByVal obj As Object)
        Try
            _Result = System.Windows.Forms.DialogResult.Cancel
            TryCast(obj, Window).Close()
        Catch ex As Exception
            Using ex2 As New frmError
                ex2.ShowError(ex, "")
            End Using
        End Try
    End Sub

End Class
