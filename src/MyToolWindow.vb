Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Microsoft.VisualStudio.Shell

''' <summary>
''' The Multi-Language tool window. The package finds or creates it with FindToolWindow; the pane
''' creates ctlToolWindow, hands it to the host as its Window and runs the control's start-up.
''' </summary>
<Guid("1f5e3c52-8f0b-4a4e-9a61-5d2b0f6d7c31")>
Public Class MyToolWindow
    Inherits ToolWindowPane

    Private control As ctlToolWindow

    Public Sub New()
        MyBase.New(Nothing)
        Me.Caption = ml_string(94, "Multi-Language for Visual Studio")
        control = New ctlToolWindow()
        control.InitializeToolWindow(Me)
    End Sub

    Public Overrides ReadOnly Property Window() As IWin32Window
        Get
            Return control
        End Get
    End Property

End Class
