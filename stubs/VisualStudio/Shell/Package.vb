' Stand-in for Microsoft.VisualStudio.Shell.Package (Visual Studio's managed package framework):
' siting by the host, the package's own menu command service, tool windows and options pages.
Imports System.ComponentModel.Design

Namespace Microsoft.VisualStudio.Shell

    ''' <summary>Base class of a Visual Studio package, as the host sites and starts it.</summary>
    Public MustInherit Class Package
        Implements System.IServiceProvider, IDisposable

        Private mSite As System.IServiceProvider
        Private mCommandService As OleMenuCommandService
        Private ReadOnly mToolWindows As New Dictionary(Of String, ToolWindowPane)
        Private ReadOnly mPages As New Dictionary(Of Type, DialogPage)

        ''' <summary>Called by the host: keeps its service provider, then runs Initialize.</summary>
        Public Function SetSite(site As System.IServiceProvider) As Integer
            mSite = site
            If site IsNot Nothing Then Initialize()
            Return 0
        End Function

        ''' <summary>Runs once the package is sited; packages override it to register their commands.</summary>
        Protected Overridable Sub Initialize()
        End Sub

        ''' <summary>The package's own menu command service first, then the host's services.</summary>
        Protected Overridable Function GetService(serviceType As Type) As Object
            If serviceType Is Nothing Then Return Nothing
            If serviceType Is GetType(IMenuCommandService) OrElse serviceType Is GetType(OleMenuCommandService) Then
                If mCommandService Is Nothing Then mCommandService = New OleMenuCommandService(Me)
                Return mCommandService
            End If
            If mSite Is Nothing Then Return Nothing
            Return mSite.GetService(serviceType)
        End Function

        Private Function GetServiceForProvider(serviceType As Type) As Object Implements System.IServiceProvider.GetService
            Return GetService(serviceType)
        End Function

        ''' <summary>Returns the tool window of this type and instance; creates it when asked to.</summary>
        Public Function FindToolWindow(toolWindowType As Type, id As Integer, create As Boolean) As ToolWindowPane
            Dim key As String = toolWindowType.FullName & "#" & id.ToString()
            Dim pane As ToolWindowPane = Nothing
            If mToolWindows.TryGetValue(key, pane) Then Return pane
            If Not create Then Return Nothing
            pane = DirectCast(Activator.CreateInstance(toolWindowType), ToolWindowPane)
            pane.Package = Me
            pane.Frame = New WindowFrame(Me, pane)
            mToolWindows(key) = pane
            pane.OnToolWindowCreated()
            Return pane
        End Function

        ''' <summary>Returns the single options page of this type, its settings loaded from storage.</summary>
        Public Function GetDialogPage(dialogPageType As Type) As DialogPage
            Dim page As DialogPage = Nothing
            If Not mPages.TryGetValue(dialogPageType, page) Then
                page = DirectCast(Activator.CreateInstance(dialogPageType), DialogPage)
                mPages(dialogPageType) = page
                page.LoadSettingsFromStorage()
            End If
            Return page
        End Function

        ''' <summary>Asks the host to show the options dialog at this page.</summary>
        Public Sub ShowOptionPage(optionsPageType As Type)
            Dim host = TryCast(GetService(GetType(IStandInHost)), IStandInHost)
            If host Is Nothing Then Throw New InvalidOperationException("The host shows no options pages.")
            host.ShowOptionPage(Me, optionsPageType)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Protected Overridable Sub Dispose(disposing As Boolean)
            If disposing Then
                For Each pane In mToolWindows.Values
                    pane.Dispose()
                Next
                mToolWindows.Clear()
                For Each page In mPages.Values
                    page.Dispose()
                Next
                mPages.Clear()
            End If
        End Sub
    End Class

End Namespace
