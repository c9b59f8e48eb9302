' Works out which steps a project still needs so that a language-selection form is shown at
' application start-up, lists those steps in a grid, and carries out the outstanding ones when the
' user clicks Add Now. ShowAddLanguageSelect picks one Init routine by project kind. That routine
' fills Hits with action items marked done or required, and stores templates, located functions
' and a text wrapper in fields. btDoIt_Click then walks Hits in list order and reads those same
' fields, so an Init routine must run first. The wrapper is saved after the loop and disposed once
' the dialog closes.
Imports System.Collections.Generic
Imports System.IO

Imports EnvDTE
Imports EnvDTE80

''' <summary>A dialog for showing the language-selection dialog plus making the ML application use it.</summary>
Friend Class frmAddLanguageSelect2

#Region "Private vars"
  ''' <summary>
  ''' The project being inspected and changed. It is set on each call to ShowAddLanguageSelect and
  ''' used by every Init routine and by btDoIt_Click.
  ''' </summary>
  Private mMLProject As clsProject
  ''' <summary>
  ''' Value handed back by ShowAddLanguageSelect. It is reset to Cancel at the start of each call
  ''' and set again by the Close button.
  ''' </summary>
  Private Response As DialogResult
  ''' <summary>
  ''' Action items shown in the grid through bsActions. An Init routine adds them in the order they
  ''' must be carried out, and btDoIt_Click processes them in that same order. A later item can
  ''' therefore rely on an earlier one, such as the Startup handler needing ApplicationEvents.vb
  ''' first.
  ''' </summary>
  Private Hits As New List(Of clsActionListItem)
  Private LSTemplate As String ' The .vb or .cs file
  ''' <summary>
  ''' File-name part of LSTemplate, e.g. a template at ...\SelectLanguage.vb gives
  ''' SelectLanguage.vb. This is the name looked up with GetPit to tell whether the form is already
  ''' in the project.
  ''' </summary>
  Private LSCompName As String
  Private LSTemplate_h As String ' The .h file (if relevant)
  ''' <summary>
  ''' Header file name. Besides the GetPit check, it is the name written into the #include line that
  ''' btDoIt_Click adds for C++ and MFC projects.
  ''' </summary>
  Private LSCompName_h As String
  Private LSTemplate_resx As String ' The .resx file (if relevant) - C++ only
  Private LSCompName_resx As String
  Private LSTemplate_xaml As String ' The .xaml file (if relevant) for WPF
  Private LSCompName_xaml As String
  ''' <summary>
  ''' Only the MFC path sets this. btDoIt_Click checks that the file exists and merges it into the
  ''' first .rc file of the project.
  ''' </summary>
  Private LSTemplate_ini As String
  ''' <summary>
  ''' StartupObject project property as read by InitForVB or InitForCS. btDoIt_Click splits it at
  ''' the first dot to get the form name for Application.Run. The other Init routines do not read
  ''' it.
  ''' </summary>
  Private StartupObject As String
  ''' <summary>
  ''' Main procedure found by InitForVB or InitForCS, or Nothing when none exists. Its start and end
  ''' points bound the text searches and the insertions made for the Sub Main actions.
  ''' </summary>
  Private SubMain As CodeFunction
  Private WinMain As Object ' Unmanaged MFC equivalent of SubMain. You'd think a function would be an actual CodeFunction, and Microsoft does define this method that gets a CodeFunction from the function name, but if the function is in a different file (UnmanagedMultiLangCpp.cpp in my example) and not expanded, then the GetStartPoint call that appears a couple of lines after the definition of function GetCodeFunction in the MSDN help page throws a NotImplementedException.
  ''' <summary>
  ''' Start-up routine located by an Init routine: MyApplication_Startup for VB
  ''' application-framework projects, the handler named in the application definition for WPF, or
  ''' OnLaunched for Windows Store. Nothing means the Add step is still required, and btDoIt_Click
  ''' looks it up again before editing it.
  ''' </summary>
  Private StartupHandler As CodeFunction
  ''' <summary>
  ''' Editor wrapper over the file that receives code insertions. An Init routine creates it when
  ''' the target function or code file exists, several btDoIt_Click cases replace it with one over
  ''' another file, the end of btDoIt_Click saves it, and ShowAddLanguageSelect disposes it.
  ''' </summary>
  Private SubMainCodeElWrap As TextViewWrapper = Nothing
  Private mXamlParser As clsXamlParser
  ''' <summary>
  ''' Handler name and class name read from the application definition XAML by FindStartupHandler.
  ''' Both are reset to Nothing before each read, so a missing entry leaves them empty.
  ''' </summary>
  Private WpfStartupName As String = Nothing
  Private WpfClassName As String = Nothing
  ''' <summary>
  ''' Application definition item (the XAML file) and its code-behind item. AppCodePit is found by
  ''' appending the language extension to the XAML item name.
  ''' </summary>
  Private AppDefnPit As ProjectItem = Nothing
  Private AppCodePit As ProjectItem = Nothing
#End Region

  ''' <summary>Displays this dialog and enacts the users choice if Proceed is in the passed set.</summary>
  Public Function ShowAddLanguageSelect(ByVal MLProject As clsProject _
                            , ByVal XamlParser As clsXamlParser _
                            ) As DialogResult
    ' Resets the shared state for this run before any Init routine reads it.
    Response = DialogResult.Cancel
    mMLProject = MLProject
    mXamlParser = XamlParser


    Dim Proceed As Boolean = False
    ' Project kind is tested in a fixed order: Windows Store, then WPF, then unmanaged, then
    ' managed by language. A combination with no matching case, such as a Windows Store project in
    ' C++, leaves Proceed False. No dialog is then shown and Cancel is returned.
    If mMLProject.WindowsStoreApp Then
      Select Case mMLProject.ProgrammingLanguage
        Case enumProgrammingLanguage.clVisualBasic
          ' VB WS
          Proceed = InitWindowsStoreForVB()
        Case enumProgrammingLanguage.clCSharp
          ' CS WS
          Proceed = InitWindowsStoreForCS()
      End Select
    ElseIf mMLProject.WPFProject Then
      Select Case mMLProject.ProgrammingLanguage
        Case enumProgrammingLanguage.clVisualBasic
          ' VB WPF
          Proceed = InitWPFForVB()
        Case enumProgrammingLanguage.clCSharp
          ' CS WPF
          Proceed = InitWPFForCS()
      End Select
    Else
      ' Any unmanaged project that is neither Windows Store nor WPF takes the MFC path, whatever
      ' its language setting.
      If Not mMLProject.ManagedCode Then
        Proceed = InitMFC()
      Else
        Select Case mMLProject.ProgrammingLanguage
          Case enumProgrammingLanguage.clVisualBasic
            Proceed = InitForVB()
          Case enumProgrammingLanguage.clCSharp
            Proceed = InitForCS()
          Case enumProgrammingLanguage.clCpp
            Proceed = InitForCPP()
        End Select
      End If
    End If

    ' DataSource is cleared first so that Clear empties only the BindingSource's own list and not
    ' Hits. Rebinding to Hits then shows the items the Init routine just added.
    With bsActions
      .DataSource = Nothing
      .Clear()
      .DataSource = Hits
    End With
    dgActionList.Refresh()

    ' The dialog is modal and owned by controlToolWindow, so btDoIt_Click runs while ShowDialog is
    ' still waiting.
    If Proceed Then
      Me.ShowDialog(controlToolWindow)
    End If

    ' This cleanup runs whether or not the dialog was shown. Disposing the wrapper releases the
    ' editor view opened by the Init routine or by btDoIt_Click.
    mXamlParser = Nothing

    If SubMainCodeElWrap IsNot Nothing Then
      SubMainCodeElWrap.Dispose()
      SubMainCodeElWrap = Nothing
    End If
    Return Response
  End Function

  ''' <summary>
  ''' Builds the VB action list. With the application framework, the form is shown from
  ''' MyApplication_Startup in ApplicationEvents.vb. Without it, a Sub Main shows the form, then
  ''' runs the previous start-up form, and Sub Main becomes the start-up object. Returns True on
  ''' both paths.
  ''' </summary>
  Private Function InitForVB() As Boolean
    Dim Proceed As Boolean = False

    ' Get the structure of the currently choosen form
    StartupObject = mMLProject.Project.Properties.Item("StartupObject").Value

    ' Smart-device projects use their own template. Either choice ends up in LSTemplate, and only
    ' its file name is used for the presence check.
    If mMLProject.SmartDeviceProject Then
      LSTemplate = AddInSettings.SD_VBLangSelectTemplate
    Else
      LSTemplate = AddInSettings.VBLangSelectTemplate
    End If
    ' A StartupObject such as WindowsApplication1.My.MyApplication means the application framework
    ' is on. Any other value, including Sub Main or a form name, takes the Sub Main path.
    If StartupObject.EndsWith(".MyApplication", StringComparison.OrdinalIgnoreCase) Then
      ' We display using a form shown from the Myapplication_Startup handler.

      Hits.Add(New clsActionListItem( _
        clsActionListItem.enumActionCode.ac_NoAction _
        , MLString.ml_string(998, "VB.NET project using application framework") _
        ))

      Dim LangSelectInitAction As New clsActionListItem(clsActionListItem.enumActionCode.ac_LangSelect_AddForm, MLString.ml_string(55, "Add the Language-Selection Form to the project."))
      LSCompName = IO.Path.GetFileName(LSTemplate)
      If mMLProject.GetPit(LSCompName) Is Nothing Then
        LangSelectInitAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
      Else
        LangSelectInitAction.SetInitialState(clsActionListItem.enumActionState.asDone, MLString.ml_string(845, "Already present"))
      End If
      Hits.Add(LangSelectInitAction)

      ' The VB events file is looked up by its internal name in the project's forms-and-controls
      ' list, not through GetPit.
      Dim AppEventController As clsFile = mMLProject.FormsAndControls.Files.FindByInternalName("ApplicationEvents.vb")
      Dim AddAppEventsInitAction As New clsActionListItem(clsActionListItem.enumActionCode.ac_LangSelect_AddAppEventsVB, MLString.ml_string(1001, "Add file ApplicationEvents.vb to the project"))
      If AppEventController Is Nothing Then
        AddAppEventsInitAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
      Else
        AddAppEventsInitAction.SetInitialState(clsActionListItem.enumActionState.asDone, MLString.ml_string(845, "Already present"))
      End If
      Hits.Add(AddAppEventsInitAction)

      ' Searches the whole project code model for a non-shared function with this name, scanning
      ' into classes.
      StartupHandler = RecursiveFindCodeElement("MyApplication_Startup", vsCMElement.vsCMElementFunction _
        , mMLProject.Project.CodeModel.CodeElements, enumShared.IsNotShared, enumScanClasses.Yes, False, 0)
      Dim AddStartupHandlerInitAction As New clsActionListItem(clsActionListItem.enumActionCode.ac_LangSelect_AddStartupHandler, MLString.ml_string(1002, "Add event handler MyApplication_Startup to the project"))
      If StartupHandler Is Nothing Then
        AddStartupHandlerInitAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
      Else
        AddStartupHandlerInitAction.SetInitialState(clsActionListItem.enumActionState.asDone, MLString.ml_string(845, "Already present"))
      End If
      Hits.Add(AddStartupHandlerInitAction)

      Dim ShowFromMyStartupInitAction As New clsActionListItem(clsActionListItem.enumActionCode.ac_LangSelect_ShowFromStartupHandler, MLString.ml_string(1003, "Show the Language-Selection Form from MyApplication_Startup"))
      If StartupHandler Is Nothing Then
        ShowFromMyStartupInitAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
      Else
        ' The wrapper is opened over the file that holds the handler, so the later insertion in
        ' btDoIt_Click edits that file.
        SubMainCodeElWrap = New TextViewWrapper(StartupHandler.ProjectItem, False)
        Dim ep1 As EditPoint = StartupHandler.StartPoint.CreateEditPoint
        ' FindPattern searches forward from the start of the handler and may match code after it.
        ' A match on a line past the handler's end line counts as not present.
        If Not ep1.FindPattern("frmLang.LoadSettingsAndShow") OrElse ep1.Line > StartupHandler.EndPoint.Line Then
          ShowFromMyStartupInitAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
        Else
          ShowFromMyStartupInitAction.SetInitialState(clsActionListItem.enumActionState.asDone, MLString.ml_string(845, "Already present"))
        End If
      End If
      Hits.Add(ShowFromMyStartupInitAction)

      Proceed = True
    Else
      ' Non MyApplication project

      Hits.Add(New clsActionListItem( _
        clsActionListItem.enumActionCode.ac_NoAction _
        , MLString.ml_string(1004, "VB.NET project without application framework") _
        ))

      Dim LangSelectInitAction As New clsActionListItem(clsActionListItem.enumActionCode.ac_LangSelect_AddForm, MLString.ml_string(55, "Add the Language-Selection Form to the project."))
      LSCompName = IO.Path.GetFileName(LSTemplate)
      If mMLProject.GetPit(LSCompName) Is Nothing Then
        LangSelectInitAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
      Else
        LangSelectInitAction.SetInitialState(clsActionListItem.enumActionState.asDone, MLString.ml_string(845, "Already present"))
      End If
      Hits.Add(LangSelectInitAction)

      ' Main may be shared or not, but it is only looked for one class level deep.
      SubMain = RecursiveFindCodeElement("Main", vsCMElement.vsCMElementFunction _
        , mMLProject.Project.CodeModel.CodeElements, enumShared.DontCare, enumScanClasses.OneLevelOnly, False, 0)
      Dim AddSubMainInitAction As New clsActionListItem(clsActionListItem.enumActionCode.ac_LangSelect_AddSubMain, MLString.ml_string(1005, "Add a Sub Main to the project"))
      If SubMain Is Nothing Then
        AddSubMainInitAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
      Else
        AddSubMainInitAction.SetInitialState(clsActionListItem.enumActionState.asDone, MLString.ml_string(845, "Already present"))
      End If
      Hits.Add(AddSubMainInitAction)

      Dim ShowFromSubMainInitAction As New clsActionListItem(clsActionListItem.enumActionCode.ac_LangSelect_ShowFromSubMain, MLString.ml_string(57, "Show the Language-Selection Form from Sub Main."))
      Dim StartFromSubMainInitAction As New clsActionListItem(clsActionListItem.enumActionCode.ac_LangSelect_StartApplication, MLString.ml_string(59, "Show the previous Start-up Object from Sub Main."))
      If SubMain Is Nothing Then
        ShowFromSubMainInitAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
        StartFromSubMainInitAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
      Else
        SubMainCodeElWrap = New TextViewWrapper(SubMain.ProjectItem, False)
        Dim ep1 As EditPoint = SubMain.StartPoint.CreateEditPoint
        If Not ep1.FindPattern("frmLang.LoadSettingsAndShow") OrElse ep1.Line > SubMain.EndPoint.Line Then
          ShowFromSubMainInitAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
        Else
          ShowFromSubMainInitAction.SetInitialState(clsActionListItem.enumActionState.asDone, MLString.ml_string(845, "Already present"))
        End If

        ' A fresh edit point is needed because the previous FindPattern moved ep1 to its match.
        ' Application.Run must likewise lie within Sub Main to count as present.
        ep1 = SubMain.StartPoint.CreateEditPoint
        If Not ep1.FindPattern("Application.Run") OrElse ep1.Line > SubMain.EndPoint.Line Then
          StartFromSubMainInitAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
        Else
          StartFromSubMainInitAction.SetInitialState(clsActionListItem.enumActionState.asDone, MLString.ml_string(845, "Already present"))
        End If
      End If
      Hits.Add(ShowFromSubMainInitAction)
      Hits.Add(StartFromSubMainInitAction)

      Dim SubMainStartupInitAction As New clsActionListItem(clsActionListItem.enumActionCode.ac_LangSelect_SubMainStartup, MLString.ml_string(58, "Make Sub Main the Start-up Object."))
      ' An empty StartupObject and the text Sub Main (in any case) both mean Sub Main already
      ' starts the project. For example, WindowsApplication1.Form1 makes this step Required.
      If StartupObject.Length = 0 Then
        SubMainStartupInitAction.SetInitialState(clsActionListItem.enumActionState.asDone, MLString.ml_string(1009, "Already done"))
      Else
        If String.Compare(StartupObject, "Sub Main", True) = 0 Then
          SubMainStartupInitAction.SetInitialState(clsActionListItem.enumActionState.asDone, MLString.ml_string(1009, "Already done"))
        Else
          SubMainStartupInitAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
        End If
      End If
      Hits.Add(SubMainStartupInitAction)

      Proceed = True
    End If

    Return Proceed
  End Function

  ''' <summary>
  ''' Builds the C# list: the form, a main() function, and the call that shows the form from it. C#
  ''' projects get no separate start-application or start-up-object step. The method returns True on
  ''' every path.
  ''' </summary>
  Private Function InitForCS() As Boolean

    Hits.Add(New clsActionListItem( _
      clsActionListItem.enumActionCode.ac_NoAction _
      , MLString.ml_string(1011, "C# project") _
      ))

    If mMLProject.SmartDeviceProject Then
      LSTemplate = AddInSettings.SD_CSLangSelectTemplate
    Else
      LSTemplate = AddInSettings.CSLangSelectTemplate
    End If

    Dim LangSelectInitAction As New clsActionListItem(clsActionListItem.enumActionCode.ac_LangSelect_AddForm, MLString.ml_string(55, "Add the Language-Selection Form to the project."))
    LSCompName = IO.Path.GetFileName(LSTemplate)
    If mMLProject.GetPit(LSCompName) Is Nothing Then
      LangSelectInitAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
    Else
      LangSelectInitAction.SetInitialState(clsActionListItem.enumActionState.asDone, MLString.ml_string(845, "Already present"))
    End If
    Hits.Add(LangSelectInitAction)

    StartupObject = mMLProject.Project.Properties.Item("StartupObject").Value
    Dim StartClass As CodeClass = Nothing
    ' A non-empty StartupObject is taken as a full class name and resolved with
    ' RecursiveFindCodeElementEx. When that finds nothing, the search falls back to the first main
    ' anywhere in the project.
    If StartupObject IsNot Nothing AndAlso StartupObject.Length > 0 Then
      ' Find the class specified by the startupobject.
      StartClass = RecursiveFindCodeElementEx(StartupObject _
                                , vsCMElement.vsCMElementClass _
                                , mMLProject.Project.CodeModel.CodeElements _
                                )
    End If
    If StartClass IsNot Nothing Then
      ' Find the main in the startup class.
      ' CS SD project template puts Main in a class called CZLaunch.
      SubMain = RecursiveFindCodeElementInChildren("main" _
                                   , vsCMElement.vsCMElementFunction _
                                   , StartClass _
                                   , enumShared.DontCare _
                                   , enumScanClasses.Yes _
                                   , False _
                                   , 0 _
                                   )
    Else
      ' Find the first main in the project, regardless of the class!
      ' CS Universal project template puts Main in a class called CApp1
      ' where StartupObject is "Jibber_Jabber.App1". If I also create a
      ' second program it's got its own class called CApp2 but it does
      ' not set the StartupObject at all.
      ' In the universal project template Main is in file App.xaml.cs
      ' and form main.xaml contains the class CMainPage, so we don't know
      ' which of the cs files is the start up file.
      SubMain = RecursiveFindCodeElement("main" _
                                   , vsCMElement.vsCMElementFunction _
                                   , mMLProject.Project.CodeModel.CodeElements _
                                   , enumShared.DontCare _
                                   , enumScanClasses.Yes _
                                   , False _
                                   , 0 _
                                   )
    End If
    Dim AddSubMainInitAction As New clsActionListItem(clsActionListItem.enumActionCode.ac_LangSelect_AddSubMain, MLString.ml_string(1012, "Add a main() function to the project"))
    If SubMain Is Nothing Then
      AddSubMainInitAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
    Else
      AddSubMainInitAction.SetInitialState(clsActionListItem.enumActionState.asDone, MLString.ml_string(845, "Already present"))
    End If
    Hits.Add(AddSubMainInitAction)

    Dim ShowFromSubMainInitAction As New clsActionListItem(clsActionListItem.enumActionCode.ac_LangSelect_ShowFromSubMain, MLString.ml_string(1013, "Show the Language-Selection Form from the main() function"))
    If SubMain Is Nothing Then
      ShowFromSubMainInitAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
    Else
      ' The wrapper covers the file that holds main(), where btDoIt_Click will insert the call.
      SubMainCodeElWrap = New TextViewWrapper(SubMain.ProjectItem, False)
      Dim ep1 As EditPoint = SubMain.StartPoint.CreateEditPoint
      If Not ep1.FindPattern("frmLang.LoadSettingsAndShow") OrElse ep1.Line > SubMain.EndPoint.Line Then
        ShowFromSubMainInitAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
      Else
        ShowFromSubMainInitAction.SetInitialState(clsActionListItem.enumActionState.asDone, MLString.ml_string(845, "Already present"))
      End If
    End If
    Hits.Add(ShowFromSubMainInitAction)

    Return True
  End Function

  ''' <summary>
  ''' Builds the managed C++ list. The form counts as present only when all three of its files
  ''' (.cpp, .h and .resx) are in the project. The found main is kept in the late-bound WinMain
  ''' field.
  ''' </summary>
  Private Function InitForCPP() As Boolean

    Hits.Add(New clsActionListItem( _
      clsActionListItem.enumActionCode.ac_NoAction _
      , MLString.ml_string(1014, "C++ project") _
      ))

    LSTemplate = AddInSettings.CPPLangSelectTemplate_cpp
    LSTemplate_h = AddInSettings.CPPLangSelectTemplate_h
    LSTemplate_resx = AddInSettings.CPPLangSelectTemplate_resx
    LSCompName = IO.Path.GetFileName(LSTemplate)
    LSCompName_h = IO.Path.GetFileName(LSTemplate_h)
    LSCompName_resx = IO.Path.GetFileName(LSTemplate_resx)
    Dim LangSelectInitAction As New clsActionListItem(clsActionListItem.enumActionCode.ac_LangSelect_AddForm, MLString.ml_string(55, "Add the Language-Selection Form to the project."))
    ' OrElse stops at the first missing file. Any one missing file makes the whole step Required,
    ' and btDoIt_Click then adds all three.
    If (mMLProject.GetPit(LSCompName) Is Nothing) OrElse (mMLProject.GetPit(LSCompName_h) Is Nothing) OrElse (mMLProject.GetPit(LSCompName_resx) Is Nothing) Then
      LangSelectInitAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
    Else
      LangSelectInitAction.SetInitialState(clsActionListItem.enumActionState.asDone, MLString.ml_string(845, "Already present"))
    End If
    Hits.Add(LangSelectInitAction)

    WinMain = RecursiveFindCodeElement("main", vsCMElement.vsCMElementFunction _
      , mMLProject.Project.CodeModel.CodeElements, enumShared.IsNotShared, enumScanClasses.Yes, False, 0)
    Dim AddSubMainInitAction As New clsActionListItem(clsActionListItem.enumActionCode.ac_LangSelect_AddSubMain, MLString.ml_string(1012, "Add a main() function to the project"))
    If WinMain Is Nothing Then
      AddSubMainInitAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
    Else
      AddSubMainInitAction.SetInitialState(clsActionListItem.enumActionState.asDone, MLString.ml_string(845, "Already present"))
    End If
    Hits.Add(AddSubMainInitAction)

    Dim ShowFromSubMainInitAction As New clsActionListItem(clsActionListItem.enumActionCode.ac_LangSelect_ShowFromSubMain, MLString.ml_string(1013, "Show the Language-Selection Form from the main() function"))
    If WinMain Is Nothing Then
      ShowFromSubMainInitAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
    Else
      Dim pit As ProjectItem = WinMain.ProjectItem
      SubMainCodeElWrap = New TextViewWrapper(pit, False)
      Dim ep1 As EditPoint = WinMain.StartPoint.CreateEditPoint
      ' C++/CLI calls the method through a handle, so the marker text uses -> instead of a dot.
      If Not ep1.FindPattern("frmLang->LoadSettingsAndShow") OrElse ep1.Line > WinMain.EndPoint.Line Then
        ShowFromSubMainInitAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
      Else
        ShowFromSubMainInitAction.SetInitialState(clsActionListItem.enumActionState.asDone, MLString.ml_string(845, "Already present"))
      End If
    End If
    Hits.Add(ShowFromSubMainInitAction)

    Return True
  End Function

  ''' <summary>
  ''' Builds the WPF C# list: the form and its XAML, the application definition XAML and its
  ''' code-behind, a Startup handler named in that XAML, and the call that shows the form from it.
  ''' Returns True on every path.
  ''' </summary>
  Private Function InitWPFForCS() As Boolean

    Hits.Add(New clsActionListItem( _
      clsActionListItem.enumActionCode.ac_NoAction _
      , MLString.ml_string(1303, "WPF C# project") _
      ))

    LSTemplate = AddInSettings.WpfCsLangSelectTemplate
    LSTemplate_xaml = AddInSettings.WpfXamlLangSelectTemplate
    LSCompName = IO.Path.GetFileName(LSTemplate)
    LSCompName_xaml = IO.Path.GetFileName(LSTemplate_xaml)
    Dim LangSelectInitAction As New clsActionListItem(clsActionListItem.enumActionCode.ac_LangSelect_AddForm, MLString.ml_string(55, "Add the Language-Selection Form to the project."))
    ' Both the code file and the XAML file must be present for the form step to count as done.
    If (mMLProject.GetPit(LSCompName) Is Nothing) OrElse (mMLProject.GetPit(LSCompName_xaml) Is Nothing) Then
      LangSelectInitAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
    Else
      LangSelectInitAction.SetInitialState(clsActionListItem.enumActionState.asDone, MLString.ml_string(845, "Already present"))
    End If
    Hits.Add(LangSelectInitAction)

    AppDefnPit = mMLProject.GetApplicationDefinitionPit
    Dim AddAppDefnXamlAction As New clsActionListItem(clsActionListItem.enumActionCode.ac_LangSelect_AddAppDefnXaml, MLString.ml_string(1304, "Add an application definition file"))
    Dim AddAppDefnCodeAction As New clsActionListItem(clsActionListItem.enumActionCode.ac_LangSelect_AddAppDefnCodeCS, MLString.ml_string(1308, "Add an application definition code file"))
    If AppDefnPit Is Nothing Then
      AddAppDefnXamlAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
    Else
      AddAppDefnXamlAction.SetInitialState(clsActionListItem.enumActionState.asDone, MLString.ml_string(845, "Already present"))
      ' The code-behind name is the XAML item name plus .cs, so App.xaml gives App.xaml.cs.
      ' AppCodePit is only looked up when the XAML item exists.
      Dim codeName As String = AppDefnPit.Name & ".cs"
      AppCodePit = mMLProject.GetPit(codeName)
    End If
    If AppCodePit Is Nothing Then
      AddAppDefnCodeAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
    Else
      AddAppDefnCodeAction.SetInitialState(clsActionListItem.enumActionState.asDone, MLString.ml_string(845, "Already present"))
      ' The wrapper is opened over the code-behind because both the handler and the show call are
      ' inserted there.
      SubMainCodeElWrap = New TextViewWrapper(AppCodePit, False)
    End If
    Hits.Add(AddAppDefnXamlAction)
    Hits.Add(AddAppDefnCodeAction)

    Dim AddAppDefnStartupHandlerAction As New clsActionListItem(clsActionListItem.enumActionCode.ac_LangSelect_AddAppDefnStartupHandlerCS, MLString.ml_string(1305, "Add an Application.Startup event handler"))
    WpfClassName = Nothing
    WpfStartupName = Nothing
    StartupHandler = Nothing
    If AppDefnPit IsNot Nothing Then
      ' The parser reads the class name and the Startup handler name from the XAML into the two
      ' fields passed to it.
      mXamlParser.FindStartupHandler(AppDefnPit, mMLProject, WpfClassName, WpfStartupName)
    End If
    ' Without a handler name there is nothing to look up. StartupHandler then stays Nothing, so
    ' the Add step is Required.
    If HasContent(WpfStartupName) Then
      Dim appClass As CodeClass = RecursiveFindCodeElementEx(WpfClassName _
                                             , vsCMElement.vsCMElementClass _
                                             , mMLProject.Project.CodeModel.CodeElements _
                                             )
      If appClass IsNot Nothing Then
        StartupHandler = RecursiveFindCodeElement(WpfStartupName _
                                   , vsCMElement.vsCMElementFunction _
                                   , appClass.Members _
                                   , enumShared.IsNotShared _
                                   , enumScanClasses.Yes _
                                   , False _
                                   , 0 _
                                   )
      End If
    End If
    If StartupHandler Is Nothing Then
      AddAppDefnStartupHandlerAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
    Else
      AddAppDefnStartupHandlerAction.SetInitialState(clsActionListItem.enumActionState.asDone, MLString.ml_string(845, "Already present"))
    End If
    Hits.Add(AddAppDefnStartupHandlerAction)

    Dim ShowFromWpfStartupHandlerAction As New clsActionListItem(clsActionListItem.enumActionCode.ac_LangSelect_ShowFromWpfStartupHandlerCS, MLString.ml_string(1306, "Show the Language-Selection Form from the Application.Startup event handler"))
    ' Starts as Required and becomes Already present only when the marker is found inside the
    ' handler in the code-behind file.
    ShowFromWpfStartupHandlerAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
    If AppCodePit IsNot Nothing AndAlso HasContent(WpfStartupName) Then
      Dim codeEl As CodeElement = Nothing
      ' A Nothing code model produces a message and leaves codeEl Nothing, so the step stays
      ' Required rather than failing.
      If AppCodePit.FileCodeModel Is Nothing Then
        clsMessage.ShowMessage(String.Format(MLString.ml_string(1044, "Can't access code model for {0}. Sometimes this means that the Build Action for the project item is not set to Compile."), AppCodePit.Name), MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
      Else
        codeEl = RecursiveFindCodeElement(WpfStartupName _
                                          , vsCMElement.vsCMElementFunction _
                                          , AppCodePit.FileCodeModel.CodeElements _
                                          , enumShared.IsNotShared _
                                          , enumScanClasses.Yes _
                                          , False _
                                          , 0 _
                                          )
      End If
      If codeEl IsNot Nothing Then
        Dim ep As EditPoint = codeEl.StartPoint.CreateEditPoint
        ' FindPattern succeeding is tested first. The match must then lie on a line strictly
        ' before the handler's end line.
        If ep.FindPattern(".LoadSettingsAndShow") AndAlso ep.Line < codeEl.EndPoint.Line Then
          ShowFromWpfStartupHandlerAction.SetInitialState(clsActionListItem.enumActionState.asDone, MLString.ml_string(845, "Already present"))
        End If
      End If
    End If
    Hits.Add(ShowFromWpfStartupHandlerAction)

    Return True
  End Function

  ''' <summary>
  ''' Same checks as InitWPFForCS, but for VB: the code-behind is the XAML name plus .vb, and the VB
  ''' action codes are used, so btDoIt_Click writes VB syntax.
  ''' </summary>
  Private Function InitWPFForVB() As Boolean

    ' Hmm. The problem with this is that you do not know whether they will
    ' want to use MyApplication or a VBApplication form.
    ' In the VBApplication form you have to provide your own main()
    ' function. Right now I force you to use VBApplication
    Hits.Add(New clsActionListItem( _
      clsActionListItem.enumActionCode.ac_NoAction _
      , MLString.ml_string(1307, "WPF VB project") _
      ))

    LSTemplate = AddInSettings.WpfVbLangSelectTemplate
    LSTemplate_xaml = AddInSettings.WpfXamlLangSelectTemplate
    LSCompName = IO.Path.GetFileName(LSTemplate)
    LSCompName_xaml = IO.Path.GetFileName(LSTemplate_xaml)
    Dim LangSelectInitAction As New clsActionListItem(clsActionListItem.enumActionCode.ac_LangSelect_AddForm, MLString.ml_string(55, "Add the Language-Selection Form to the project."))
    If (mMLProject.GetPit(LSCompName) Is Nothing) OrElse (mMLProject.GetPit(LSCompName_xaml) Is Nothing) Then
      LangSelectInitAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
    Else
      LangSelectInitAction.SetInitialState(clsActionListItem.enumActionState.asDone, MLString.ml_string(845, "Already present"))
    End If
    Hits.Add(LangSelectInitAction)

    AppDefnPit = mMLProject.GetApplicationDefinitionPit
    Dim AddAppDefnXamlAction As New clsActionListItem(clsActionListItem.enumActionCode.ac_LangSelect_AddAppDefnXaml, MLString.ml_string(1304, "Add an application definition file"))
    Dim AddAppDefnCodeAction As New clsActionListItem(clsActionListItem.enumActionCode.ac_LangSelect_AddAppDefnCodeVB, MLString.ml_string(1308, "Add an application definition code file"))
    If AppDefnPit Is Nothing Then
      AddAppDefnXamlAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
    Else
      AddAppDefnXamlAction.SetInitialState(clsActionListItem.enumActionState.asDone, MLString.ml_string(845, "Already present"))
      Dim codeName As String = AppDefnPit.Name & ".vb"
      AppCodePit = mMLProject.GetPit(codeName)
    End If
    If AppCodePit Is Nothing Then
      AddAppDefnCodeAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
    Else
      AddAppDefnCodeAction.SetInitialState(clsActionListItem.enumActionState.asDone, MLString.ml_string(845, "Already present"))
      SubMainCodeElWrap = New TextViewWrapper(AppCodePit, False)
    End If
    Hits.Add(AddAppDefnXamlAction)
    Hits.Add(AddAppDefnCodeAction)

    Dim AddAppDefnStartupHandlerAction As New clsActionListItem(clsActionListItem.enumActionCode.ac_LangSelect_AddAppDefnStartupHandlerVB, MLString.ml_string(1305, "Add an Application.Startup event handler"))
    WpfClassName = Nothing
    WpfStartupName = Nothing
    StartupHandler = Nothing
    If AppDefnPit IsNot Nothing Then
      mXamlParser.FindStartupHandler(AppDefnPit, mMLProject, WpfClassName, WpfStartupName)
    End If
    If HasContent(WpfStartupName) Then
      Dim appClass As CodeClass = RecursiveFindCodeElementEx(WpfClassName _
                                             , vsCMElement.vsCMElementClass _
                                             , mMLProject.Project.CodeModel.CodeElements _
                                             )
      If appClass IsNot Nothing Then
        StartupHandler = RecursiveFindCodeElement(WpfStartupName _
                                   , vsCMElement.vsCMElementFunction _
                                   , appClass.Members _
                                   , enumShared.IsNotShared _
                                   , enumScanClasses.Yes _
                                   , False _
                                   , 0 _
                                   )
      End If
    End If
    If StartupHandler Is Nothing Then
      AddAppDefnStartupHandlerAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
    Else
      AddAppDefnStartupHandlerAction.SetInitialState(clsActionListItem.enumActionState.asDone, MLString.ml_string(845, "Already present"))
    End If
    Hits.Add(AddAppDefnStartupHandlerAction)

    Dim ShowFromWpfStartupHandlerAction As New clsActionListItem(clsActionListItem.enumActionCode.ac_LangSelect_ShowFromWpfStartupHandlerVB, MLString.ml_string(1306, "Show the Language-Selection Form from the Application.Startup event handler"))
    ShowFromWpfStartupHandlerAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
    If AppCodePit IsNot Nothing AndAlso HasContent(WpfStartupName) Then
      Dim codeEl As CodeElement = Nothing
      If AppCodePit.FileCodeModel Is Nothing Then
        clsMessage.ShowMessage(String.Format(MLString.ml_string(1044, "Can't access code model for {0}. Sometimes this means that the Build Action for the project item is not set to Compile."), AppCodePit.Name), MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
      Else
        codeEl = RecursiveFindCodeElement(WpfStartupName _
                                          , vsCMElement.vsCMElementFunction _
                                          , AppCodePit.FileCodeModel.CodeElements _
                                          , enumShared.IsNotShared _
                                          , enumScanClasses.Yes _
                                          , False _
                                          , 0 _
                                          )
      End If
      If codeEl IsNot Nothing Then
        Dim ep As EditPoint = codeEl.StartPoint.CreateEditPoint
        If ep.FindPattern(".LoadSettingsAndShow") AndAlso ep.Line < codeEl.EndPoint.Line Then
          ShowFromWpfStartupHandlerAction.SetInitialState(clsActionListItem.enumActionState.asDone, MLString.ml_string(845, "Already present"))
        End If
      End If
    End If
    Hits.Add(ShowFromWpfStartupHandlerAction)

    Return True
  End Function

  ''' <summary>
  ''' Builds the Windows Store C# list. The start-up routine is OnLaunched in the application class,
  ''' and the show step looks for MultiLang.SelectLanguage inside it. No wrapper is opened here;
  ''' btDoIt_Click opens one over the code-behind when it edits OnLaunched.
  ''' </summary>
  Private Function InitWindowsStoreForCS() As Boolean

    Hits.Add(New clsActionListItem( _
      clsActionListItem.enumActionCode.ac_NoAction _
      , MLString.ml_string(3662, "Windows Store project in C#") _
      ))

    LSTemplate = AddInSettings.WinStore_CsLangSelectTemplate
    LSTemplate_xaml = AddInSettings.WinStore_XamlLangSelectTemplate
    LSCompName = IO.Path.GetFileName(LSTemplate)
    LSCompName_xaml = IO.Path.GetFileName(LSTemplate_xaml)
    Dim LangSelectInitAction As New clsActionListItem(clsActionListItem.enumActionCode.ac_LangSelect_AddForm, MLString.ml_string(3663, "Add the Language-Selection page to the project."))
    If (mMLProject.GetPit(LSCompName) Is Nothing) OrElse (mMLProject.GetPit(LSCompName_xaml) Is Nothing) Then
      LangSelectInitAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
    Else
      LangSelectInitAction.SetInitialState(clsActionListItem.enumActionState.asDone, MLString.ml_string(845, "Already present"))
    End If
    Hits.Add(LangSelectInitAction)

    AppDefnPit = mMLProject.GetApplicationDefinitionPit
    Dim AddAppDefnXamlAction As New clsActionListItem(clsActionListItem.enumActionCode.ac_LangSelect_AddAppDefnXaml, MLString.ml_string(1304, "Add an application definition file"))
    Dim AddAppDefnCodeAction As New clsActionListItem(clsActionListItem.enumActionCode.ac_LangSelect_AddAppDefnCodeCS, MLString.ml_string(1308, "Add an application definition code file"))
    If AppDefnPit Is Nothing Then
      AddAppDefnXamlAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
    Else
      AddAppDefnXamlAction.SetInitialState(clsActionListItem.enumActionState.asDone, MLString.ml_string(845, "Already present"))
      Dim codeName As String = AppDefnPit.Name & ".cs"
      AppCodePit = mMLProject.GetPit(codeName)
    End If
    If AppCodePit Is Nothing Then
      AddAppDefnCodeAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
    Else
      AddAppDefnCodeAction.SetInitialState(clsActionListItem.enumActionState.asDone, MLString.ml_string(845, "Already present"))
    End If
    Hits.Add(AddAppDefnXamlAction)
    Hits.Add(AddAppDefnCodeAction)

    Dim AddAppDefnStartupHandlerAction As New clsActionListItem(clsActionListItem.enumActionCode.ac_LangSelect_AddOnLaunchedCS, MLString.ml_string(3664, "OnLaunched function"))
    WpfClassName = Nothing
    WpfStartupName = Nothing
    StartupHandler = Nothing
    If AppDefnPit IsNot Nothing Then
      mXamlParser.FindStartupHandler(AppDefnPit, mMLProject, WpfClassName, WpfStartupName)
    End If
    ' Only the class name is needed here, because the routine looked for is OnLaunched by fixed
    ' name rather than a handler named in the XAML.
    If HasContent(WpfClassName) Then
      Dim appClass As CodeClass = RecursiveFindCodeElementEx(WpfClassName _
                                             , vsCMElement.vsCMElementClass _
                                             , mMLProject.Project.CodeModel.CodeElements _
                                             )
      If appClass IsNot Nothing Then
        StartupHandler = RecursiveFindCodeElement("OnLaunched" _
                                   , vsCMElement.vsCMElementFunction _
                                   , appClass.Members _
                                   , enumShared.IsNotShared _
                                   , enumScanClasses.Yes _
                                   , False _
                                   , 0 _
                                   )
      End If
    End If
    If StartupHandler Is Nothing Then
      AddAppDefnStartupHandlerAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
    Else
      AddAppDefnStartupHandlerAction.SetInitialState(clsActionListItem.enumActionState.asDone, MLString.ml_string(845, "Already present"))
    End If
    Hits.Add(AddAppDefnStartupHandlerAction)

    Dim ShowFromOnLaunchedHandlerAction As New clsActionListItem(clsActionListItem.enumActionCode.ac_LangSelect_ShowFromOnLaunchedCS, MLString.ml_string(3665, "Show the Language-Selection page from the OnLaunched function"))
    ShowFromOnLaunchedHandlerAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
    ' The marker is searched from the start of OnLaunched and must fall on a line before its end
    ' line.
    If StartupHandler IsNot Nothing Then
      Dim ep As EditPoint = StartupHandler.StartPoint.CreateEditPoint
      If ep.FindPattern("MultiLang.SelectLanguage") AndAlso ep.Line < StartupHandler.EndPoint.Line Then
        ShowFromOnLaunchedHandlerAction.SetInitialState(clsActionListItem.enumActionState.asDone, MLString.ml_string(845, "Already present"))
      End If
    End If
    Hits.Add(ShowFromOnLaunchedHandlerAction)

    Return True
  End Function

  ''' <summary>
  ''' Same steps as InitWindowsStoreForCS, but for VB. Here OnLaunched is found with
  ''' RecursiveFindCodeElementInClass, which takes the class name and the member name together.
  ''' </summary>
  Private Function InitWindowsStoreForVB() As Boolean

    ' Hmm. The problem with this is that you do not know whether they will
    ' want to use MyApplication or a VBApplication form.
    ' In the VBApplication form you have to provide your own main()
    ' function. Right now I force you to use VBApplication
    Hits.Add(New clsActionListItem( _
      clsActionListItem.enumActionCode.ac_NoAction _
      , MLString.ml_string(3666, "Windows Store project in VB") _
      ))

    LSTemplate = AddInSettings.WinStore_VbLangSelectTemplate
    LSTemplate_xaml = AddInSettings.WinStore_XamlLangSelectTemplate
    LSCompName = IO.Path.GetFileName(LSTemplate)
    LSCompName_xaml = IO.Path.GetFileName(LSTemplate_xaml)
    Dim LangSelectInitAction As New clsActionListItem(clsActionListItem.enumActionCode.ac_LangSelect_AddForm, MLString.ml_string(3663, "Add the Language-Selection page to the project."))
    If (mMLProject.GetPit(LSCompName) Is Nothing) OrElse (mMLProject.GetPit(LSCompName_xaml) Is Nothing) Then
      LangSelectInitAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
    Else
      LangSelectInitAction.SetInitialState(clsActionListItem.enumActionState.asDone, MLString.ml_string(845, "Already present"))
    End If
    Hits.Add(LangSelectInitAction)

    AppDefnPit = mMLProject.GetApplicationDefinitionPit
    Dim AddAppDefnXamlAction As New clsActionListItem(clsActionListItem.enumActionCode.ac_LangSelect_AddAppDefnXaml, MLString.ml_string(1304, "Add an application definition file"))
    Dim AddAppDefnCodeAction As New clsActionListItem(clsActionListItem.enumActionCode.ac_LangSelect_AddAppDefnCodeVB, MLString.ml_string(1308, "Add an application definition code file"))
    If AppDefnPit Is Nothing Then
      AddAppDefnXamlAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
    Else
      AddAppDefnXamlAction.SetInitialState(clsActionListItem.enumActionState.asDone, MLString.ml_string(845, "Already present"))
      Dim codeName As String = AppDefnPit.Name & ".vb"
      AppCodePit = mMLProject.GetPit(codeName)
    End If
    If AppCodePit Is Nothing Then
      AddAppDefnCodeAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
    Else
      AddAppDefnCodeAction.SetInitialState(clsActionListItem.enumActionState.asDone, MLString.ml_string(845, "Already present"))
    End If
    Hits.Add(AddAppDefnXamlAction)
    Hits.Add(AddAppDefnCodeAction)

    Dim AddAppDefnStartupHandlerAction As New clsActionListItem(clsActionListItem.enumActionCode.ac_LangSelect_AddOnLaunchedCS, MLString.ml_string(3664, "OnLaunched function"))
    WpfClassName = Nothing
    WpfStartupName = Nothing
    StartupHandler = Nothing
    If AppDefnPit IsNot Nothing Then
      mXamlParser.FindStartupHandler(AppDefnPit, mMLProject, WpfClassName, WpfStartupName)
    End If
    If HasContent(WpfClassName) Then
      StartupHandler = RecursiveFindCodeElementInClass(WpfClassName _
                                                           , "OnLaunched" _
                                                           , vsCMElement.vsCMElementFunction _
                                                           , mMLProject.Project.CodeModel.CodeElements _
                                                           , 0 _
                                                           )
    End If
    If StartupHandler Is Nothing Then
      AddAppDefnStartupHandlerAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
    Else
      AddAppDefnStartupHandlerAction.SetInitialState(clsActionListItem.enumActionState.asDone, MLString.ml_string(845, "Already present"))
    End If
    Hits.Add(AddAppDefnStartupHandlerAction)

    Dim ShowFromOnLaunchedHandlerAction As New clsActionListItem(clsActionListItem.enumActionCode.ac_LangSelect_ShowFromOnLaunchedVB, MLString.ml_string(3665, "Show the Language-Selection page from the OnLaunched function"))
    ShowFromOnLaunchedHandlerAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
    If StartupHandler IsNot Nothing Then
      Dim ep As EditPoint = StartupHandler.StartPoint.CreateEditPoint
      If ep.FindPattern("MultiLang.SelectLanguage") AndAlso ep.Line < StartupHandler.EndPoint.Line Then
        ShowFromOnLaunchedHandlerAction.SetInitialState(clsActionListItem.enumActionState.asDone, MLString.ml_string(845, "Already present"))
      End If
    End If
    Hits.Add(ShowFromOnLaunchedHandlerAction)

    Return True
  End Function

  ''' <summary>
  ''' Builds the unmanaged C++/MFC list: the dialog .cpp and .h, an InitInstance function, and the
  ''' call that shows the dialog from it. Before that, it closes each .rc file of the project
  ''' through CloseRc.
  ''' </summary>
  Private Function InitMFC() As Boolean
    ' Close any open RC file in order to avoid problems with the Clipboard.
    ' CodeWiz code needs to write to the C/B and ClipBrd does not allow you
    ' to write to it if another app is showing it in a locked state.
    For Each fi As clsFile In mMLProject.FormsAndControls.Files
      ' Only the first file name of each item is checked. It is lowercased so that .RC also
      ' matches.
      Dim fn As String = fi.Pit.FileNames(0)
      If fn.ToLower.EndsWith(".rc") Then
        CloseRc(fn)
      End If
    Next

    Dim LSInitAction As clsActionListItem
    Dim AddSubMainInitAction As clsActionListItem
    Dim ShowFromSubMainInitAction As clsActionListItem

    Hits.Add(New clsActionListItem(clsActionListItem.enumActionCode.ac_NoAction, MLString.ml_string(1549, "Unmanaged C++/MFC project")))

    LSTemplate = AddInSettings.Unmanaged_SelectTemplate_cpp
    LSTemplate_h = AddInSettings.Unmanaged_SelectTemplate_h
    ' The .ini template is not part of the presence check below. It is only used when the resource
    ' is merged in btDoIt_Click.
    LSTemplate_ini = AddInSettings.Unmanaged_SelectTemplate_ini
    LSCompName = IO.Path.GetFileName(LSTemplate)
    LSCompName_h = IO.Path.GetFileName(LSTemplate_h)
    LSInitAction = New clsActionListItem(clsActionListItem.enumActionCode.ac_LangSelect_AddForm, MLString.ml_string(55, "Add the Language-Selection Form to the project."))
    If (mMLProject.GetPit(LSCompName) Is Nothing) OrElse (mMLProject.GetPit(LSCompName_h) Is Nothing) Then
      LSInitAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
    Else
      LSInitAction.SetInitialState(clsActionListItem.enumActionState.asDone, MLString.ml_string(845, "Already present"))
    End If
    Hits.Add(LSInitAction)

    ' InitInstance plays the role of main for MFC and is stored in WinMain, like the managed C++
    ' main.
    WinMain = RecursiveFindCodeElement("InitInstance", vsCMElement.vsCMElementFunction _
      , mMLProject.Project.CodeModel.CodeElements, enumShared.IsNotShared, enumScanClasses.Yes, False, 0)
    AddSubMainInitAction = New clsActionListItem(clsActionListItem.enumActionCode.ac_LangSelect_AddSubMain, MLString.ml_string(1550, "Add InitInstance() function to the project"))
    If WinMain Is Nothing Then
      AddSubMainInitAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
    Else
      AddSubMainInitAction.SetInitialState(clsActionListItem.enumActionState.asDone, MLString.ml_string(845, "Already present"))
    End If
    Hits.Add(AddSubMainInitAction)

    ShowFromSubMainInitAction = New clsActionListItem(clsActionListItem.enumActionCode.ac_LangSelect_ShowFromSubMain, MLString.ml_string(1551, "Show the Language-Selection Form from the InitInstance() function"))
    If WinMain Is Nothing Then
      ShowFromSubMainInitAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
    Else
      Dim pit As ProjectItem = WinMain.ProjectItem
      SubMainCodeElWrap = New TextViewWrapper(pit, False)
      Dim ep1 As EditPoint = WinMain.StartPoint.CreateEditPoint
      ' The MFC snippet declares a local named sl, so sl.LoadSettingsAndShow marks an earlier
      ' insertion.
      If Not ep1.FindPattern("sl.LoadSettingsAndShow") OrElse ep1.Line > WinMain.EndPoint.Line Then
        ShowFromSubMainInitAction.SetInitialState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1000, "Required"))
      Else
        ShowFromSubMainInitAction.SetInitialState(clsActionListItem.enumActionState.asDone, MLString.ml_string(845, "Already present"))
      End If
    End If
    Hits.Add(ShowFromSubMainInitAction)

    Return True
  End Function

#Region " D I A L O G   B U T T O N S "

  Private Sub btClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btClose.Click

    ' Tell the caller to cancel
    Response = DialogResult.Cancel

    Me.Close()

  End Sub

  ''' <summary>
  ''' Carries out the outstanding actions in Hits, in list order, and records their final states.
  ''' Each case relies on fields set by the Init routine: the templates, SubMain, WinMain,
  ''' StartupHandler, the wrapper and the WPF names. Any exception ends the whole run in the error
  ''' dialog.
  ''' </summary>
  Private Sub btDoIt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btDoIt.Click
    Try
      Dim TextEdPt As EditPoint
      Dim JustNames As String() = Nothing
      ' The string is split at the first dot only, into at most two parts.
      ' WindowsApplication1.Form1 gives WindowsApplication1 and Form1, A.B.Form1 gives A and
      ' B.Form1, and a name with no dot gives a single part.
      If StartupObject IsNot Nothing AndAlso StartupObject.Length > 0 Then
        JustNames = StartupObject.Split(New Char() {"."c}, 2)
      End If
      Dim ep1 As EditPoint
      Dim insertSl As Boolean
      For Each ali As clsActionListItem In Hits
        ' An item runs only if it started as not done and no earlier item has already marked it
        ' done. The VB AddSubMain case relies on this to skip the two items its new file already
        ' covers.
        If (ali.InitialState = clsActionListItem.enumActionState.asNotDone) AndAlso (ali.FinalState <> clsActionListItem.enumActionState.asDone) Then
          Select Case ali.ActionCode
            Case clsActionListItem.enumActionCode.ac_LangSelect_AddForm
              ' Unmanaged projects get the dialog merged into the resource script instead of a
              ' form file.
              If Not mMLProject.ManagedCode Then
                ' Add the dialog and its resources to the .rc file
                Dim myCol As List(Of clsRcFile) = mMLProject.RcUtil.RcFiles
                If myCol.Count = 0 Then
                  clsMessage.ShowMessage(MLString.ml_string(3667, "Project does not contain a .rc file"), MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
                Else
                  ' Exit For leaves the action loop, not the Try. Later items stay untouched,
                  ' while the grid refresh and the save after the loop still run.
                  If TemplateFileMissing(LSTemplate) Then Exit For
                  If TemplateFileMissing(LSTemplate_h) Then Exit For
                  If TemplateFileMissing(LSTemplate_ini) Then Exit For
                  AddFromTemplate(mMLProject.Project.ProjectItems, LSTemplate)
                  AddFromTemplate(mMLProject.Project.ProjectItems, LSTemplate_h)
                  ' Only the first .rc file in the project receives the resource.
                  myCol.Item(0).MergeSelectLanguageResource(LSTemplate_ini)
                  mMLProject.Dirty = True
                End If
              Else
                If mMLProject.ProgrammingLanguage = enumProgrammingLanguage.clCpp Then
                  If TemplateFileMissing(LSTemplate) Then Exit For
                  If TemplateFileMissing(LSTemplate_h) Then Exit For
                  If TemplateFileMissing(LSTemplate_resx) Then Exit For
                  '.cpp
                  Dim pitCpp As ProjectItem = AddFromTemplate(mMLProject.Project.ProjectItems, LSTemplate)
                  '.h
                  Dim pitH As ProjectItem = AddFromTemplate(mMLProject.Project.ProjectItems, LSTemplate_h)
                  '.resx
                  AddFromTemplate(pitH.ProjectItems, LSTemplate_resx)
                  ' The VC project object is used late-bound here to read its RootNamespace.
                  Dim vcp As Object = mMLProject.Project.Object
                  Dim vcf As Object = vcp.Files
                  Dim RootNS As String = vcp.RootNamespace
                  Using tvw1 As New TextViewWrapper(pitCpp, False)
                    ' The pattern uses the editor's regular-expression find option. The matched
                    ' MultiLang text in both the .cpp and the .h is replaced with the project's
                    ' root namespace, and each file is saved through its own wrapper.
                    tvw1.TextDoc.ReplacePattern("MultiLang~{\:\:ml}", RootNS, CInt(vsFindOptions.vsFindOptionsRegularExpression), Nothing)
                    tvw1.SaveConditional()
                  End Using
                  Using tvw2 As New TextViewWrapper(pitH, False)
                    tvw2.TextDoc.ReplacePattern("MultiLang~{\:\:ml}", RootNS, CInt(vsFindOptions.vsFindOptionsRegularExpression), Nothing)
                    tvw2.SaveConditional()
                  End Using
                Else ' clCSharp, clVisualBasic
                  If mMLProject.WPFProject Then

                    If TemplateFileMissing(LSTemplate_xaml) Then Exit For
                    If TemplateFileMissing(LSTemplate) Then Exit For
                    ' The XAML is added first and the code file is nested under it. This needs the
                    ' returned XAML item to be non-Nothing, and AddFromTemplate returns Nothing
                    ' when its prompt is cancelled.
                    Dim xamlPit As ProjectItem = AddFromTemplate(mMLProject.Project.ProjectItems, LSTemplate_xaml)
                    AddFromTemplate(xamlPit.ProjectItems, LSTemplate)

                  Else
                    If TemplateFileMissing(LSTemplate) Then Exit For
                    AddFromTemplate(mMLProject.Project.ProjectItems, LSTemplate)

                    ' Also add the designer file if it exists.
                    Dim ext As String = Path.GetExtension(LSTemplate) ' Usually CS
                    ' For example, ...\SelectLanguage.cs gives extension .cs and designer path
                    ' ...\SelectLanguage.designer.cs. The designer file is added beside the form
                    ' only when it exists next to the template.
                    Dim designerPath As String = Path.ChangeExtension(LSTemplate, ".designer" & ext)
                    If File.Exists(designerPath) Then
                      AddFromTemplate(mMLProject.Project.ProjectItems, designerPath)
                    End If
                  End If
                End If
              End If
              ' Each form-adding branch that did not leave the loop reaches these calls and is
              ' then marked Added.
              UpdateConditionInSelectLanguageForm(mMLProject)
              UpdateConditionInLangExtension(mMLProject)
              mMLProject.GenerateSupportedCulturesList()

              ali.SetFinalState(clsActionListItem.enumActionState.asDone, MLString.ml_string(846, "Added"))

            Case clsActionListItem.enumActionCode.ac_LangSelect_AddSubMain
              ' Only managed VB projects are handled here. For other languages, this case sets no
              ' final state.
              If mMLProject.ManagedCode AndAlso mMLProject.ProgrammingLanguage = enumProgrammingLanguage.clVisualBasic Then
                ' VB managed projects

                ' Add modMain.vb with the new Sub Main procedure
                ' - Show the language select dialog
                ' - Start the application
                ' This is a managed project, so let's add this Sub Main to modMain.vb
                Dim modMainVB As String = Path.GetDirectoryName(mMLProject.Project.FullName) & "\modMain.vb"
                ' CreateText creates or overwrites modMain.vb in the project folder. The module
                ' shows the form and then runs the previous start-up form.
                Dim smObject As StreamWriter = File.CreateText(modMainVB)
                smObject.WriteLine("Module modMain")
                ' STAThread is left out for smart-device projects.
                If Not mMLProject.SmartDeviceProject Then
                  smObject.WriteLine("  <STAThread()> _")
                End If
                smObject.WriteLine("  Sub main()")
                smObject.WriteLine("  ")
                smObject.WriteLine("    '" & MLString.ml_string(307, "Show the language select dialog"))
                smObject.WriteLine("    Dim frmLang As New SelectLanguage")
                smObject.WriteLine("    frmLang.LoadSettingsAndShow")
                smObject.WriteLine("    frmLang.Dispose")
                smObject.WriteLine("    frmLang = Nothing")
                smObject.WriteLine("  ")
                smObject.WriteLine("  " & MLString.ml_string(308, "  'Now start the application"))
                ' Uses the form name from JustNames: Form1 from WindowsApplication1.Form1 gives
                ' Application.Run(New Form1()).
                smObject.WriteLine("    Application.Run(New " & JustNames(1) & "())")
                smObject.WriteLine("  ")
                smObject.WriteLine("  End Sub")
                smObject.WriteLine("End Module")

                smObject.Close()

                mMLProject.Project.ProjectItems.AddFromFile(modMainVB)

                ali.SetFinalState(clsActionListItem.enumActionState.asDone, MLString.ml_string(846, "Added"))
                ' The new module already contains the show call and Application.Run. The matching
                ' items are therefore marked done here, and the loop skips them when it reaches
                ' them.
                For Each ali1 As clsActionListItem In Hits
                  Select Case ali1.ActionCode
                    Case clsActionListItem.enumActionCode.ac_LangSelect_ShowFromSubMain
                      ali1.SetFinalState(clsActionListItem.enumActionState.asDone, MLString.ml_string(846, "Added"))
                    Case clsActionListItem.enumActionCode.ac_LangSelect_StartApplication
                      ali1.SetFinalState(clsActionListItem.enumActionState.asDone, MLString.ml_string(846, "Added"))
                  End Select
                Next
              End If

            Case clsActionListItem.enumActionCode.ac_LangSelect_ShowFromSubMain

              ' Show the language select dialog
              Dim Indentation As String
              ' Unmanaged projects insert into InitInstance. Managed projects branch on language
              ' below.
              If Not mMLProject.ManagedCode Then

                TextEdPt = WinMain.StartPoint.CreateEditPoint

                ' FindPattern with an end point moves TextEdPt to the end of the first brace, so
                ' the insertion starts just inside the function body.
                TextEdPt.FindPattern("{", 0, TextEdPt)

                insertSl = True
                ep1 = TextEdPt.CreateEditPoint
                If insertSl Then
                  ' I need to move forward a bit so that my insert comes after all empty lines.
                  If ep1.GetText(-ep1.LineCharOffset + 1).Trim.Length > 0 Then
                    ' When text precedes the point on its line (the brace itself, for instance), a
                    ' line break is inserted plus as many spaces as characters before the point.
                    ' After StartOfLine, the block goes in front of those spaces, which remain as
                    ' a spacer line after it. A brace alone in column 1 leaves a one-space spacer.
                    Indentation = New String(" "c, TextEdPt.LineCharOffset - 1)

                    SubMainCodeElWrap.Insert(ep1, vbCrLf)
                    SubMainCodeElWrap.Insert(ep1, Indentation)
                  End If
                  ep1.StartOfLine()
                Else
                  ep1.StartOfLine()
                  ep1.LineDown()

                  SubMainCodeElWrap.Insert(ep1, vbCrLf)
                End If

                SubMainCodeElWrap.Insert(ep1, "    //" & MLString.ml_string(307, "Show the language select dialog") & vbCrLf & "    CSelectLanguage sl ;" & vbCrLf & "    sl.LoadSettingsAndShow() ;" & vbCrLf)
                ' Adds a blank line when the line after the inserted block has content, keeping
                ' the block apart from the following code.
                If ep1.GetLines(ep1.Line, ep1.Line + 1).Trim.Length > 0 Then
                  SubMainCodeElWrap.Insert(ep1, vbCrLf)
                End If

                ' If the header name is not found by a search from TextEdPt, the #include goes on
                ' the line after a stdafx.h match. Without such a match, it goes at the top of the
                ' document.
                If Not TextEdPt.FindPattern(LSCompName_h, CInt(vsFindOptions.vsFindOptionsMatchInHiddenText)) Then
                  If TextEdPt.FindPattern("stdafx.h", CInt(vsFindOptions.vsFindOptionsMatchInHiddenText)) Then
                    TextEdPt.StartOfLine()
                    TextEdPt.LineDown()
                  Else
                    TextEdPt.StartOfDocument()
                  End If
                  SubMainCodeElWrap.Insert(TextEdPt, "#include """ & LSCompName_h & """" & vbCrLf)
                End If

                TextEdPt.StartOfDocument()
              Else
                ' Managed code inserts into the Main found by the Init routine, except C++, which
                ' uses WinMain.
                Select Case mMLProject.ProgrammingLanguage
                  Case enumProgrammingLanguage.clVisualBasic
                    ' Show the language-select dialog
                    ' VB and C# : zero length start point ends before first line
                    TextEdPt = SubMain.GetStartPoint(vsCMPart.vsCMPartBody).CreateEditPoint

                    ' I'll put the language select dialog in after any
                    ' Application.EnableVisualStyles() and
                    ' Application.SetCompatibleTextRenderingDefault lines.

                    TextEdPt.StartOfLine()
                    ep1 = TextEdPt.CreateEditPoint
                    ' Each found call moves TextEdPt to its match, and ep1 goes to the start of
                    ' the following line. The block therefore lands after EnableVisualStyles and
                    ' SetCompatibleTextRenderingDefault when they exist; otherwise it goes at the
                    ' start of the body line.
                    If TextEdPt.FindPattern("Application.EnableVisualStyles") Then
                      ep1 = TextEdPt.CreateEditPoint
                      ep1.StartOfLine()
                      ep1.LineDown()
                    End If
                    If TextEdPt.FindPattern("Application.SetCompatibleTextRenderingDefault") Then
                      ep1 = TextEdPt.CreateEditPoint
                      ep1.StartOfLine()
                      ep1.LineDown()
                    End If
                    ' The leading line break leaves an empty line before the inserted VB block.
                    SubMainCodeElWrap.Insert(ep1, vbCrLf _
                                             & "    '" & MLString.ml_string(307, "Show the language select dialog") & vbCrLf _
                                             & "    Dim frmLang As New SelectLanguage" & vbCrLf _
                                             & "    frmLang.LoadSettingsAndShow" & vbCrLf _
                                             & "    frmLang.Dispose" & vbCrLf _
                                             & "    frmLang = Nothing" & vbCrLf)

                    If ep1.GetLines(ep1.Line, ep1.Line + 1).Trim.Length > 0 Then
                      SubMainCodeElWrap.Insert(ep1, vbCrLf)
                    End If
                  Case enumProgrammingLanguage.clCSharp
                    ' Show the language-select dialog
                    ' VB and C# : zero length start point ends before first line
                    ' In Windows Store projects I must insert after the proc
                    ' begins, but I don't want to insert if an empty line already
                    ' exists. I'll put the language select dialog in after any
                    ' Application.EnableVisualStyles() and
                    ' Application.SetCompatibleTextRenderingDefault lines.
                    ' I need a special case for multi-line C# pattern matching.
                    ' At present I am testing on the assumption that a multiline
                    ' match would be split between two lines.

                    TextEdPt = SubMain.GetStartPoint(vsCMPart.vsCMPartBody).CreateEditPoint

                    ' insertSl stays True when neither setup call is found. The block then goes at
                    ' the body start, splitting the line if text precedes the point.
                    insertSl = True
                    ep1 = TextEdPt.CreateEditPoint
                    If TextEdPt.FindPattern("Application.EnableVisualStyles") Then
                      ep1 = TextEdPt.CreateEditPoint
                      insertSl = False
                    End If
                    If TextEdPt.FindPattern("Application.SetCompatibleTextRenderingDefault") Then
                      ep1 = TextEdPt.CreateEditPoint
                      insertSl = False
                    End If
                    If insertSl Then
                      ' I need to move forward a bit so that my insert comes after all empty lines.
                      If ep1.GetText(-ep1.LineCharOffset + 1).Trim.Length > 0 Then
                        Indentation = New String(" "c, TextEdPt.LineCharOffset - 1)
                        SubMainCodeElWrap.Insert(ep1, vbCrLf)
                        SubMainCodeElWrap.Insert(ep1, Indentation)
                      End If
                      ep1.StartOfLine()
                    Else
                      ep1.StartOfLine()
                      ep1.LineDown()
                      ' After a found setup call, the insert goes at the start of the next line,
                      ' preceded by an empty line.
                      SubMainCodeElWrap.Insert(ep1, vbCrLf)
                    End If
                    SubMainCodeElWrap.Insert(ep1, "      //" & MLString.ml_string(307, "Show the language select dialog") & vbCrLf _
                                             & "      MultiLang.SelectLanguage frmLang = new MultiLang.SelectLanguage() ;" & vbCrLf _
                                             & "      frmLang.LoadSettingsAndShow() ;" & vbCrLf _
                                             & "      frmLang.Dispose() ;" & vbCrLf _
                                             & "      frmLang = null ;" & vbCrLf)

                    If ep1.GetLines(ep1.Line, ep1.Line + 1).Trim.Length > 0 Then
                      SubMainCodeElWrap.Insert(ep1, vbCrLf)
                    End If
                  Case enumProgrammingLanguage.clCpp
                    ' Show the language-select dialog
                    ' VB and C# : zero length start point ends before first line
                    ' In Windows Store projects I must insert after the proc
                    ' begins, but I don't want to insert if an empty line already
                    ' exists. I'll put the language select dialog in after any
                    ' Application.EnableVisualStyles() and
                    ' Application.SetCompatibleTextRenderingDefault lines.
                    ' I need a special case for multi-line C# pattern matching.
                    ' At present I am testing on the assumption that a multiline
                    ' match would be split between two lines.

                    TextEdPt = WinMain.StartPoint.CreateEditPoint

                    ' The managed C++ main is reached through the late-bound WinMain, and the body
                    ' begins after its first brace.
                    TextEdPt.FindPattern("{", 0, TextEdPt)

                    insertSl = True
                    ep1 = TextEdPt.CreateEditPoint
                    ' A line setting the thread's ApartmentState also moves the insert point below
                    ' it. Each search continues from the previous match, so the last call found
                    ' decides the position.
                    If TextEdPt.FindPattern("CurrentThread->ApartmentState") Then
                      ep1 = TextEdPt.CreateEditPoint
                      insertSl = False
                    End If
                    If TextEdPt.FindPattern("Application::EnableVisualStyles") Then
                      ep1 = TextEdPt.CreateEditPoint
                      insertSl = False
                    End If
                    If TextEdPt.FindPattern("Application::SetCompatibleTextRenderingDefault") Then
                      ep1 = TextEdPt.CreateEditPoint
                      insertSl = False
                    End If
                    If insertSl Then
                      ' I need to move forward a bit so that my insert comes after all empty lines.
                      If ep1.GetText(-ep1.LineCharOffset + 1).Trim.Length > 0 Then
                        Indentation = New String(" "c, TextEdPt.LineCharOffset - 1)
                        SubMainCodeElWrap.Insert(ep1, vbCrLf)
                        SubMainCodeElWrap.Insert(ep1, Indentation)
                      End If
                      ep1.StartOfLine()
                    Else
                      ep1.StartOfLine()
                      ep1.LineDown()
                      SubMainCodeElWrap.Insert(ep1, vbCrLf)
                    End If
                    SubMainCodeElWrap.Insert(ep1, "    //" & MLString.ml_string(307, "Show the language select dialog") & vbCrLf _
                                             & "    SelectLanguage^ frmLang = gcnew SelectLanguage() ;" & vbCrLf _
                                             & "    frmLang->LoadSettingsAndShow() ;" & vbCrLf _
                                             & "    frmLang = nullptr ;" & vbCrLf)

                    If ep1.GetLines(ep1.Line, ep1.Line + 1).Trim.Length > 0 Then
                      SubMainCodeElWrap.Insert(ep1, vbCrLf)
                    End If

                    ' Same #include logic as the MFC branch, using the header file name from the
                    ' C++ template.
                    If Not TextEdPt.FindPattern(LSCompName_h, CInt(vsFindOptions.vsFindOptionsMatchInHiddenText)) Then
                      If TextEdPt.FindPattern("stdafx.h", CInt(vsFindOptions.vsFindOptionsMatchInHiddenText)) Then
                        TextEdPt.StartOfLine()
                        TextEdPt.LineDown()
                      Else
                        TextEdPt.StartOfDocument()
                      End If
                      SubMainCodeElWrap.Insert(TextEdPt, "#include """ & LSCompName_h & """" & vbCrLf)
                    End If

                    TextEdPt.StartOfDocument()
                End Select
              End If

              ali.SetFinalState(clsActionListItem.enumActionState.asDone, MLString.ml_string(846, "Added"))

            Case clsActionListItem.enumActionCode.ac_LangSelect_SubMainStartup
              ' An empty StartupObject is what InitForVB treats as Sub Main being the start-up
              ' object.
              mMLProject.Project.Properties.Item("StartupObject").Value = ""
              ali.SetFinalState(clsActionListItem.enumActionState.asDone, MLString.ml_string(846, "Added"))

            Case clsActionListItem.enumActionCode.ac_LangSelect_StartApplication

              ' Needs at least two parts, meaning a dot in StartupObject. Otherwise the step is
              ' marked not done with an explanatory label.
              If JustNames IsNot Nothing AndAlso JustNames.Length >= 2 Then
                ' JustNames(0) is the namespace, if any.
                ' JustNames(1) is the form name.

                TextEdPt = SubMain.GetEndPoint(vsCMPart.vsCMPartBody).CreateEditPoint
                TextEdPt.StartOfLine()
                ' Inserts a blank line only when the line before the end of the Sub Main body has
                ' text.
                If TextEdPt.GetLines(TextEdPt.Line - 1, TextEdPt.Line).Trim.Length > 0 Then
                  SubMainCodeElWrap.Insert(TextEdPt, vbCrLf)
                End If
                SubMainCodeElWrap.Insert(TextEdPt, "  " & MLString.ml_string(308, "  'Now start the application") & vbCrLf & "    Application.Run(New " & JustNames(1) & "())" & vbCrLf & vbCrLf)
                ali.SetFinalState(clsActionListItem.enumActionState.asDone, MLString.ml_string(846, "Added"))
              Else
                ali.SetFinalState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1015, "Can't determine which form to show"))
              End If

            Case clsActionListItem.enumActionCode.ac_LangSelect_AddAppEventsVB
              ' Writes a minimal partial MyApplication class in namespace My to
              ' ApplicationEvents.vb in the project folder, overwriting any file of that name.
              Dim appEventsVB As String = Path.GetDirectoryName(mMLProject.Project.FullName) & "\ApplicationEvents.vb"
              Dim smObject As StreamWriter = File.CreateText(appEventsVB)
              smObject.WriteLine("Namespace My")
              smObject.WriteLine("  ")
              smObject.WriteLine("  Partial Friend Class MyApplication")
              smObject.WriteLine("  End Class")
              smObject.WriteLine("  ")
              smObject.WriteLine("End Namespace")
              smObject.Close()
              Dim pit As ProjectItem = mMLProject.Project.ProjectItems.AddFromFile(appEventsVB)
              ' Registering the new file in FormsAndControls lets the AddStartupHandler case,
              ' which comes next in list order, find it by internal name.
              Dim nf As clsFile = mMLProject.FormsAndControls.Files.AddProjectItem(mMLProject, pit)
              Dim nc As New clsFormOrControl(nf, nf, enumFormOrControl.NoneOfThem, mMLProject, False, False, "")
              mMLProject.FormsAndControls.Add(nc)
              ali.SetFinalState(clsActionListItem.enumActionState.asDone, MLString.ml_string(846, "Added"))

            Case clsActionListItem.enumActionCode.ac_LangSelect_AddStartupHandler
              ' If the events file cannot be found, nothing is inserted and no final state is set.
              Dim appEventPit As clsFile = mMLProject.FormsAndControls.Files.FindByInternalName("ApplicationEvents.vb")
              If appEventPit IsNot Nothing Then
                SubMainCodeElWrap = New TextViewWrapper(appEventPit.Pit, False)
                ' The class and the namespace are each looked up again after being inserted, so
                ' the new text must show up in the code model. If it does not, an exception ends
                ' the run in the error dialog.
                Dim appClass As CodeClass = RecursiveFindCodeElement("MyApplication", vsCMElement.vsCMElementClass _
                                                              , appEventPit.Pit.FileCodeModel.CodeElements, enumShared.IsNotShared, enumScanClasses.Yes, False, 0)
                If appClass Is Nothing Then
                  Dim appNamespace As CodeNamespace = RecursiveFindCodeElement("My", vsCMElement.vsCMElementNamespace _
                                                              , appEventPit.Pit.FileCodeModel.CodeElements, enumShared.IsNotShared, enumScanClasses.Yes, False, 0)
                  If appNamespace Is Nothing Then
                    ' Add a namespace
                    Dim ep As EditPoint = SubMainCodeElWrap.EndTextPoint.CreateEditPoint
                    ep.StartOfLine()
                    ' The namespace is inserted at the start of the last line of the file.
                    SubMainCodeElWrap.Insert(ep, "Namespace My" & vbCrLf & vbCrLf & "End Namespace" & vbCrLf)
                    appNamespace = RecursiveFindCodeElement("My", vsCMElement.vsCMElementNamespace _
                                                              , appEventPit.Pit.FileCodeModel.CodeElements, enumShared.IsNotShared, enumScanClasses.Yes, False, 0)
                    If appNamespace Is Nothing Then
                      Throw New ApplicationException("Internal error adding My Namespace.")
                    End If
                  End If
                  ' Add a class
                  Dim ep2 As EditPoint = appNamespace.GetEndPoint(vsCMPart.vsCMPartBody).CreateEditPoint
                  ep2.StartOfLine()
                  SubMainCodeElWrap.Insert(ep2, "  Partial Friend Class MyApplication" & vbCrLf & vbCrLf & "  End Class" & vbCrLf & vbCrLf)
                  appClass = RecursiveFindCodeElement("MyApplication", vsCMElement.vsCMElementClass _
                                                              , appEventPit.Pit.FileCodeModel.CodeElements, enumShared.IsNotShared, enumScanClasses.Yes, False, 0)
                  If appClass Is Nothing Then
                    Throw New ApplicationException("Internal error adding MyApplication class.")
                  End If
                End If
                ' Add the method
                TextEdPt = appClass.GetEndPoint(vsCMPart.vsCMPartBody).CreateEditPoint
                TextEdPt.StartOfLine()
                ' The handler goes at the end of the class body, after a blank line when the
                ' preceding line has text.
                If TextEdPt.GetLines(TextEdPt.Line - 1, TextEdPt.Line).Trim.Length > 0 Then
                  SubMainCodeElWrap.Insert(TextEdPt, vbCrLf)
                End If
                SubMainCodeElWrap.Insert(TextEdPt, "    Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup" & vbCrLf & "    End Sub" & vbCrLf & vbCrLf)
                ali.SetFinalState(clsActionListItem.enumActionState.asDone, MLString.ml_string(846, "Added"))
              End If

            Case clsActionListItem.enumActionCode.ac_LangSelect_ShowFromStartupHandler
              ' Looked up again because the handler may have been added earlier in this same run,
              ' when the field set by InitForVB was still Nothing.
              StartupHandler = RecursiveFindCodeElement("MyApplication_Startup", vsCMElement.vsCMElementFunction _
                  , mMLProject.Project.CodeModel.CodeElements, enumShared.IsNotShared, enumScanClasses.Yes, False, 0)

              ' The show block goes at the start of the handler body, ahead of any existing code.
              ' It uses the wrapper set by InitForVB or by the AddStartupHandler case.
              TextEdPt = StartupHandler.GetStartPoint(EnvDTE.vsCMPart.vsCMPartBody).CreateEditPoint
              TextEdPt.StartOfLine()
              SubMainCodeElWrap.Insert(TextEdPt, "      '" & MLString.ml_string(307, "Show the language select dialog") & vbCrLf & "      Dim frmLang As New SelectLanguage" & vbCrLf & "      frmLang.LoadSettingsAndShow" & vbCrLf & "      frmLang.Dispose" & vbCrLf & "      frmLang = Nothing" & vbCrLf)
              ali.SetFinalState(clsActionListItem.enumActionState.asDone, MLString.ml_string(846, "Added"))

            Case clsActionListItem.enumActionCode.ac_LangSelect_AddAppDefnXaml,
                clsActionListItem.enumActionCode.ac_LangSelect_AddAppDefnCodeVB,
                clsActionListItem.enumActionCode.ac_LangSelect_AddAppDefnCodeCS
              ' Shouldn't happen because I thought they've already been done
              ' during project initiation.
              ali.SetFinalState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1309, "Not implemented"))

            Case clsActionListItem.enumActionCode.ac_LangSelect_AddAppDefnStartupHandlerVB,
                clsActionListItem.enumActionCode.ac_LangSelect_AddAppDefnStartupHandlerCS
              If AppDefnPit IsNot Nothing AndAlso AppCodePit IsNot Nothing Then
                ' The parser is asked to add the Startup hookup to the XAML using the stored class
                ' and handler names. The class must then be found in the code-behind file itself.
                mXamlParser.AddStartupHandler(AppDefnPit, mMLProject, WpfClassName, WpfStartupName)
                SubMainCodeElWrap = New TextViewWrapper(AppCodePit, False)
                Dim appClass As CodeClass = RecursiveFindCodeElementEx(WpfClassName _
                                                                         , vsCMElement.vsCMElementClass _
                                                                         , AppCodePit.FileCodeModel.CodeElements)
                ' A class that the code file does not hold fails the step, as for Windows Store.
                If appClass Is Nothing Then
                  Log("Failed to find class {0}", WpfClassName)
                  ali.SetFinalState(clsActionListItem.enumActionState.asDone, MLString.ml_string(1310, "Failed"))
                  Continue For
                End If
                StartupHandler = RecursiveFindCodeElement(WpfStartupName, vsCMElement.vsCMElementFunction _
                  , appClass.Members, enumShared.IsNotShared, enumScanClasses.Yes, False, 0)
                ' A handler that already exists is left as it is. Otherwise an empty C# or VB
                ' handler with the WPF Startup signature is appended to the class.
                If StartupHandler Is Nothing Then
                  ' Add the method
                  TextEdPt = appClass.GetEndPoint(vsCMPart.vsCMPartBody).CreateEditPoint
                  TextEdPt.StartOfLine()
                  If TextEdPt.GetLines(TextEdPt.Line - 1, TextEdPt.Line).Trim.Length > 0 Then
                    SubMainCodeElWrap.Insert(TextEdPt, vbCrLf)
                  End If
                  If ali.ActionCode = clsActionListItem.enumActionCode.ac_LangSelect_AddAppDefnStartupHandlerCS Then
                    SubMainCodeElWrap.Insert(TextEdPt, "    private void " & WpfStartupName _
                           & " ( object sender, StartupEventArgs e )" & vbCrLf _
                           & "    {" & vbCrLf _
                           & "    }" & vbCrLf & vbCrLf)
                  Else
                    SubMainCodeElWrap.Insert(TextEdPt, "    Private Sub " & WpfStartupName _
                           & " ( ByVal sender As System.Object, ByVal e As System.Windows.StartupEventArgs )" & vbCrLf _
                           & "    End Sub" & vbCrLf & vbCrLf)
                  End If
                End If
                ali.SetFinalState(clsActionListItem.enumActionState.asDone, MLString.ml_string(846, "Added"))
              Else
                ali.SetFinalState(clsActionListItem.enumActionState.asDone, MLString.ml_string(1310, "Failed"))
              End If

            Case clsActionListItem.enumActionCode.ac_LangSelect_ShowFromWpfStartupHandlerVB,
                clsActionListItem.enumActionCode.ac_LangSelect_ShowFromWpfStartupHandlerCS
              If AppDefnPit IsNot Nothing AndAlso AppCodePit IsNot Nothing Then
                Dim appClass As CodeClass = RecursiveFindCodeElementEx(WpfClassName _
                                                                         , vsCMElement.vsCMElementClass _
                                                                         , AppCodePit.FileCodeModel.CodeElements)
                ' A class that the code file does not hold fails the step, as for Windows Store.
                If appClass Is Nothing Then
                  Log("Failed to find class {0}", WpfClassName)
                  ali.SetFinalState(clsActionListItem.enumActionState.asDone, MLString.ml_string(1310, "Failed"))
                  Continue For
                End If
                StartupHandler = RecursiveFindCodeElement(WpfStartupName, vsCMElement.vsCMElementFunction _
                  , appClass.Members, enumShared.IsNotShared, enumScanClasses.Yes, False, 0)
                If StartupHandler Is Nothing Then
                  ali.SetFinalState(clsActionListItem.enumActionState.asDone, MLString.ml_string(1310, "Failed"))
                  Continue For
                End If

                ' The generated code saves the application's ShutdownMode, switches it to
                ' OnExplicitShutdown while the selection window is shown, and then restores it.
                ' Closing that window before any main window opens therefore does not end the
                ' application.
                TextEdPt = StartupHandler.GetStartPoint(vsCMPart.vsCMPartBody).CreateEditPoint
                TextEdPt.StartOfLine()
                If ali.ActionCode = clsActionListItem.enumActionCode.ac_LangSelect_ShowFromWpfStartupHandlerCS Then
                  SubMainCodeElWrap.Insert(TextEdPt _
                                           , "      //" & MLString.ml_string(307, "Show the language select dialog") & vbCrLf _
                                           & "      System.Windows.ShutdownMode sm = this.ShutdownMode ;" & vbCrLf _
                                           & "      this.ShutdownMode = System.Windows.ShutdownMode.OnExplicitShutdown ;" & vbCrLf _
                                           & "      MultiLang.SelectLanguage sl = new MultiLang.SelectLanguage() ;" & vbCrLf _
                                           & "      sl.LoadSettingsAndShow() ;" & vbCrLf _
                                           & "      this.ShutdownMode = sm ;" & vbCrLf)
                Else
                  SubMainCodeElWrap.Insert(TextEdPt _
                                           , "      '" & MLString.ml_string(307, "Show the language select dialog") & vbCrLf _
                                           & "      Dim sm As System.Windows.ShutdownMode = Me.ShutdownMode" & vbCrLf _
                                           & "      Me.ShutdownMode = System.Windows.ShutdownMode.OnExplicitShutdown" & vbCrLf _
                                           & "      Dim sl As New MultiLang.SelectLanguage" & vbCrLf _
                                           & "      sl.LoadSettingsAndShow" & vbCrLf _
                                           & "      Me.ShutdownMode = sm" & vbCrLf)
                End If
                ali.SetFinalState(clsActionListItem.enumActionState.asDone, MLString.ml_string(846, "Added"))
              Else
                ali.SetFinalState(clsActionListItem.enumActionState.asDone, MLString.ml_string(1310, "Failed"))
              End If

            Case clsActionListItem.enumActionCode.ac_LangSelect_AddOnLaunchedVB,
                clsActionListItem.enumActionCode.ac_LangSelect_AddOnLaunchedCS
              ' Shouldn't happen because I thought they've already been done
              ' during project initiation.
              ali.SetFinalState(clsActionListItem.enumActionState.asNotDone, MLString.ml_string(1309, "Not implemented"))

            Case clsActionListItem.enumActionCode.ac_LangSelect_ShowFromOnLaunchedVB,
                clsActionListItem.enumActionCode.ac_LangSelect_ShowFromOnLaunchedCS
              ' Opens a wrapper over the Windows Store code-behind and rewrites the Navigate call
              ' in OnLaunched. Navigation then goes to the language-selection page, with the
              ' original page and arguments passed in a parameters object.
              If AppDefnPit IsNot Nothing AndAlso AppCodePit IsNot Nothing Then
                SubMainCodeElWrap = New TextViewWrapper(AppCodePit, False)
                Dim appClass As CodeClass = RecursiveFindCodeElementEx(WpfClassName _
                                                                           , vsCMElement.vsCMElementClass _
                                                                           , AppCodePit.FileCodeModel.CodeElements)
                If appClass Is Nothing Then
                  Log("Failed to find class {0}", WpfClassName)
                  ali.SetFinalState(clsActionListItem.enumActionState.asDone, MLString.ml_string(1310, "Failed"))
                Else
                  StartupHandler = RecursiveFindCodeElement("OnLaunched", vsCMElement.vsCMElementFunction _
                    , appClass.Members, enumShared.IsNotShared, enumScanClasses.Yes, False, 0)
                  If StartupHandler Is Nothing Then
                    Log("Failed to find OnLaunched function in class {0}", WpfClassName)
                    ali.SetFinalState(clsActionListItem.enumActionState.asDone, MLString.ml_string(1310, "Failed"))
                    Continue For
                  End If
                  ' An OnLaunched with no parameters is treated as a failure.
                  If StartupHandler.Parameters.Count = 0 Then
                    Log("OnLaunched function has no parameters")
                    ali.SetFinalState(clsActionListItem.enumActionState.asDone, MLString.ml_string(1310, "Failed"))
                    Continue For
                  End If
                  Dim ep2 As EditPoint = Nothing
                  Dim texts As TextRanges = Nothing
                  ' The search runs from the start of OnLaunched. On a match, TextEdPt moves to
                  ' the start of the matched line, ep2 to the match end, and texts receives the
                  ' ranges of the whole match and of its groups.
                  TextEdPt = StartupHandler.StartPoint.CreateEditPoint
                  ' The craziness known as a regular expression here checks that
                  ' a line contains the 1) method name Navigate 2) exactly one set
                  ' of matching brackets directly after the method.
                  If TextEdPt.FindPattern("(?ix)                                        (?# options)" _
                                     & "^                                            (?# start of line)" _
                                     & "(?<indent>\s*)                               (?# indentation)" _
                                     & ".*                                           (?# anything)" _
                                     & "\.Navigate                                   (?# method name Navigate)" _
                                     & "\s*                                          (?# white space)" _
                                     & "\(                                           (?# opening bracket before parameters)" _
                                     & "\s*                                          (?# white space)" _
                                     & "(?<par1>                                     (?# named capture for parameter 1)" _
                                     & "  [^,\(\)]*                                  (?# any text)" _
                                     & "  (?:                                        (?# non capturing group)" _
                                     & "    (?<open1>\([^\(\)]*)+                    (?# opening bracket followed by non-brackets)" _
                                     & "    (?<-open1>\)[^\(\),]*)+                  (?# balanced group definition matching closing bracket followed by text except brackets and comma)" _
                                     & "  )*                                         (?# end non capturing group)" _
                                     & ")                                            (?# end named capture for parameter 1)" _
                                     & "(?:, \s* (?<par2> [^,\(\)]* ) )?             (?# optional non matching group with named capture for second parameter)" _
                                     & "\)                                           (?# closing bracket)" _
                                     , CInt(vsFindOptions.vsFindOptionsRegularExpression) _
                                     , ep2 _
                                     , texts _
                                     ) AndAlso (texts IsNot Nothing) Then
                    Dim ep2StartRng As TextRange = Nothing
                    Dim ep2StartText As String = Nothing
                    Dim ep2MainPageRng As TextRange = Nothing
                    Dim ep2MainPageText As String = Nothing
                    Dim ep2ParamsRng As TextRange = Nothing
                    Dim ep2ParamsText As String = Nothing
                    ' ep2EndOff is the match length. Ranges that start before the match, empty
                    ' ranges, and the range as long as the whole match are skipped. The range at
                    ' the match start is the indentation, the next is the first Navigate argument,
                    ' and any later one becomes the second argument.
                    Dim ep2StartOff As Integer = TextEdPt.AbsoluteCharOffset
                    Dim ep2EndOff As Integer = ep2.AbsoluteCharOffset - ep2StartOff
                    For Each txtRng As TextRange In texts
                      Dim txtRngStartOff As Integer = txtRng.StartPoint.AbsoluteCharOffset
                      Dim txtRngEndOff As Integer = txtRng.EndPoint.AbsoluteCharOffset - txtRngStartOff
                      If txtRngStartOff < ep2StartOff OrElse txtRngEndOff = 0 OrElse txtRngEndOff = ep2EndOff Then
                        Continue For
                      End If
                      ' An empty indentation range is skipped, so ep2StartText stays Nothing and
                      ' the new line is inserted without indentation.
                      If txtRngStartOff = ep2StartOff Then
                        ep2StartRng = txtRng
                        ep2StartText = ep2StartRng.StartPoint.GetText(ep2StartRng.EndPoint)
                      ElseIf ep2MainPageRng Is Nothing Then
                        ep2MainPageRng = txtRng
                        ep2MainPageText = ep2MainPageRng.StartPoint.GetText(ep2MainPageRng.EndPoint)
                      Else
                        ep2ParamsRng = txtRng
                        ep2ParamsText = ep2ParamsRng.StartPoint.GetText(ep2ParamsRng.EndPoint)
                      End If
                    Next
                    Dim newLines As String = Nothing
                    If ali.ActionCode = clsActionListItem.enumActionCode.ac_LangSelect_ShowFromOnLaunchedCS Then
                      ' Without a second argument, the parameters object gets null (C#) or Nothing
                      ' (VB) as its Arguments.
                      If IsNullOrEmpty(ep2ParamsText) Then
                        ep2ParamsText = "null"
                      End If
                      newLines = $"{ep2StartText}MultiLang.SelectLanguageParameters  sl = new MultiLang.SelectLanguageParameters {{ MainPageType = {ep2MainPageText}, Arguments = {ep2ParamsText} }} ;"
                    ElseIf ali.ActionCode = clsActionListItem.enumActionCode.ac_LangSelect_ShowFromOnLaunchedVB Then
                      If IsNullOrEmpty(ep2ParamsText) Then
                        ep2ParamsText = "Nothing"
                      End If
                      newLines = $"{ep2StartText}Dim sl As New MultiLang.SelectLanguageParameters With {{ .MainPageType = {ep2MainPageText}, .Arguments = {ep2ParamsText} }}"
                    End If
                    ' For example, with rootFrame.Navigate(typeof(MainPage), e.Arguments), the C#
                    ' line inserted above it creates sl with MainPageType = typeof(MainPage) and
                    ' Arguments = e.Arguments, prefixed by the captured indentation.
                    SubMainCodeElWrap.Insert(TextEdPt, newLines)
                    SubMainCodeElWrap.Insert(TextEdPt, vbCrLf)
                    ' With two arguments, the first becomes the language-selection page type and
                    ' the second becomes sl, so the example ends as
                    ' rootFrame.Navigate(typeof(MultiLang.SelectLanguage), sl). With one argument,
                    ' sl is appended after the new page type instead.
                    If ep2ParamsRng IsNot Nothing Then
                      If ali.ActionCode = clsActionListItem.enumActionCode.ac_LangSelect_ShowFromOnLaunchedCS Then
                        SubMainCodeElWrap.ReplaceText(ep2MainPageRng.StartPoint, ep2MainPageRng.EndPoint, "typeof(MultiLang.SelectLanguage)", 0)
                      ElseIf ali.ActionCode = clsActionListItem.enumActionCode.ac_LangSelect_ShowFromOnLaunchedVB Then
                        SubMainCodeElWrap.ReplaceText(ep2MainPageRng.StartPoint, ep2MainPageRng.EndPoint, "GetType(MultiLang.SelectLanguage)", 0)
                      End If
                      SubMainCodeElWrap.ReplaceText(ep2ParamsRng.StartPoint, ep2ParamsRng.EndPoint, "sl", 0)
                    ElseIf ali.ActionCode = clsActionListItem.enumActionCode.ac_LangSelect_ShowFromOnLaunchedCS Then
                      SubMainCodeElWrap.ReplaceText(ep2MainPageRng.StartPoint, ep2MainPageRng.EndPoint, "typeof(MultiLang.SelectLanguage), sl", 0)
                    ElseIf ali.ActionCode = clsActionListItem.enumActionCode.ac_LangSelect_ShowFromOnLaunchedVB Then
                      SubMainCodeElWrap.ReplaceText(ep2MainPageRng.StartPoint, ep2MainPageRng.EndPoint, "GetType(MultiLang.SelectLanguage), sl", 0)
                    End If
                  End If

                  ali.SetFinalState(clsActionListItem.enumActionState.asDone, MLString.ml_string(846, "Added"))
                End If
              Else
                ali.SetFinalState(clsActionListItem.enumActionState.asDone, MLString.ml_string(1310, "Failed"))
              End If

            Case Else

          End Select
        End If
      Next
      ' Refreshes the grid so that the final states set in the loop are shown.
      dgActionList.Refresh()

      ' The wrapper held here is the last one assigned, either during the loop or by the Init
      ' routine.
      If SubMainCodeElWrap IsNot Nothing Then
        SubMainCodeElWrap.SaveConditional()
      End If

    Catch ex As Exception
      ' Any exception from an action is shown in the error dialog, and items after the failing one
      ' keep their states.
      Using MessageForm As New frmError
        MessageForm.ShowError(ex, "Error adding language select dialog")
      End Using
    End Try

  End Sub

  Private Sub btHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btHelp.Click
    Try
      ' Opens the help file at the keyword assigned to this form through HelpProvider1.
      Help.ShowHelp(Me, AddInSettings.HelpFileName, HelpProvider1.GetHelpKeyword(Me))
    Catch ex As Exception
      Dim MessageForm As New frmError
      MessageForm.ShowError(ex, "Unhandled error")
    End Try
  End Sub

  ''' <summary>
  ''' Adds a template file to the given ProjectItems under its bare file name and returns the item.
  ''' An item of that name already in the project is returned unchanged, and a same-named file in
  ''' the project folder triggers a Yes/No/Cancel prompt.
  ''' </summary>
  Private Function AddFromTemplate(ByVal Pits As ProjectItems, ByVal TemplName As String) As ProjectItem

    Dim Pit As ProjectItem

    Dim BaseName As String = IO.Path.GetFileName(TemplName)
    Dim ExistName As String = IO.Path.GetDirectoryName(mMLProject.Project.FullName) & "\" & BaseName

    Pit = mMLProject.GetPit(BaseName)
    If Pit Is Nothing Then
      If File.Exists(ExistName) Then
        Dim Result As DialogResult = clsMessage.ShowMessage(BaseName + MLString.ml_string(233, " already exists in your project directory.") _
                  & vbCrLf _
                  & MLString.ml_string(234, "Do you want to use this file?") _
                  , MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)

        ' Yes adds the existing file. No deletes it and copies the template in. Cancel leaves Pit
        ' Nothing, so callers that nest items under the result need a non-Nothing return.
        If Result = System.Windows.Forms.DialogResult.Yes Then
          Pit = Pits.AddFromFile(ExistName)
        ElseIf Result = System.Windows.Forms.DialogResult.No Then
          File.Delete(ExistName)
          Pit = Pits.AddFromTemplate(TemplName, BaseName)
        End If
      Else
        Pit = Pits.AddFromTemplate(TemplName, BaseName)
      End If
    End If
    Return Pit
  End Function

  ''' <summary>
  ''' Returns True when the template file does not exist, after telling the user which path is
  ''' missing and that it can be configured.
  ''' </summary>
  Private Function TemplateFileMissing(ByVal FullPath As String) As Boolean
    Dim Result As Boolean = False ' false if exists
    If Not File.Exists(FullPath) Then
      clsMessage.ShowMessage(MLString.ml_string(306, "Language Select Dialog Template") _
                  & vbCrLf & FullPath _
                  & vbCrLf & MLString.ml_string(231, "does not exist.") _
                  & vbCrLf _
                  & MLString.ml_string(3864, "The path to this file can be configured in the set-up dialog.") _
                  , MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
      Result = True
    End If
    Return Result
  End Function

#End Region

  Private Sub dgActionList_ColumnWidthChanged(sender As Object, e As DataGridViewColumnEventArgs) Handles dgActionList.ColumnWidthChanged
    ' Forces a repaint of the grid after a column is resized.
    dgActionList.Invalidate()
  End Sub

#Region " LANGUAGE CONTROL "
  ''' <summary>
  ''' Sets every visible text from the localized strings. Runs once from New and again whenever the
  ''' runtime raises LanguageChanged.
  ''' </summary>
  Protected Overridable Sub ml_UpdateControls()
    Me.Text = MLString.ml_string(52, "Add Language-Selection Dialog")
    Me.ActionNameDataGridViewTextBoxColumn.HeaderText = MLString.ml_string(100, "Description")
    Me.btClose.Text = MLString.ml_string(63, "Close")
    Me.btDoIt.Text = MLString.ml_string(62, "Add Now")
    Me.btHelp.Text = MLString.ml_string(44, "Help")
    Me.Final.HeaderText = MLString.ml_string(996, "Final State")
    Me.Initial.HeaderText = MLString.ml_string(995, "Initial State")
    Me.lblTitle.Text = MLString.ml_string(52, "Add Language-Selection Dialog")
  End Sub


  Public Sub New()
    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' The method ml_UpdateControls is called both in Public Sub New()
    ' and as a handler of the LanguageChanged event,
    ' so when the Language for the Multilanguage application is changed,
    ' and when the Form is created for the first time ml_UpdateControls
    ' is fired.

    ' Add any initialization after the InitializeComponent() call.
    ml_UpdateControls()
    ' The help file is set here and set again in the Load handler.
    HelpProvider1.HelpNamespace = AddInSettings.HelpFileName

    AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
  End Sub
#End Region

  Private Sub frmAddLanguageSelect2_Activated(sender As Object, e As EventArgs) Handles Me.Activated
    ' Clears the grid selection each time the dialog is activated, so no row appears highlighted.
    dgActionList.ClearSelection()
  End Sub

  Private Sub frmAddLanguageSelect2_Load(sender As Object, e As EventArgs) Handles Me.Load
    ' Sets the help file again on Load, to the same value set in New.
    HelpProvider1.HelpNamespace = AddInSettings.HelpFileName

  End Sub
End Class
