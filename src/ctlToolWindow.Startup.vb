Imports System.IO
Imports EnvDTE
Imports Microsoft.VisualStudio
Imports Microsoft.VisualStudio.Shell

Partial Public Class ctlToolWindow
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Start-up of the tool window, called once by the pane that created it: sets the globals that
    ''' the rest of the code reads, opens the log file and the output pane, hooks the DTE events and
    ''' loads the projects of a solution that is already open.
    ''' </summary>
    Friend Sub InitializeToolWindow(ByVal Pane As ToolWindowPane)
        mAddInWindowPane = Pane
        controlToolWindow = Me
        tgvControlsGlobal = tgvControls
        tgvSourceGlobal = tgvSource
        tgvResourcesGlobal = tgvResources
        spProgressGlobal = spProgress
        ActiveProjects = New List(Of clsProject)
        ActiveLanguages = New MyCultureInfoCollection
        SearchInfo = New clsSearchInfo

        ' The incremental search panel closes after a pause in typing; Elapsed runs on the UI thread.
        SearchTimer = New System.Timers.Timer(2000)
        SearchTimer.AutoReset = False
        SearchTimer.SynchronizingObject = Me

        VersionString = GetType(ctlToolWindow).Assembly.GetName.Version.ToString
        Try
            ' The same folder that "Open the log directory" shows.
            Dim LogDir As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments) & "\MultiLang\Log"
            Directory.CreateDirectory(LogDir)
            LogName = LogDir & "\MultiLang.log"
            LogFile = New StreamWriter(LogName, False)
            LogFile.AutoFlush = True
            Log("Start of Multi-Language " & VersionString)
        Catch ex As Exception
            LogFile = Nothing
        End Try

        Try
            oOutputPane = GetOutputWindoWPane(ml_string(94, "Multi-Language for Visual Studio"), False)
        Catch ex As Exception
            oOutputPane = Nothing
        End Try

        ' The translation memory (global database) the options name; their OnApply reopens it.
        OpenGlobalDatabaseConnection()

        Try
            Dim Ev As EnvDTE.Events = oDte.Events
            SolutionEv = Ev.SolutionEvents
            WindowEv = Ev.WindowEvents
            BuildEv = Ev.BuildEvents
            ProjectItemsEv = CType(oDte2.Events, EnvDTE80.Events2).ProjectItemsEvents
            DebuggerEv = Ev.DebuggerEvents
            CodeModelEv = CType(oDte2.Events, EnvDTE80.Events2).CodeModelEvents
            F3Ev = Ev.CommandEvents(VSConstants.GUID_VSStandardCommandSet97.ToString("B"), VSConstants.VSStd97CmdID.FindNext)
            EscapeEv = Ev.CommandEvents(VSConstants.VSStd2K.ToString("B"), 103) ' VSStd2KCmdID.CANCEL (the enum also holds Cancel, which Visual Basic cannot tell apart)
            OptionsEv = Ev.CommandEvents(VSConstants.GUID_VSStandardCommandSet97.ToString("B"), VSConstants.VSStd97CmdID.ToolsOptions)
        Catch ex As Exception
            Log("DTE events not available: " & ex.Message)
        End Try

        ' The general options decide the online translators and the help file, now and when applied.
        AddHandler GeneralSettings.Apply, AddressOf SettingsChanged
        SettingsChanged()

        ' No project is active yet: the toolbar starts as ProjectClose leaves it.
        ProjectClose(Nothing)
        If oDte.Solution IsNot Nothing AndAlso oDte.Solution.IsOpen Then
            SolutionEv_Opened()
        Else
            SolutionEv_AfterClosing()
        End If
    End Sub

End Class
