' Builds and queries the list of forms, controls, web pages, XAML windows, resource files and
' plain code files of one Visual Studio project, each entry tying a main file to an optional
' secondary file. Reinitialise rebuilds everything. For managed, non-web projects it first walks
' the code model to find form and control classes and their partial-class files. It then walks the
' ProjectItem tree to add the remaining files, pair markup files with their code-behind and
' classify resx and resw files. Both passes register files in one shared clsFiles collection,
' which is sorted and given internal names before resource files belonging to a form or an ASP.NET
' Core class are dropped or reclassified. The filtering properties and Find functions read the
' list as it stands after the last rebuild.
Imports System.Globalization
Imports System.Text.RegularExpressions

''' <summary>
''' Entries are added, removed and sorted with the inherited List methods; the list stays empty
''' until Reinitialise runs.
''' </summary>
Friend Class clsFormsAndControls
    Inherits List(Of clsFormOrControl)

    ''' <summary>
    ''' Created afresh by each Reinitialise and shared by both detection passes; before the first
    ''' rebuild it is Nothing, so Files returns Nothing and GetPitByInternalName cannot be used.
    ''' </summary>
    Private mFiles As clsFiles

    ' Local resources of a web page lie in this folder beside it; resources of a form or page are resx files.
    Private Const FormResourcesDirectory As String = "App_LocalResources"
    ''' <summary>
    ''' Appended to a whole name rather than replacing an extension, both for local resources and
    ''' for ASP.NET Core resource paths.
    ''' </summary>
    Private Const FormResourcesExtension As String = ".resx"

    ' List of forms and controls according to class name, not file name
    ' Used to avoid treating multiply-instanced forms as multiple forms
    Private mClassNames As List(Of String)

    ''' <summary>
    ''' Supplies the EnvDTE project and the flags and paths (ManagedCode, WebProject, AspNetCore,
    ''' resource directories) that steer detection; AddChildren also sets its WPFProject flag when
    ''' it meets a non-content .xaml file.
    ''' </summary>
    Private mProject As clsProject

    ''' <summary>
    ''' Only stores the project; nothing is detected until Reinitialise is called.
    ''' </summary>
    Public Sub New(ByVal Proj As clsProject)
        mProject = Proj
    End Sub

    Public ReadOnly Property Files() As clsFiles
        Get
            Files = mFiles
        End Get
    End Property

    ''' <summary>
    ''' Each List-returning property builds a new List on every call, so the result is a snapshot
    ''' that callers may loop over while adding to or removing from this collection, as
    ''' ExcludeLocalResourceFiles does.
    ''' </summary>
    Public ReadOnly Property WithDesigner() As List(Of clsFormOrControl)
        Get
            Dim Separated As List(Of clsFormOrControl) = New List(Of clsFormOrControl)
            For Each F As clsFormOrControl In Me
                If F.HasDesigner Then
                    Separated.Add(F)
                End If
            Next
            WithDesigner = Separated
        End Get
    End Property

    Public ReadOnly Property Selected() As List(Of clsFormOrControl)
        Get
            Dim Separated As List(Of clsFormOrControl) = New List(Of clsFormOrControl)
            For Each F As clsFormOrControl In Me
                If F.Selected Then
                    Separated.Add(F)
                End If
            Next
            Selected = Separated
        End Get
    End Property

    ''' <summary>
    ''' An entry must pass both tests, giving the same result as filtering Selected by HasDesigner.
    ''' </summary>
    Public ReadOnly Property WithDesignerSelected() As List(Of clsFormOrControl)
        Get
            Dim Separated As List(Of clsFormOrControl) = New List(Of clsFormOrControl)
            For Each F As clsFormOrControl In Me
                If F.HasDesigner Then
                    If F.Selected Then
                        Separated.Add(F)
                    End If
                End If
            Next
            WithDesignerSelected = Separated
        End Get
    End Property

    Public ReadOnly Property Asp() As List(Of clsFormOrControl)
        Get
            Dim Separated As List(Of clsFormOrControl) = New List(Of clsFormOrControl)
            For Each F As clsFormOrControl In Me
                If F.IsAsp Then
                    Separated.Add(F)
                End If
            Next
            Asp = Separated
        End Get
    End Property

    ''' <summary>
    ''' Unlike the List-returning properties, this and the next two return deferred LINQ queries
    ''' that are re-evaluated against the current contents each time they are enumerated.
    ''' </summary>
    Public ReadOnly Property Wpf() As IEnumerable(Of clsFormOrControl)
        Get
            Dim Separated = From p In Me Where IsWPF(p.UiType)
            Wpf = Separated
        End Get
    End Property

    Public ReadOnly Property GlobalResources() As IEnumerable(Of clsFormOrControl)
        Get
            Dim Separated = From p In Me Where p.UiType = enumFormOrControl.GlobalResourceFile
            GlobalResources = Separated
        End Get
    End Property

    ''' <summary>
    ''' Within this class, entries gain this type only through SwitchToAspCoreResourceFile, which is
    ''' called when the project is ASP.NET Core.
    ''' </summary>
    Public ReadOnly Property AspCoreResourceFiles() As IEnumerable(Of clsFormOrControl)
        Get
            Dim Separated = From p In Me Where p.UiType = enumFormOrControl.AspCoreResourceFile
            AspCoreResourceFiles = Separated
        End Get
    End Property

    ''' <summary>
    ''' Counts through a LINQ filter; the counts below loop directly and give the same figures as
    ''' the matching list properties without building a list.
    ''' </summary>
    Public ReadOnly Property SelectedCount() As Integer
        Get
            Dim Separated = From p In Me Where p.Selected
            SelectedCount = Separated.Count
        End Get
    End Property

    Public ReadOnly Property WithDesignerCount() As Integer
        Get
            Dim NewCount As Integer = 0
            For Each F As clsFormOrControl In Me
                If F.HasDesigner Then
                    NewCount = NewCount + 1
                End If
            Next
            WithDesignerCount = NewCount
        End Get
    End Property

    Public ReadOnly Property WithDesignerSelectedCount() As Integer
        Get
            Dim NewCount As Integer = 0
            For Each F As clsFormOrControl In Me
                If F.HasDesigner Then
                    If F.Selected Then
                        NewCount = NewCount + 1
                    End If
                End If
            Next
            WithDesignerSelectedCount = NewCount
        End Get
    End Property

    Public ReadOnly Property AspCount() As Integer
        Get
            Dim NewCount As Integer = 0
            For Each F As clsFormOrControl In Me
                If F.IsAsp Then
                    NewCount = NewCount + 1
                End If
            Next
            AspCount = NewCount
        End Get
    End Property

    Public ReadOnly Property WpfCount() As Integer
        Get
            ' Starts at zero, the default value of an uninitialised Integer.
            Dim NewCount As Integer
            For Each F As clsFormOrControl In Me
                If IsWPF(F.UiType) Then
                    NewCount += 1
                End If
            Next
            WpfCount = NewCount
        End Get
    End Property

    ''' <summary>
    ''' Returns True at the first selected entry without scanning the rest; an empty list gives
    ''' False.
    ''' </summary>
    Public ReadOnly Property AnySelected() As Boolean
        Get
            For Each F As clsFormOrControl In Me
                If F.Selected Then
                    AnySelected = True
                    Exit Property
                End If
            Next
            AnySelected = False
        End Get
    End Property

    ''' <summary>
    ''' Searches in list order and returns the first entry whose IsThisPit accepts Pit. On a miss
    ''' with AllowReinit set, the whole collection is rebuilt and searched once more, so entries the
    ''' caller held beforehand no longer belong to the list. AddChildren passes False because it
    ''' runs inside a rebuild, where a nested Reinitialise would clear the list being filled.
    ''' </summary>
    Public Function FindByProjectItem(ByVal Pit As EnvDTE.ProjectItem, Optional ByVal AllowReinit As Boolean = True) As clsFormOrControl
        For Each F As clsFormOrControl In Me
            If F.IsThisPit(Pit) Then
                FindByProjectItem = F
                Exit Function
            End If
        Next

        If AllowReinit Then
            ' Possibly the ProjectItems have become stale (probably due to use of SccOpen button)
            Reinitialise()

            For Each F As clsFormOrControl In Me
                If F.IsThisPit(Pit) Then
                    FindByProjectItem = F
                    Exit Function
                End If
            Next
        End If

        ' Nothing when both searches miss, or after the first miss when reinitialisation is
        ' disabled.
        FindByProjectItem = Nothing
    End Function

    ''' <summary>
    ''' Compares case-insensitively through CompareMethod.Text; the first match wins, and a miss is
    ''' logged before Nothing is returned.
    ''' </summary>
    Public Function FindByInternalName(ByVal InternalName As String) As clsFormOrControl
        For Each F As clsFormOrControl In Me
            If StrComp(InternalName, F.InternalName, CompareMethod.Text) = 0 Then
                FindByInternalName = F
                Exit Function
            End If
        Next

        Log("FindByInternalName ( {0} ) failed", InternalName)
        Return Nothing
    End Function

    ''' <summary>
    ''' Also used inside FindFormsAndControls as an existence test, where the logged failure is the
    ''' normal outcome for a newly found class.
    ''' </summary>
    Public Function FindByRelativePath(ByVal RelativePath As String) As clsFormOrControl
        For Each F As clsFormOrControl In Me
            If StrComp(RelativePath, F.RelativePath, CompareMethod.Text) = 0 Then
                FindByRelativePath = F
                Exit Function
            End If
        Next

        Log("FindByRelativePath ( {0} ) failed", RelativePath)
        Return Nothing
    End Function

    ' By searching for both designer and code-behind files
    Public Function FindByInternalNameEx(ByVal InternalName As String) As clsFormOrControl
        For Each F As clsFormOrControl In Me
            If F.MainFile IsNot Nothing Then
                If StrComp(InternalName, F.MainFile.InternalName, CompareMethod.Text) = 0 Then
                    FindByInternalNameEx = F
                    Exit Function
                End If
            End If
            If F.SecondaryFile IsNot Nothing Then
                If StrComp(InternalName, F.SecondaryFile.InternalName, CompareMethod.Text) = 0 Then
                    FindByInternalNameEx = F
                    Exit Function
                End If
            End If
        Next

        Log("FindByInternalNameEx ( {0} ) failed", InternalName)
        Return Nothing
    End Function

    ''' <summary>
    ''' Delegates to mFiles, so Reinitialise must have run first.
    ''' </summary>
    Public Function GetPitByInternalName(ByVal InternalName As String) As EnvDTE.ProjectItem
        Return mFiles.GetPitByInternalName(InternalName)
    End Function

    ''' <summary>
    ''' SelectAll(False) clears every selection.
    ''' </summary>
    Public Sub SelectAll(Optional ByVal NewValue As Boolean = True)
        For Each F As clsFormOrControl In Me
            F.Selected = NewValue
        Next F
    End Sub

    ''' <summary>
    ''' Rebuilds the list from scratch in a fixed order. mFiles and the list are reset, and the
    ''' code-model pass runs first so the ProjectItem pass can recognise files it already
    ''' registered. Internal names are assigned only after both passes have added every file.
    ''' Resource exclusion comes last because it needs both the GlobalResourceFile entries and the
    ''' designer entries.
    ''' </summary>
    Public Sub Reinitialise()
        Dim Proj As EnvDTE.Project = mProject.Project

        ' Objects from an earlier rebuild are dropped, not reused.
        mFiles = New clsFiles

        ' Also clear the collection
        Clear()

        ' These forms can have sub-items linked to form, but (possibly) not
        ' appearing in MyProject as ProjectItems, e.g. State.Designer.vb etc.
        ' If present, detect them through CodeModel
        If mProject.ManagedCode = True AndAlso mProject.WebProject = False Then
            ' Recreated for each rebuild so partial-class deduplication starts empty; it is only
            ' needed here because FindFormsAndControls is only called from this branch.
            mClassNames = New List(Of String)

            Log("Detecting Forms and controls via CodeModel")

            ' A failure reading the code model is logged and the ProjectItem pass below still
            ' runs, so such projects get entries from the file structure alone.
            Try
                Dim CdeMdl As EnvDTE.CodeModel = Proj.CodeModel
                FindFormsAndControls(CdeMdl.CodeElements)
            Catch ex As Exception
                Log("{0} accessing Project.CodeModel for project {1}", ex.GetType.ToString, Proj.Name)
            End Try
        End If

        Log("Detecting Forms and controls via ProjectItem structure")
        ' Starts at the root with no resource culture and no parent for local items.
        AddChildren(Proj.ProjectItems, Nothing, Nothing)

        ' Runs once both passes have registered their files, so every file takes part in the
        ' sorting and naming that the logging below prints.
        mFiles.SortAndAssignInternalNames()

        ' Runs before the ASP.NET Core step, so a resx already claimed by a form is removed rather
        ' than reclassified.
        ExcludeLocalResourceFiles()

        If mProject.AspNetCore Then
            ExcludeAspCoreResourceFiles()
        End If

        ' Uses the default comparer of clsFormOrControl, so the final order depends on that type's
        ' comparison.
        Sort()

        LogHorizontalLine()
        Log("Files collection")
        LogHorizontalLine()
        ' Every registered file is logged with its internal name and full path, including files
        ' that have no entry in this list.
        For Each F As clsFile In mFiles
            Log("{0,-30} = {1}", F.InternalName, F.FullPath)
        Next
        LogHorizontalLine()

        Log("Forms and controls collection")
        LogHorizontalLine()
        For Each FC As clsFormOrControl In Me
            ' Log files which are part of files forming logical items
            If FC.HasDesigner Then
                Log("-- {0} (with designer)", FC.MainFile.InternalName)
            Else
                Log("-- {0}", FC.InternalName)
            End If

            If FC.SecondaryFile IsNot Nothing AndAlso Not (FC.SecondaryFile Is FC.MainFile) Then
                Log("   {0}", FC.SecondaryFile.InternalName)
            End If
        Next FC
        LogHorizontalLine()
    End Sub

    ''' <summary>
    ''' Recursively walks a ProjectItems tree, registering files in mFiles and adding entries by
    ''' file extension. CultureForResources carries the culture of the nearest enclosing folder
    ''' whose name the CultureInfo constructor accepts. ParentForLocalItems is the code-file entry
    ''' whose nested items are being walked, so a global-looking .resx beneath it becomes that
    ''' entry's LocalResourceFile instead of a separate entry. Only the .vb and .cs case passes a
    ''' parent down; every other recursion passes Nothing.
    ''' </summary>
    Private Sub AddChildren(ByVal Pits As EnvDTE.ProjectItems, ByVal CultureForResources As CultureInfo, ByVal ParentForLocalItems As clsFormOrControl)
        ' NB Cannot produce debugging output here!
        Static PatternGlobal1 As Regex = New Regex(".*\.[a-z\-]*\.resx", RegexOptions.IgnoreCase)
        ' Captures the last dotted segment before .resx as the tag: Form1.de.resx gives de,
        ' Default.aspx.resx gives aspx, My.Strings.resx gives Strings, and Form1.resx gives an
        ' empty tag.
        Static PatternGlobal2 As Regex = New Regex("^.*?\.(?:(?<ietf>[^\.]+)\.)?resx$", RegexOptions.IgnoreCase)
        Dim FormOrControl As clsFormOrControl
        Dim NewFile As clsFile

        For Each Pit As EnvDTE.ProjectItem In Pits
            ' Nothing entries are skipped rather than dereferenced.
            If Pit Is Nothing Then Continue For

            Dim TypeOfFormOrControl As enumFormOrControl
            Select Case Pit.Kind

                Case EnvDTE.Constants.vsProjectItemKindPhysicalFile
                    Dim DotExtension As String = modGlobal.DotExtension(Pit)

                    Select Case DotExtension
                        Case ".vb", ".cs"
                            Dim PitBuildAction As VSLangProj.prjBuildAction
                            Try
                                ' A BuildAction property that cannot be read counts as None, so
                                ' the item is treated as not being content.
                                PitBuildAction = CType(Pit.Properties.Item("BuildAction").Value, VSLangProj.prjBuildAction)
                            Catch ex As Exception
                                PitBuildAction = VSLangProj.prjBuildAction.prjBuildActionNone
                            End Try
                            ' Content items and partner files are left to other cases:
                            ' Default.aspx.vb contains .aspx. and is picked up as the second file
                            ' of Default.aspx, and in managed non-web projects designer partials
                            ' are registered by FindFormsAndControls. Because the Then branch is
                            ' empty, these items add nothing here and their nested items are not
                            ' walked.
                            If PitBuildAction = VSLangProj.prjBuildAction.prjBuildActionContent OrElse _
                            ProjectItemNameContains(Pit, ".aspx.") OrElse _
                            ProjectItemNameContains(Pit, ".ascx.") OrElse _
                            ProjectItemNameContains(Pit, ".master.") OrElse _
                            ProjectItemNameContains(Pit, ".designer.") OrElse _
                            ProjectItemNameContains(Pit, ".xaml.") OrElse _
                            ProjectItemNameContains(Pit, ".resx.") Then
                            Else
                                ' Outside web projects the code-model pass may already have
                                ' registered this file, so an existing clsFile means no second
                                ' entry. The existing entry is then looked up without
                                ' reinitialising, because a rebuild is in progress. If that lookup
                                ' finds nothing, the nested items are walked with no parent.
                                If Not mProject.WebProject Then
                                    NewFile = mFiles.FindByProjectItem(Pit)
                                    If NewFile Is Nothing Then
                                        NewFile = mFiles.AddProjectItem(mProject, Pit)
                                        FormOrControl = New clsFormOrControl(NewFile, NewFile, _
                                            enumFormOrControl.NoneOfThem, mProject, False, False, "")

                                        Add(FormOrControl)
                                    Else
                                        ' Already detected (probably in FindFormsAndControls)
                                        FormOrControl = FindByProjectItem(Pit, False)
                                    End If
                                Else
                                    ' Web projects skip the duplicate check and always add a plain
                                    ' entry.
                                    NewFile = mFiles.AddProjectItem(mProject, Pit)
                                    FormOrControl = New clsFormOrControl(NewFile, NewFile, _
                                        enumFormOrControl.NoneOfThem, mProject, False, False, "")

                                    Add(FormOrControl)
                                End If

                                ' Nested items, such as a form's resx, are walked with this entry
                                ' as their parent.
                                If Pit.ProjectItems IsNot Nothing Then
                                    AddChildren(Pit.ProjectItems, CultureForResources, FormOrControl)
                                End If
                            End If

                        Case ".h"
                            Dim PitBuildAction As VSLangProj.prjBuildAction
                            Try
                                PitBuildAction = CType(Pit.Properties.Item("BuildAction").Value, VSLangProj.prjBuildAction)
                            Catch ex As Exception
                                PitBuildAction = VSLangProj.prjBuildAction.prjBuildActionNone
                            End Try

                            ' Non-content .h files already present in mFiles are not registered or
                            ' added again.
                            If PitBuildAction <> VSLangProj.prjBuildAction.prjBuildActionContent Then
                                NewFile = mFiles.FindByProjectItem(Pit)
                                If NewFile Is Nothing Then
                                    NewFile = mFiles.AddProjectItem(mProject, Pit)
                                    FormOrControl = New clsFormOrControl(NewFile, NewFile, _
                                        enumFormOrControl.NoneOfThem, mProject, False, False, "")

                                    Add(FormOrControl)
                                End If
                            End If

                        Case ".cpp"
                            Dim PitBuildAction As VSLangProj.prjBuildAction
                            Try
                                PitBuildAction = CType(Pit.Properties.Item("BuildAction").Value, VSLangProj.prjBuildAction)
                            Catch ex As Exception
                                PitBuildAction = VSLangProj.prjBuildAction.prjBuildActionNone
                            End Try

                            ' Non-content .cpp files each get a plain entry, with no prior lookup
                            ' in mFiles.
                            If PitBuildAction <> VSLangProj.prjBuildAction.prjBuildActionContent Then
                                NewFile = mFiles.AddProjectItem(mProject, Pit)
                                FormOrControl = New clsFormOrControl(NewFile, NewFile, _
                                    enumFormOrControl.NoneOfThem, mProject, False, False, "")

                                Add(FormOrControl)
                            End If

                        Case ".rc"
                            Dim PitBuildAction As VSLangProj.prjBuildAction
                            Try
                                PitBuildAction = CType(Pit.Properties.Item("BuildAction").Value, VSLangProj.prjBuildAction)
                            Catch ex As Exception
                                PitBuildAction = VSLangProj.prjBuildAction.prjBuildActionNone
                            End Try

                            ' Non-content .rc files are registered in mFiles only.
                            If PitBuildAction <> VSLangProj.prjBuildAction.prjBuildActionContent Then
                                NewFile = mFiles.AddProjectItem(mProject, Pit)
                                ' No later stage of processing requires a correspondence entry
                            End If

                        ' Registers the markup file and looks for its code-behind by appending .vb
                        ' or .cs to its lower-cased name. Default.aspx seeks default.aspx.vb or
                        ' default.aspx.cs among its siblings, and the first sibling matching
                        ' either ends the search.
                        Case ".aspx", ".ascx", ".master"
                            NewFile = mFiles.AddProjectItem(mProject, Pit)
                            Dim SecondPit As EnvDTE.ProjectItem = Nothing

                            Dim SecondFile As clsFile = Nothing
                            Dim FileNamePart As String = Pit.Name.ToLower
                            Dim FileNameVb As String = FileNamePart & ".vb"
                            Dim FileNameCs As String = FileNamePart & ".cs"
                            Dim FileName As String

                            For Each Pit2 As EnvDTE.ProjectItem In Pits
                                FileName = Pit2.Name.ToLower

                                If FileName = FileNameCs Then
                                    SecondPit = Pit2
                                    SecondFile = mFiles.AddProjectItem(mProject, SecondPit)
                                    Exit For
                                ElseIf FileName = FileNameVb Then
                                    SecondPit = Pit2
                                    SecondFile = mFiles.AddProjectItem(mProject, SecondPit)
                                    Exit For
                                End If
                            Next Pit2

                            ' Fix bug in Whidbey - ASPNET web server project type
                            If SecondFile Is Nothing Then
                                ' When no sibling matches, the markup item's own nested items are
                                ' searched the same way; if neither holds a partner, the entry is
                                ' created with no secondary file.
                                If Pit.ProjectItems IsNot Nothing Then
                                    For Each Pit2 As EnvDTE.ProjectItem In Pit.ProjectItems
                                        FileName = Pit2.Name.ToLower

                                        If FileName = FileNameCs Then
                                            SecondPit = Pit2
                                            SecondFile = mFiles.AddProjectItem(mProject, SecondPit)
                                            Exit For
                                        ElseIf FileName = FileNameVb Then
                                            SecondPit = Pit2
                                            SecondFile = mFiles.AddProjectItem(mProject, SecondPit)
                                            Exit For
                                        End If
                                    Next Pit2
                                End If
                            End If

                            ' The outer case admits only these three extensions, so
                            ' TypeOfFormOrControl is always set here.
                            Select Case DotExtension
                                Case ".aspx"
                                    TypeOfFormOrControl = enumFormOrControl.WebPage
                                Case ".ascx"
                                    TypeOfFormOrControl = enumFormOrControl.WebControl
                                Case ".master"
                                    TypeOfFormOrControl = enumFormOrControl.MasterPage
                            End Select

                            ' Add to list
                            FormOrControl = New clsFormOrControl(NewFile, SecondFile, TypeOfFormOrControl, _
                                        mProject, True, True, "")

                            ' The markup file is the main file and the code-behind, possibly
                            ' Nothing, is the secondary.
                            Add(FormOrControl)

                        Case ".xaml" ' Windows presentation form
                            Dim PitBuildAction As VSLangProj.prjBuildAction
                            Try
                                PitBuildAction = CType(Pit.Properties.Item("BuildAction").Value, VSLangProj.prjBuildAction)
                            Catch ex As Exception
                                PitBuildAction = VSLangProj.prjBuildAction.prjBuildActionNone
                            End Try
                            ' Content-build XAML is skipped entirely, including its nested items,
                            ' and does not mark the project as WPF.
                            If PitBuildAction = VSLangProj.prjBuildAction.prjBuildActionContent Then
                                Continue For
                            End If

                            mProject.WPFProject = True ' Special Case: Detect WPF - How could one use an a WPF form in an asp.net project?

                            ' MainWindow.xaml seeks mainwindow.xaml.vb or mainwindow.xaml.cs with
                            ' the same sibling-then-nested search used for web pages, and the
                            ' resulting entry is typed Window.
                            NewFile = mFiles.AddProjectItem(mProject, Pit)
                            Dim SecondPit As EnvDTE.ProjectItem = Nothing

                            Dim SecondFile As clsFile = Nothing
                            Dim FileNamePart As String = Pit.Name.ToLower
                            Dim FileNameVb As String = FileNamePart & ".vb"
                            Dim FileNameCs As String = FileNamePart & ".cs"
                            Dim FileName As String

                            For Each Pit2 As EnvDTE.ProjectItem In Pits
                                FileName = Pit2.Name.ToLower

                                If FileName = FileNameCs Then
                                    SecondPit = Pit2
                                    SecondFile = mFiles.AddProjectItem(mProject, SecondPit)
                                    Exit For
                                ElseIf FileName = FileNameVb Then
                                    SecondPit = Pit2
                                    SecondFile = mFiles.AddProjectItem(mProject, SecondPit)
                                    Exit For
                                End If
                            Next Pit2

                            ' Fix bug in Whidbey - seems applies to XAML too!
                            If SecondFile Is Nothing Then
                                If Pit.ProjectItems IsNot Nothing Then
                                    For Each Pit2 As EnvDTE.ProjectItem In Pit.ProjectItems
                                        FileName = Pit2.Name.ToLower

                                        If FileName = FileNameCs Then
                                            SecondPit = Pit2
                                            SecondFile = mFiles.AddProjectItem(mProject, SecondPit)
                                            Exit For
                                        ElseIf FileName = FileNameVb Then
                                            SecondPit = Pit2
                                            SecondFile = mFiles.AddProjectItem(mProject, SecondPit)
                                            Exit For
                                        End If
                                    Next Pit2
                                End If
                            End If

                            ' Add to list
                            FormOrControl = New clsFormOrControl(NewFile, SecondFile, enumFormOrControl.Window, _
                                        mProject, True, True, "")
                            Add(FormOrControl)

                        Case ".resx"
                            ' The MultiLang files of ml_string stand in the global resx folder; the
                            ' named-resource file of that name (e.g. in My Project) is listed.
                            If Pit.Name.StartsWith("MultiLang.", StringComparison.OrdinalIgnoreCase) AndAlso _
                                String.Compare(IO.Path.GetDirectoryName(Pit.FileNames(0)), mProject.GlobalResxDirectory, True) = 0 Then
                                Continue For
                            End If

                            ' IsGlobal starts True, so a name the pattern cannot match is kept. A
                            ' tag naming a page extension marks a page's local resource, and a tag
                            ' accepted as a culture marks a translation; both are skipped.
                            ' Default.aspx.resx and Form1.de.resx are therefore skipped.
                            Dim m = PatternGlobal2.Match(Pit.Name)
                            Dim IsGlobal As Boolean = True

                            If m.Success Then
                                ' Set IsGlobal to False if the tag is a page extension or a recognised culture
                                Dim Ietf As String = m.Groups("ietf").Value

                                If String.IsNullOrEmpty(Ietf) Then
                                    IsGlobal = True
                                Else
                                    Select Case Ietf
                                        Case "aspx", "ascx", "master"
                                            IsGlobal = False
                                        Case Else
                                            ' A tag the CultureInfo constructor rejects throws and
                                            ' leaves the file global; an accepted tag yields an
                                            ' object, so IsGlobal becomes False.
                                            Try
                                                Dim CultureInfo As New CultureInfo(Ietf)
                                                IsGlobal = (CultureInfo Is Nothing)
                                            Catch ex As Exception
                                                IsGlobal = True
                                            End Try
                                    End Select
                                End If
                            End If

                            If Not IsGlobal Then
                                Continue For
                            End If

                            ' Only files that survive the filter are registered in mFiles.
                            NewFile = mFiles.AddProjectItem(mProject, Pit)

                            ' At the top level or under a folder the file becomes a
                            ' GlobalResourceFile entry. Beneath a code file it is attached to that
                            ' entry instead, and when several qualify the last one walked stays
                            ' attached.
                            If ParentForLocalItems Is Nothing Then
                                FormOrControl = New clsFormOrControl(NewFile, NewFile, enumFormOrControl.GlobalResourceFile, _
                                        mProject, False, False, "")
                                Add(FormOrControl)
                            Else
                                ParentForLocalItems.LocalResourceFile = NewFile
                            End If

                        Case ".resw"
                            ' Only .resw files under a folder whose name set the project's
                            ' original culture count. With OriginalIetfTag en-US,
                            ' Strings\en-US\Resources.resw is added, while
                            ' Strings\fr-FR\Resources.resw and a .resw with no culture folder
                            ' above it are ignored.
                            If CultureForResources IsNot Nothing AndAlso mProject.OriginalIetfTag = CultureForResources.Name Then
                                NewFile = mFiles.AddProjectItem(mProject, Pit)
                                FormOrControl = New clsFormOrControl(NewFile, NewFile, enumFormOrControl.GlobalResourceFile, _
                                        mProject, False, False, "")
                                Add(FormOrControl)
                            End If

                        Case ".cshtml", ".vbhtml"
                            NewFile = mFiles.AddProjectItem(mProject, Pit)
                            ' No later stage of processing requires a correspondence entry

                        Case Else
                            ' Other physical files that have nested items are walked with the
                            ' current culture and no parent.
                            If Pit.ProjectItems IsNot Nothing Then
                                AddChildren(Pit.ProjectItems, CultureForResources, Nothing)
                            End If
                    End Select

                Case EnvDTE.Constants.vsProjectItemKindPhysicalFolder
                    ' Probably an App_LocalResources or App_GlobalResources directory
                    ' Or an App_Themes directory

                    ' Translate for other cultures if it's a recognised App_GlobalResources tree
                    ' Determine IETF tag from .NET culture if it's recognised (normally en-us)
                    Dim FolderCulture As CultureInfo = CultureForResources
                    Try
                        ' A local copy is reassigned. The culture therefore applies only to
                        ' this folder's children, not to the items that follow in this loop. A
                        ' folder name the constructor rejects keeps whatever value was there
                        ' before.
                        FolderCulture = New CultureInfo(Pit.Name)
                    Catch ex As Exception
                    End Try
                    ' The children receive FolderCulture; a folder named fr-FR thus gives each
                    ' .resw inside it the French culture.
                    If Pit.ProjectItems IsNot Nothing Then
                        AddChildren(Pit.ProjectItems, FolderCulture, Nothing)
                    End If

                Case Else
                    ' Any other item kind contributes only its nested items, walked with the
                    ' inherited culture and no parent.
                    If Pit.ProjectItems IsNot Nothing Then
                        AddChildren(Pit.ProjectItems, CultureForResources, Nothing)
                    End If
            End Select
        Next Pit
    End Sub

    ''' <summary>
    ''' Recursively walks a CodeElements collection, descending into namespaces and classes. Each
    ''' project-located class that CodeElementFormOrControl classifies as a form or control, and
    ''' that is not WPF, gets one entry pairing its main code file with its designer file. Every
    ''' other partial-class file of that class gets a plain entry. Exceptions while processing one
    ''' class are swallowed, so that class may be left half processed while the walk continues.
    ''' </summary>
    Private Sub FindFormsAndControls(ByVal ces As EnvDTE.CodeElements)
        Dim BaseClassName As String = Nothing
        Dim VarType As enumFormOrControl
        Dim CollectionAvailable As Boolean = False

        ' An empty collection, or one whose enumerator cannot be obtained, is skipped without
        ' logging.
        If CodeElementsCount(ces) > 0 Then
            Try
                ces.GetEnumerator()
                CollectionAvailable = True
            Catch ex As Exception
            End Try

            If CollectionAvailable Then
                For Each ce As EnvDTE.CodeElement In ces
                    ' Elements defined outside the project are not classified but still reach the
                    ' Kind switch below, where namespaces are descended regardless of location.
                    If ce.InfoLocation = EnvDTE.vsCMInfoLocation.vsCMInfoLocationProject Then
                        VarType = CodeElementFormOrControl(ce, BaseClassName)

                        ' Patch for .NET 2.0 forms labelled as System::Windows::Forms namespace
                        BaseClassName = Replace(BaseClassName, "::", ".")

                        If VarType <> enumFormOrControl.NoneOfThem Then
                            Log("Detected class {0} with base class {1}", ce.FullName, BaseClassName)

                            ' Fix potential Multiply-instanced form or control bug here
                            If mClassNames.Contains(ce.FullName) Then
                                Log("Already detected (probably partial class)")
                            Else
                                ' Full names are recorded before the parts are examined, so a
                                ' class reached again later in the walk is not processed twice.
                                ' WPF classes are recorded too, although they get no entry here.
                                mClassNames.Add(ce.FullName)

                                ' Don't process any further if WPF
                                If IsWPF(VarType) = False Then
                                    ' NB Can handle the VB.NET MyProject.Forms.maintestform case too, for which
                                    ' ProjectItem = Nothing for the forms, but InfoLocation = vsCMInfoLocationOther
                                    ' for the generated code.
                                    Dim CodeClass As EnvDTE80.CodeClass2 = TryCast(ce, EnvDTE80.CodeClass2)

                                    ' Only CodeClass2 exposes Parts; a class that cannot be cast
                                    ' is recorded but gets no entry.
                                    If CodeClass IsNot Nothing Then
                                        Try
                                            Dim FoundInAnyFile As EnvDTE.CodeElement = Nothing
                                            Dim FoundInAnyFileOnlyDesigner As EnvDTE.CodeElement = Nothing

                                            ' A part whose file name without extension equals the
                                            ' class name becomes the main file, and a .designer or
                                            ' .xaml part becomes the designer. Otherwise the first
                                            ' unrelated part stands in as main until a
                                            ' name-matched part replaces it. For class Form1 with
                                            ' parts Form1.Designer.vb and Form1.vb, Form1.vb is
                                            ' main and Form1.Designer.vb is the designer; if there
                                            ' are several designer parts, the last one wins.
                                            For Each CodElmPrt As EnvDTE.CodeElement In CodeClass.Parts
                                                Dim FileName As String = CodElmPrt.ProjectItem.Name
                                                Dim PlainName As String = IO.Path.GetFileNameWithoutExtension(FileName)
                                                Log("Part: {0}", FileName)

                                                If String.Compare(PlainName, ce.Name, True) = 0 Then
                                                    ' A file that appears in the form of MyForm.vb/cs
                                                    FoundInAnyFile = CodElmPrt
                                                ElseIf PlainName.ToLower.EndsWith(".designer") Then
                                                    FoundInAnyFileOnlyDesigner = CodElmPrt
                                                ElseIf PlainName.ToLower.EndsWith(".xaml") Then
                                                    FoundInAnyFileOnlyDesigner = CodElmPrt
                                                ElseIf FoundInAnyFile Is Nothing Then
                                                    FoundInAnyFile = CodElmPrt
                                                End If
                                            Next CodElmPrt

                                            ' A class with only a designer part uses that part as
                                            ' its main file and has no separate designer.
                                            If FoundInAnyFile Is Nothing Then
                                                FoundInAnyFile = FoundInAnyFileOnlyDesigner
                                                FoundInAnyFileOnlyDesigner = Nothing
                                            End If

                                            If FoundInAnyFile IsNot Nothing Then
                                                Dim NewFile As clsFile = mFiles.AddProjectItem(mProject, FoundInAnyFile.ProjectItem)
                                                Dim NewFileSecondary As clsFile

                                                ' With a single file, main and secondary are the
                                                ' same clsFile object, which the Reinitialise log
                                                ' treats as having no secondary.
                                                If FoundInAnyFileOnlyDesigner Is Nothing Then
                                                    FoundInAnyFileOnlyDesigner = FoundInAnyFile
                                                    NewFileSecondary = NewFile

                                                Else
                                                    NewFileSecondary = mFiles.AddProjectItem(mProject, FoundInAnyFileOnlyDesigner.ProjectItem)
                                                End If

                                                Dim FormOrControl As clsFormOrControl

                                                ' NB Can't use FindByInternalName using PlainName (probably doesn't have a .vb extension and
                                                ' will probably change Forms1 to Form1 for Japanese projects)
                                                ' NB CodeElements can correspond to multiple files! Check!
                                                If FindByRelativePath(NewFile.RelativePath) Is Nothing Then ' App_Code contamination solution
                                                    ' If an entry with the same relative path already
                                                    ' exists, it is left as it is, so a file holding
                                                    ' several form classes yields only the first class's
                                                    ' entry.
                                                    FormOrControl = New clsFormOrControl(NewFile, NewFileSecondary, VarType, mProject, _
                                                                False, False, BaseClassName)
                                                    Add(FormOrControl)
                                                End If
                                            End If

                                            ' Detect .vb files that aren't partial classes for these forms
                                            For Each CodElmPrt As EnvDTE.CodeElement In CodeClass.Parts
                                                ' Parts other than the chosen main and designer,
                                                ' such as an extra Form1.Events.vb, get a plain
                                                ' NoneOfThem entry unless an entry with the same
                                                ' internal name already exists.
                                                If CodElmPrt IsNot FoundInAnyFile AndAlso CodElmPrt IsNot FoundInAnyFileOnlyDesigner Then
                                                    Dim NewFile As clsFile = mFiles.AddProjectItem(mProject, CodElmPrt.ProjectItem)

                                                    If FindByInternalName(NewFile.InternalName) Is Nothing Then
                                                        Dim FormOrControl = New clsFormOrControl(NewFile, NewFile, enumFormOrControl.NoneOfThem, _
                                                            mProject, False, False, "")
                                                        Add(FormOrControl)
                                                    End If
                                                End If
                                            Next CodElmPrt
                                        Catch ex As Exception

                                        End Try
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' Descent happens for every element whatever its classification, so nested
                    ' classes and classes inside namespaces are reached. Events, functions,
                    ' parameters, variables and properties fall into the empty case and are not
                    ' descended into.
                    Select Case ce.Kind
                        Case EnvDTE.vsCMElement.vsCMElementClass
                            ' In VB.NET apps, the vb files used by forms appear as MyForms.vb file elements within a
                            ' class of type MyForms.MyForm1(?), but with ProjectItem = Nothing and InfoLocation = vsCMInfoLocationOther

                            If ce.InfoLocation = EnvDTE.vsCMInfoLocation.vsCMInfoLocationProject Then
                                ' C# and VB classes expose Members through EnvDTE.CodeClass, and
                                ' C++ classes through VCCodeClass.
                                If TypeOf (ce) Is EnvDTE.CodeClass Then
                                    Dim ct As EnvDTE.CodeClass = CType(ce, EnvDTE.CodeClass)
                                    FindFormsAndControls(ct.Members)
                                ElseIf TypeOf (ce) Is Microsoft.VisualStudio.VCCodeModel.VCCodeClass Then
                                    Dim cl As Microsoft.VisualStudio.VCCodeModel.VCCodeClass = CType(ce, Microsoft.VisualStudio.VCCodeModel.VCCodeClass)
                                    FindFormsAndControls(cl.Members)
                                End If
                            End If

                        Case EnvDTE.vsCMElement.vsCMElementEvent, EnvDTE.vsCMElement.vsCMElementFunction, _
                                EnvDTE.vsCMElement.vsCMElementParameter, EnvDTE.vsCMElement.vsCMElementVariable, _
                                EnvDTE.vsCMElement.vsCMElementProperty

                        Case EnvDTE.vsCMElement.vsCMElementNamespace
                            If TypeOf (ce) Is EnvDTE.CodeNamespace Then
                                Dim cspace As EnvDTE.CodeNamespace = CType(ce, EnvDTE.CodeNamespace)
                                FindFormsAndControls(cspace.Members)
                            ElseIf TypeOf (ce) Is Microsoft.VisualStudio.VCCodeModel.VCCodeNamespace Then
                                Dim cspace As Microsoft.VisualStudio.VCCodeModel.VCCodeNamespace = CType(ce, Microsoft.VisualStudio.VCCodeModel.VCCodeNamespace)
                                FindFormsAndControls(cspace.Members)
                            End If

                        Case EnvDTE.vsCMElement.vsCMElementUsingStmt
                            ' A using element is descended into only if it is project-located and
                            ' also a CodeClass.
                            If ce.InfoLocation = EnvDTE.vsCMInfoLocation.vsCMInfoLocationProject Then
                                If TypeOf (ce) Is EnvDTE.CodeClass Then
                                    Dim ct As EnvDTE.CodeClass = CType(ce, EnvDTE.CodeClass)
                                    FindFormsAndControls(ct.Members)
                                End If
                            End If
                    End Select

                Next ce
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes GlobalResourceFile entries that are a designer entry's own resx, such as a resx that
    ''' AddChildren met beside the code file rather than nested under it. The expected path starts
    ''' from the main file's folder. In web projects it is that folder's App_LocalResources
    ''' subfolder plus the full internal file name and .resx; elsewhere it is the same folder plus
    ''' the internal name without extension and .resx. So internal name Form1.vb with its main file
    ''' in C:\App expects C:\App\Form1.resx. Only the list entry is removed; the file stays in
    ''' mFiles.
    ''' </summary>
    Private Sub ExcludeLocalResourceFiles()
        For Each FC As clsFormOrControl In WithDesigner
            Dim LocalResourcesFilenamePart As String
            Dim LocalResources As String
            If mProject.WebProject Then
                Dim PrefixDirectory As String = IO.Path.GetDirectoryName(FC.MainPit.FileNames(0))
                LocalResources = IO.Path.Combine(PrefixDirectory, FormResourcesDirectory)
                LocalResourcesFilenamePart = IO.Path.GetFileName(FC.InternalName) & FormResourcesExtension
                LocalResources = IO.Path.Combine(LocalResources, LocalResourcesFilenamePart)
            Else
                Dim PrefixDirectory As String = IO.Path.GetDirectoryName(FC.MainPit.FileNames(0))
                LocalResourcesFilenamePart = IO.Path.GetFileNameWithoutExtension(FC.InternalName) & FormResourcesExtension
                LocalResources = IO.Path.Combine(PrefixDirectory, LocalResourcesFilenamePart)
            End If

            ' Matches are gathered before removal because GlobalResources is a live query over
            ' this list, and removing entries while enumerating it would throw an
            ' InvalidOperationException.
            Dim resources As New List(Of clsFormOrControl)

            For Each GR As clsFormOrControl In GlobalResources
                ' The path comparison ignores case, and a matching resource is removed even if it
                ' was already removed for an earlier form.
                If String.Compare(LocalResources, GR.MainPit.FileNames(0), True) = 0 Then
                    resources.Add(GR)
                End If
            Next GR

            For Each GR As clsFormOrControl In resources
                Remove(GR)
            Next
        Next FC
    End Sub

    ''' <summary>
    ''' Reclassifies global resx files that belong to a class under the ASP.NET Core resource-folder
    ''' convention. For each class the root namespace prefix is stripped case-insensitively and two
    ''' candidate names are tried, dotted and nested. With root namespace WebApp, resource folder
    ''' Resources and class WebApp.Controllers.HomeController, it checks
    ''' Resources\Controllers.HomeController.resx and Resources\Controllers\HomeController.resx
    ''' under the project base directory. Matching entries stay in the list but are switched,
    ''' receiving the full class name.
    ''' </summary>
    Private Sub ExcludeAspCoreResourceFiles()
        Dim allClasses As List(Of String) = GetAllClassesInProject2(mProject)
        Dim LocalResourcesDirectory As String = IO.Path.Combine(mProject.BaseDirectory, mProject.AspNetCoreResourceDirectory)
        Dim commonPrefix As String = mProject.RootNamespace & "."

        For Each className As String In allClasses
            Dim className2 As String
            ' A class outside the root namespace keeps its whole name, so both of its candidate
            ' paths include the namespace.
            If className.StartsWith(commonPrefix, True, CultureInfo.InvariantCulture) Then
                className2 = className.Substring(commonPrefix.Length)
            Else
                className2 = className
            End If
            Dim LocalResourcesFilename As String = IO.Path.Combine(LocalResourcesDirectory, className2) & FormResourcesExtension
            Dim LocalResourcesFilename2 As String = IO.Path.Combine(LocalResourcesDirectory, className2.Replace("."c, "\"c)) & FormResourcesExtension
            Dim resources As New List(Of clsFormOrControl)

            ' Both candidates are compared case-insensitively with the first file name of each
            ' global resource entry.
            For Each GR As clsFormOrControl In GlobalResources
                If String.Compare(LocalResourcesFilename, GR.MainPit.FileNames(0), True) = 0 Then
                    resources.Add(GR)
                End If
                If String.Compare(LocalResourcesFilename2, GR.MainPit.FileNames(0), True) = 0 Then
                    resources.Add(GR)
                End If
            Next GR

            For Each GR As clsFormOrControl In resources
                GR.SwitchToAspCoreResourceFile(className)
            Next
        Next className
    End Sub
End Class
