' Stand-in for Microsoft.VisualStudio.Shell.WindowPane and ToolWindowPane (Visual Studio's managed package
' framework): a pane holds a Windows Forms control (Window) that the host puts into its main window when
' the pane's Frame is shown.
Imports System.Windows.Forms
Imports Microsoft.VisualStudio.Shell.Interop

Namespace Microsoft.VisualStudio.Shell

    ''' <summary>A pane whose Window the host shows.</summary>
    Public MustInherit Class WindowPane
        Implements System.IServiceProvider, IDisposable

        Private ReadOnly mProvider As System.IServiceProvider

        Protected Sub New(provider As System.IServiceProvider)
            mProvider = provider
        End Sub

        ''' <summary>The control shown in the pane; derived panes return theirs.</summary>
        Public Overridable ReadOnly Property Window As IWin32Window
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>Set by Package.FindToolWindow on the panes it creates.</summary>
        Public Property Package As Object

        ''' <summary>The provider given at construction, else the package's services.</summary>
        Protected Overridable Function GetService(serviceType As Type) As Object
            Dim provider = If(mProvider, TryCast(Package, System.IServiceProvider))
            If provider Is Nothing Then Return Nothing
            Return provider.GetService(serviceType)
        End Function

        Private Function GetServiceForProvider(serviceType As Type) As Object Implements System.IServiceProvider.GetService
            Return GetService(serviceType)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Protected Overridable Sub Dispose(disposing As Boolean)
            If disposing Then
                Dim control = TryCast(Window, IDisposable)
                If control IsNot Nothing Then control.Dispose()
            End If
        End Sub
    End Class

    ''' <summary>A tool window's pane: a caption and the frame that shows it.</summary>
    Public Class ToolWindowPane
        Inherits WindowPane

        Public Sub New()
            MyBase.New(Nothing)
        End Sub

        Public Sub New(provider As System.IServiceProvider)
            MyBase.New(provider)
        End Sub

        ''' <summary>Title the host shows above the pane.</summary>
        Public Property Caption As String

        ''' <summary>The window frame (an IVsWindowFrame) that shows the pane.</summary>
        Public Property Frame As Object

        ''' <summary>Called by Package.FindToolWindow once the pane and its frame exist.</summary>
        Public Overridable Sub OnToolWindowCreated()
        End Sub
    End Class

    ''' <summary>The frame of a tool window: Show asks the host to show the pane.</summary>
    Friend NotInheritable Class WindowFrame
        Implements IVsWindowFrame

        Private ReadOnly mPackage As System.IServiceProvider
        Private ReadOnly mPane As ToolWindowPane

        Friend Sub New(package As System.IServiceProvider, pane As ToolWindowPane)
            mPackage = package
            mPane = pane
        End Sub

        Public Function Show() As Integer Implements IVsWindowFrame.Show
            Dim host = TryCast(mPackage.GetService(GetType(IStandInHost)), IStandInHost)
            If host Is Nothing Then Return &H80004005 ' E_FAIL
            host.ShowToolWindow(mPane)
            Return 0
        End Function

        Public Function Hide() As Integer Implements IVsWindowFrame.Hide
            Throw New NotImplementedException()
        End Function

        Public Function IsVisible() As Integer Implements IVsWindowFrame.IsVisible
            Throw New NotImplementedException()
        End Function

        Public Function ShowNoActivate() As Integer Implements IVsWindowFrame.ShowNoActivate
            Throw New NotImplementedException()
        End Function

        Public Function CloseFrame(grfSaveOptions As UInteger) As Integer Implements IVsWindowFrame.CloseFrame
            Throw New NotImplementedException()
        End Function

        Public Function SetFramePos(dwSFP As VSSETFRAMEPOS, ByRef rguidRelativeTo As Guid, x As Integer, y As Integer, cx As Integer, cy As Integer) As Integer Implements IVsWindowFrame.SetFramePos
            Throw New NotImplementedException()
        End Function

        Public Function GetFramePos(pdwSFP() As VSSETFRAMEPOS, ByRef pguidRelativeTo As Guid, ByRef px As Integer, ByRef py As Integer, ByRef pcx As Integer, ByRef pcy As Integer) As Integer Implements IVsWindowFrame.GetFramePos
            Throw New NotImplementedException()
        End Function

        Public Function GetProperty(propid As Integer, ByRef pvar As Object) As Integer Implements IVsWindowFrame.GetProperty
            Throw New NotImplementedException()
        End Function

        Public Function SetProperty(propid As Integer, var As Object) As Integer Implements IVsWindowFrame.SetProperty
            Throw New NotImplementedException()
        End Function

        Public Function GetGuidProperty(propid As Integer, ByRef pguid As Guid) As Integer Implements IVsWindowFrame.GetGuidProperty
            Throw New NotImplementedException()
        End Function

        Public Function SetGuidProperty(propid As Integer, ByRef rguid As Guid) As Integer Implements IVsWindowFrame.SetGuidProperty
            Throw New NotImplementedException()
        End Function

        Public Function QueryViewInterface(ByRef riid As Guid, ByRef ppv As IntPtr) As Integer Implements IVsWindowFrame.QueryViewInterface
            Throw New NotImplementedException()
        End Function

        Public Function IsOnScreen(ByRef pfOnScreen As Integer) As Integer Implements IVsWindowFrame.IsOnScreen
            Throw New NotImplementedException()
        End Function
    End Class

End Namespace
