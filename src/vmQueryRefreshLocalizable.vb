' View model for a yes/no WPF prompt about refreshing localizable settings. The Yes and No
' commands record the answer in DoIt and close the window passed as their command parameter.
' RefreshLocalization reads and writes the Windows Forms option directly, so that setting persists
' whatever the answer.
Imports System.ComponentModel
Imports System.Windows

Public Class vmQueryRefreshLocalizable
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Defaults to True, so a window closed without either command counts as a yes.
    ''' </summary>
    Private _DoIt As Boolean = True

    Public ReadOnly Property DoIt() As Boolean
        Get
            Return _DoIt
        End Get
    End Property

    Private _YesCommand As System.Windows.Input.ICommand = New RelayCommand(AddressOf Execute_YesCommand)
    Public ReadOnly Property YesCommand() As System.Windows.Input.ICommand
        Get
            Return _YesCommand
        End Get
    End Property

    Private _NoCommand As System.Windows.Input.ICommand = New RelayCommand(AddressOf Execute_NoCommand)
    Public ReadOnly Property NoCommand() As System.Windows.Input.ICommand
        Get
            Return _NoCommand
        End Get
    End Property


    Public Property RefreshLocalization() As Boolean
        Get
            Return WindowsFormsSettings.RefreshLocalization
        End Get
        Set(ByVal value As Boolean)
            ' Each assignment is saved to storage at once, not only kept in memory.
            WindowsFormsSettings.RefreshLocalization = value
            WindowsFormsSettings.SaveSettingsToStorage()
        End Set
    End Property

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Standard functions and subs that are always the same
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub NotifyPropertyChanged(ByVal info As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

    Private Sub Execute_YesCommand(ByVal obj As Object)
        _DoIt = True
        TryCast(obj, Window).Close()
    End Sub
    Private Sub Execute_NoCommand(ByVal obj As Object)
        _DoIt = False
        TryCast(obj, Window).Close()
    End Sub

End Class
