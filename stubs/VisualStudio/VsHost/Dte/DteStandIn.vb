' Part of the Visual Studio stand-in (VsHost): the automation root object (EnvDTE.DTE and EnvDTE80.DTE2)
' the package gets from its host: the solution, windows, output panes, events and the few commands the
' package runs. Members the package does not call throw NotImplementedException.
Public Class DteStandIn
    Implements EnvDTE.DTE, EnvDTE80.DTE2

    Private ReadOnly mSolution As SolutionStandIn
    Private ReadOnly mWindows As WindowsStandIn
    Private ReadOnly mEvents As EventsStandIn
    Private ReadOnly mSourceControl As SourceControlStandIn
    Private mActiveToolWindow As EnvDTE.Window

    ''' <summary>The Output window; its panes write to the host's output pane and standard output.</summary>
    Public ReadOnly OutputWindow As OutputWindowStandIn

    Public Sub New()
        mEvents = New EventsStandIn(Me)
        mSolution = New SolutionStandIn(Me)
        OutputWindow = New OutputWindowStandIn(Me)
        mWindows = New WindowsStandIn(Me)
        mSourceControl = New SourceControlStandIn(Me)
    End Sub

    ''' <summary>The events the stand-in raises (solution opened/closed, project items added/removed).</summary>
    Public ReadOnly Property EventSource As EventsStandIn
        Get
            Return mEvents
        End Get
    End Property

    Public ReadOnly Property SolutionStandIn As SolutionStandIn
        Get
            Return mSolution
        End Get
    End Property

    Public ReadOnly Property Solution As EnvDTE.Solution Implements EnvDTE.DTE.Solution, EnvDTE80.DTE2.Solution
        Get
            Return mSolution
        End Get
    End Property

    Public ReadOnly Property Windows As EnvDTE.Windows Implements EnvDTE.DTE.Windows, EnvDTE80.DTE2.Windows
        Get
            Return mWindows
        End Get
    End Property

    Public ReadOnly Property Events As EnvDTE.Events Implements EnvDTE.DTE.Events, EnvDTE80.DTE2.Events
        Get
            Return mEvents
        End Get
    End Property

    Public ReadOnly Property Documents As EnvDTE.Documents Implements EnvDTE.DTE.Documents, EnvDTE80.DTE2.Documents
        Get
            Return DocumentHooks.GetDocuments(Me)
        End Get
    End Property

    Public ReadOnly Property ActiveDocument As EnvDTE.Document Implements EnvDTE.DTE.ActiveDocument, EnvDTE80.DTE2.ActiveDocument
        Get
            Return DocumentHooks.GetActiveDocument(Me)
        End Get
    End Property

    ''' <summary>The active document's window; else, as some window is always active in Visual Studio, the last tool window shown.</summary>
    Public ReadOnly Property ActiveWindow As EnvDTE.Window Implements EnvDTE.DTE.ActiveWindow, EnvDTE80.DTE2.ActiveWindow
        Get
            ' When no document window is active and no tool window has been shown yet, this
            ' returns the Output window entry from the window list.
            Return If(DocumentHooks.GetActiveWindow(Me), If(mActiveToolWindow, mWindows.Item(EnvDTE.Constants.vsWindowKindOutput)))
        End Get
    End Property

    ''' <summary>Called when the host shows a package's tool window: it joins the windows and becomes the active one.</summary>
    Public Sub ToolWindowShown(caption As String, objectKind As String, content As Object)
        mActiveToolWindow = mWindows.AddToolWindow(caption, objectKind, content)
    End Sub

    ''' <summary>The stand-in is always in design mode: it neither builds nor debugs.</summary>
    Public ReadOnly Property Mode As EnvDTE.vsIDEMode Implements EnvDTE.DTE.Mode, EnvDTE80.DTE2.Mode
        Get
            Return EnvDTE.vsIDEMode.vsIDEModeDesign
        End Get
    End Property

    Public ReadOnly Property DTE As EnvDTE.DTE Implements EnvDTE.DTE.DTE, EnvDTE80.DTE2.DTE
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property Application As EnvDTE.DTE Implements EnvDTE.DTE.Application, EnvDTE80.DTE2.Application
        Get
            Return Me
        End Get
    End Property

    ''' <summary>No source control here: no file is under it.</summary>
    Public ReadOnly Property SourceControl As EnvDTE.SourceControl Implements EnvDTE.DTE.SourceControl, EnvDTE80.DTE2.SourceControl
        Get
            Return mSourceControl
        End Get
    End Property

    ''' <summary>Runs the commands the package uses: File.OpenFile "path", View.ViewDesigner, File.SaveAll.</summary>
    Public Sub ExecuteCommand(CommandName As String, Optional CommandArgs As String = "") Implements EnvDTE.DTE.ExecuteCommand, EnvDTE80.DTE2.ExecuteCommand
        Dim name = CommandName.Trim()
        Dim args = If(CommandArgs, "").Trim()
        Dim space = name.IndexOf(" "c)
        If space > 0 Then
            args = (name.Substring(space + 1).Trim() & " " & args).Trim()
            name = name.Substring(0, space)
        End If
        Select Case name.ToLowerInvariant()
            Case "file.openfile"
                ' Surrounding double quotes are trimmed from the argument, so both "File.OpenFile
                ' C:\a.vb" and "File.OpenFile ""C:\a.vb""" open the same path. That path is then
                ' looked up among the solution's project items.
                Dim path = args.Trim(""""c)
                Dim item = mSolution.FindProjectItem(path)
                DocumentHooks.OpenFile(Me, item, If(item Is Nothing, path, item.FileNames(1)), EnvDTE.Constants.vsViewKindPrimary)
            Case "view.viewdesigner"
                DocumentHooks.ViewDesigner(Me)
            Case "file.saveall"
                DocumentHooks.SaveAll(Me)
            Case Else
                Throw New ArgumentException("Command """ & name & """ is not available.")
        End Select
    End Sub

    Public Function OpenFile(ViewKind As String, FileName As String) As EnvDTE.Window Implements EnvDTE.DTE.OpenFile, EnvDTE80.DTE2.OpenFile
        Dim item = mSolution.FindProjectItem(FileName)
        Return DocumentHooks.OpenFile(Me, item, If(item Is Nothing, FileName, item.FileNames(1)), ViewKind)
    End Function

    Public ReadOnly Property Name As String Implements EnvDTE.DTE.Name, EnvDTE80.DTE2.Name
        Get
            ' This always gives the fixed name "VsHost", whereas Visual Studio reports its own
            ' product name here.
            Return "VsHost"
        End Get
    End Property

    Public ReadOnly Property Version As String Implements EnvDTE.DTE.Version, EnvDTE80.DTE2.Version
        Get
            ' This is a fixed string whatever host loads the package, whereas Visual Studio
            ' reports the version of the running IDE.
            Return "17.0"
        End Get
    End Property

#Region "Members the package does not call"
    Public ReadOnly Property [FileName]() As String Implements EnvDTE.DTE.FileName, EnvDTE80.DTE2.FileName
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [CommandBars]() As Object Implements EnvDTE.DTE.CommandBars, EnvDTE80.DTE2.CommandBars
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [AddIns]() As EnvDTE.AddIns Implements EnvDTE.DTE.AddIns, EnvDTE80.DTE2.AddIns
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [MainWindow]() As EnvDTE.Window Implements EnvDTE.DTE.MainWindow, EnvDTE80.DTE2.MainWindow
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property [DisplayMode]() As EnvDTE.vsDisplay Implements EnvDTE.DTE.DisplayMode, EnvDTE80.DTE2.DisplayMode
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As EnvDTE.vsDisplay)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property [Commands]() As EnvDTE.Commands Implements EnvDTE.DTE.Commands, EnvDTE80.DTE2.Commands
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [Properties]([Category] As String, [Page] As String) As EnvDTE.Properties Implements EnvDTE.DTE.Properties, EnvDTE80.DTE2.Properties
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [SelectedItems]() As EnvDTE.SelectedItems Implements EnvDTE.DTE.SelectedItems, EnvDTE80.DTE2.SelectedItems
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [CommandLineArguments]() As String Implements EnvDTE.DTE.CommandLineArguments, EnvDTE80.DTE2.CommandLineArguments
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [IsOpenFile]([ViewKind] As String, [FileName] As String) As Boolean Implements EnvDTE.DTE.IsOpenFile, EnvDTE80.DTE2.IsOpenFile
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [LocaleID]() As Integer Implements EnvDTE.DTE.LocaleID, EnvDTE80.DTE2.LocaleID
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [WindowConfigurations]() As EnvDTE.WindowConfigurations Implements EnvDTE.DTE.WindowConfigurations, EnvDTE80.DTE2.WindowConfigurations
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [Globals]() As EnvDTE.Globals Implements EnvDTE.DTE.Globals, EnvDTE80.DTE2.Globals
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [StatusBar]() As EnvDTE.StatusBar Implements EnvDTE.DTE.StatusBar, EnvDTE80.DTE2.StatusBar
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [FullName]() As String Implements EnvDTE.DTE.FullName, EnvDTE80.DTE2.FullName
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property [UserControl]() As Boolean Implements EnvDTE.DTE.UserControl, EnvDTE80.DTE2.UserControl
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property [ObjectExtenders]() As EnvDTE.ObjectExtenders Implements EnvDTE.DTE.ObjectExtenders, EnvDTE80.DTE2.ObjectExtenders
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [Find]() As EnvDTE.Find Implements EnvDTE.DTE.Find, EnvDTE80.DTE2.Find
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [ItemOperations]() As EnvDTE.ItemOperations Implements EnvDTE.DTE.ItemOperations, EnvDTE80.DTE2.ItemOperations
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [UndoContext]() As EnvDTE.UndoContext Implements EnvDTE.DTE.UndoContext, EnvDTE80.DTE2.UndoContext
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [Macros]() As EnvDTE.Macros Implements EnvDTE.DTE.Macros, EnvDTE80.DTE2.Macros
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [ActiveSolutionProjects]() As Object Implements EnvDTE.DTE.ActiveSolutionProjects, EnvDTE80.DTE2.ActiveSolutionProjects
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [MacrosIDE]() As EnvDTE.DTE Implements EnvDTE.DTE.MacrosIDE, EnvDTE80.DTE2.MacrosIDE
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [RegistryRoot]() As String Implements EnvDTE.DTE.RegistryRoot, EnvDTE80.DTE2.RegistryRoot
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [ContextAttributes]() As EnvDTE.ContextAttributes Implements EnvDTE.DTE.ContextAttributes, EnvDTE80.DTE2.ContextAttributes
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property [SuppressUI]() As Boolean Implements EnvDTE.DTE.SuppressUI, EnvDTE80.DTE2.SuppressUI
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property [Debugger]() As EnvDTE.Debugger Implements EnvDTE.DTE.Debugger, EnvDTE80.DTE2.Debugger
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [Edition]() As String Implements EnvDTE.DTE.Edition, EnvDTE80.DTE2.Edition
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Sub [Quit]() Implements EnvDTE.DTE.Quit, EnvDTE80.DTE2.Quit
        Throw New NotImplementedException()
    End Sub
    Public Function [GetObject]([Name] As String) As Object Implements EnvDTE.DTE.GetObject, EnvDTE80.DTE2.GetObject
        Throw New NotImplementedException()
    End Function
    Public Function [LaunchWizard]([VSZFile] As String, ByRef [ContextParams] As Object()) As EnvDTE.wizardResult Implements EnvDTE.DTE.LaunchWizard, EnvDTE80.DTE2.LaunchWizard
        Throw New NotImplementedException()
    End Function
    Public Function [SatelliteDllPath]([Path] As String, [Name] As String) As String Implements EnvDTE.DTE.SatelliteDllPath, EnvDTE80.DTE2.SatelliteDllPath
        Throw New NotImplementedException()
    End Function
    Public ReadOnly Property [ToolWindows]() As EnvDTE80.ToolWindows Implements EnvDTE80.DTE2.ToolWindows
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Function [GetThemeColor]([Element] As EnvDTE80.vsThemeColors) As UInteger Implements EnvDTE80.DTE2.GetThemeColor
        Throw New NotImplementedException()
    End Function
#End Region
End Class

''' <summary>EnvDTE.SourceControl without source control: no file is under it.</summary>
Public Class SourceControlStandIn
    Implements EnvDTE.SourceControl

    Private ReadOnly mDte As DteStandIn

    Public Sub New(dte As DteStandIn)
        mDte = dte
    End Sub

    Public Function IsItemUnderSCC(ItemName As String) As Boolean Implements EnvDTE.SourceControl.IsItemUnderSCC
        Return False
    End Function

    Public Function IsItemCheckedOut(ItemName As String) As Boolean Implements EnvDTE.SourceControl.IsItemCheckedOut
        Return False
    End Function

    Public ReadOnly Property DTE As EnvDTE.DTE Implements EnvDTE.SourceControl.DTE
        Get
            Return mDte
        End Get
    End Property

#Region "Members the package does not call"
    Public ReadOnly Property [Parent]() As EnvDTE.DTE Implements EnvDTE.SourceControl.Parent
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Function [CheckOutItem]([ItemName] As String) As Boolean Implements EnvDTE.SourceControl.CheckOutItem
        Throw New NotImplementedException()
    End Function
    Public Function [CheckOutItems](ByRef [ItemNames] As Object()) As Boolean Implements EnvDTE.SourceControl.CheckOutItems
        Throw New NotImplementedException()
    End Function
    Public Sub [ExcludeItem]([ProjectFile] As String, [ItemName] As String) Implements EnvDTE.SourceControl.ExcludeItem
        Throw New NotImplementedException()
    End Sub
    Public Sub [ExcludeItems]([ProjectFile] As String, ByRef [ItemNames] As Object()) Implements EnvDTE.SourceControl.ExcludeItems
        Throw New NotImplementedException()
    End Sub
#End Region
End Class
