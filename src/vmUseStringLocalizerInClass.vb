' View model for a WPF choice between two source-code support modes for a class. Each command
' stores its mode in Mode and closes win if it is set. The caller reads Mode afterwards, and it
' keeps its earlier value if the window closes without a command.
Imports System.Windows

Friend Class vmUseStringLocalizerInClass
    Public Property win() As Window
    Public Property ClassName() As String
    Public Property Mode() As enumSourceCodeSupport

    Private _LocalizerCommand As System.Windows.Input.ICommand = New RelayCommand(AddressOf Execute_LocalizerCommand)
    Public ReadOnly Property LocalizerCommand() As System.Windows.Input.ICommand
        Get
            Return _LocalizerCommand
        End Get
    End Property

    Private _NamedResCommand As System.Windows.Input.ICommand = New RelayCommand(AddressOf Execute_NamedResCommand)
    Public ReadOnly Property NamedResCommand() As System.Windows.Input.ICommand
        Get
            Return _NamedResCommand
        End Get
    End Property

    Private Sub Execute_LocalizerCommand(ByVal obj As Object)
        ' Mode is set before closing, so it already holds the choice when the caller resumes.
        Mode = enumSourceCodeSupport.StringLocalizer
        If win IsNot Nothing Then
            win.Close()
        End If
    End Sub

    Private Sub Execute_NamedResCommand(ByVal obj As Object)
        Mode = enumSourceCodeSupport.NamedResources
        If win IsNot Nothing Then
            win.Close()
        End If
    End Sub

End Class
