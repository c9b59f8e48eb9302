' Stand-in for Visual Studio's shell services that show windows (IVsUIShell and the Tools > Options
' dialog): the host program (VsHost) offers this through its service provider, and the stand-in MPF
' classes below ask for it to show a tool window's pane or an options page.
Namespace Microsoft.VisualStudio.Shell

    ''' <summary>What the stand-in MPF asks of the host program: show windows in its main window.</summary>
    Public Interface IStandInHost
        ''' <summary>Puts the pane's Window into the host's main window and shows it.</summary>
        Sub ShowToolWindow(pane As ToolWindowPane)
        ''' <summary>Shows the package's options pages, with the page of the given type selected.</summary>
        Sub ShowOptionPage(package As Package, pageType As Type)
    End Interface

End Namespace
