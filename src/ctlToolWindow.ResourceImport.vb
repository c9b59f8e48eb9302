' Manages localisation resources for the tool window's projects, covering exports to and imports
' from resx and RC files. For one Windows Forms component it backs up the resx, rewrites most
' string values as their own keys, scans the designer against that rewritten file, and then always
' copies the backup back. ASP.NET tag nodes get attributes and text filled in from a resource set,
' recursively down the node tree. The expand state, current language and original text of HTML
' nodes are saved to a cache table and later reapplied to the controls tree. These methods share
' the three grids tgvControls, tgvSource and tgvResources and the projects' BulkUpdate flags,
' which every path that sets them also clears again.
Option Strict Off
Option Explicit On

Imports EnvDTE
Imports System.Globalization
Imports TreeGridViewVirtual
Imports System.Resources
Imports System.Reflection

Partial Public Class ctlToolWindow
    Inherits System.Windows.Forms.UserControl

#Region "Resource Fixing for Infragistics resources"
    ''' <summary>
    ''' Wraps the core rewrite so that both stores run in bulk mode for its whole length; the
    ''' Finally clears both flags even when the core throws.
    ''' </summary>
    Private Sub FixInfragisticsResourecNamesSingleComponent(ByVal foc As clsFormOrControl)
        Dim P As clsProject = foc.MLProject
        InitProgressBar(10, MLString.ml_string(915, "Determining Resource Names"))
        P.TranslationStore.BulkUpdate = True
        P.ProjectInfo.BulkUpdate = True
        Try
            FixInfragisticsResourecNamesCore(foc)
        Finally
            P.TranslationStore.BulkUpdate = False
            P.ProjectInfo.BulkUpdate = False
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing for ignored modules, for non-WinForms UI types or for a component without a
    ''' main project item. Otherwise the resx stays rewritten only while the designer scan runs, and
    ''' the Finally restores it from the .mlbak copy in every case.
    ''' </summary>
    Private Sub FixInfragisticsResourecNamesCore(ByVal foc As clsFormOrControl)
        Dim P As clsProject = foc.MLProject
        If Not P.ProjectInfo.IsIgnoredModule(foc.InternalName) Then
            If IsWinForms(foc.UiType) Then
                Dim pit As ProjectItem = foc.MainPit
                If Not pit Is Nothing Then
                    ' An open designer is closed with its changes saved, so the resx on disk is
                    ' current before the backup is taken and the designer has to reload from the
                    ' rewritten file.
                    If pit.IsOpen(Constants.vsViewKindDesigner) Then
                        pit.Open(Constants.vsViewKindDesigner).Close(vsSaveChanges.vsSaveChangesYes)
                    End If
                    Dim pi As ProjectItem
                    Dim piResx As ProjectItem = Nothing
                    Dim sResx As String = Nothing
                    Dim sResxInfra As String = Nothing
                    Dim sResxBAK As String = Nothing
                    ' The resx is found among the main item's child items by base name with a
                    ' case-insensitive compare; for example "Form1.vb" gives "Form1.resx". If
                    ' there is no such child, nothing is changed.
                    sResx = System.IO.Path.GetFileNameWithoutExtension(pit.Name) & ".resx"
                    For Each pi In pit.ProjectItems
                        If String.Compare(pi.Name, sResx, True) = 0 Then
                            piResx = pi
                            Exit For
                        End If
                    Next
                    If Not piResx Is Nothing Then
                        sResxInfra = piResx.FileNames(0)
                        sResxBAK = sResxInfra & ".mlbak"
                        ' Overwriting a read-only file fails, so a backup left over from an
                        ' earlier run is made writable before CopyTo replaces it.
                        RemoveReadOnlyIfFileExists(sResxBAK)
                        Dim fi As New System.IO.FileInfo(sResxInfra)
                        ' The copy is made before the Try, so if it fails the original resx has
                        ' not been touched yet and there is nothing to restore.
                        fi.CopyTo(sResxBAK, True)
                        Try
                            RemoveReadOnly(sResxInfra)
                            Using reader As New ResXResourceReader(sResxInfra, P.TypeResolver)
                                ' The writer targets the same path the reader is reading, so every
                                ' entry the loops below do not write back is missing from the
                                ' rewritten resx until the Finally restores it.
                                Using rw As ResXResourceWriter = New ResXResourceWriter(sResxInfra)
                                    Dim enumerator As IResourceReader = reader
                                    If Not enumerator Is Nothing Then
                                        reader.BasePath = System.IO.Path.GetDirectoryName(sResxInfra)
                                        For Each entry As System.Collections.DictionaryEntry In enumerator
                                            Dim sKey = entry.Key.ToString
                                            Try
                                                If entry.Value Is Nothing Then
                                                    AddError(String.Format(MLString.ml_string(511, "Value of existing resource {0} is NULL/Nothing!"), entry.Key))
                                                ElseIf TypeOf entry.Value Is String Then
                                                    Dim sValue As String = CType(entry.Value, String)
                                                    ' Only string values are changed: a key starting
                                                    ' with ">>" or ending in ".Filter" keeps its value,
                                                    ' and every other string resource, including a key
                                                    ' starting with a single ">", gets its own key as
                                                    ' its value. An empty key, or a key that is just
                                                    ' ">", makes this indexing throw, and the Catch
                                                    ' reports the entry and does not write it.
                                                    Select Case sKey(0)
                                                        Case ">"c
                                                            If sKey(1) = ">"c Then
                                                                rw.AddResource(sKey, sValue)
                                                            Else
                                                                rw.AddResource(sKey, sKey)
                                                            End If
                                                        Case Else
                                                            If sKey.EndsWith(".Filter", StringComparison.CurrentCultureIgnoreCase) Then
                                                                rw.AddResource(sKey, sValue)
                                                            Else
                                                                rw.AddResource(sKey, sKey)
                                                            End If
                                                    End Select
                                                ElseIf TypeOf entry.Value Is Byte() Then
                                                    Dim byt() As Byte = CType(entry.Value, Byte())
                                                    rw.AddResource(sKey, byt)
                                                Else
                                                    rw.AddResource(sKey, entry.Value)
                                                End If
                                            Catch ex As Exception
                                                AddError(String.Format(MLString.ml_string(512, "Error reexporting existing resource. Name={0}"), entry.Key))
                                            End Try
                                        Next
                                        ' Metadata entries are copied unchanged after the
                                        ' resources, using the same per-entry error reporting, so
                                        ' a single bad entry does not stop the rest.
                                        Dim metaEnumerator As IDictionaryEnumerator = reader.GetMetadataEnumerator()
                                        While metaEnumerator.MoveNext()
                                            Try
                                                Dim sKey = metaEnumerator.Key.ToString
                                                If metaEnumerator.Value Is Nothing Then
                                                    AddError(String.Format(MLString.ml_string(511, "Value of existing resource {0} is NULL/Nothing!"), metaEnumerator.Key))
                                                ElseIf TypeOf metaEnumerator.Value Is String Then
                                                    Dim sValue As String = CType(metaEnumerator.Value, String)
                                                    rw.AddMetadata(sKey, sValue)
                                                ElseIf TypeOf metaEnumerator.Value Is Byte() Then
                                                    Dim byt() As Byte = CType(metaEnumerator.Value, Byte())
                                                    rw.AddMetadata(sKey, byt)
                                                Else
                                                    rw.AddMetadata(sKey, metaEnumerator.Value)
                                                End If
                                            Catch ex As Exception
                                                AddError(String.Format(MLString.ml_string(512, "Error reexporting existing resource. Name={0}"), metaEnumerator.Key))
                                            End Try
                                        End While
                                    End If
                                    ' Nothing need to be added
                                    rw.OpenIfEmpty()
                                    rw.Generate()
                                    rw.Close()
                                End Using
                            End Using
                            Log("Open the designer window for " & foc.InternalName)
                            ' The designer is opened again after the rewrite, so the control scan
                            ' sees each string property's resource key where its text would be.
                            Using pir As clsDesignerWindowInfo = GetDesignerWindowInfo(pit, False)
                                If pir.HasDesigner Then
                                    If RootIsFormControlWebPage(pir.IDH) Then
                                        ScanControlsSingleComponent(foc, pir.IDH, pir.Doc, True)
                                    End If
                                    ' Cleared before the Using block disposes pir, so the
                                    ' key-substituted designer state is not written back when the
                                    ' window is released.
                                    pir.SaveOnClose = False
                                End If
                            End Using
                            pit = Nothing
                        Finally
                            ' Runs whether the scan succeeded or not: the backup overwrites the
                            ' rewritten resx, and its read-only flag is cleared so the backup file
                            ' itself can be deleted.
                            Dim fib As New System.IO.FileInfo(sResxBAK)
                            fib.CopyTo(sResxInfra, True)
                            fib.Attributes = fib.Attributes And Not System.IO.FileAttributes.ReadOnly
                            fib.Delete()
                        End Try
                    End If
                End If
            End If
        End If
    End Sub
#End Region

#Region "Export Resources"
    ''' <summary>
    ''' Runs the web export steps in a fixed order: multilingual resx for all strings, only if the
    ''' project enables it, then local resx, then ASP.NET Core resources, then additional global
    ''' resources. After that the project is marked clean and the UI is enabled again.
    ''' </summary>
    Private Sub ExportResourcesForWebProject(ByVal MLProject As clsProject)
        ' The progress range is (languages + 1) × (components with designer + 1); for example, 3
        ' languages and 4 components give 4 × 5 = 20 steps.
        Dim h As Integer = (MLProject.Languages.Count + 1) * (MLProject.FormsAndControls.WithDesignerCount + 1)
        EnableUserInterface(False, True)
        ShowProgressBar()
        InitProgressBar(h, MLString.ml_string(1061, "Exporting to resx files"))

        Dim pia As New clsProjectItemArray(MLProject.Project, clsProjectItemArray.enumFilter.OnlyResX)
        If MLProject.GenerateMultilangResx Then
            MLProject.ResXUtil.ExportToResx_AllStr_AllLang(pia, enumProgress.WithProgress)
        End If
        MLProject.ResXUtil.ExportLocalResxForWebProjects(pia)
        MLProject.ResXUtil.StoreAspCoreResources(pia)

        ' Additional resource, such as global resources
        Call MLProject.ResXUtil.ExportAdditionalGlobalResources(pia, MLProject.Languages, enumProgress.WithoutProgress)

        MLProject.Dirty = False
        ShowProjectsList()
        EnableUserInterface(True, True)
    End Sub

    ''' <summary>
    ''' Writes the RC strings back and clears the project's dirty flag straight after, with no
    ''' progress bar and no UI disabling.
    ''' </summary>
    Private Sub ExportResourcesForUnmanagedProjects(ByVal MLProject As clsProject)
        MLProject.RcUtil.ExportRcStrings(False)
        MLProject.Dirty = False
    End Sub
#End Region

#Region "Import Resources"
    ''' <summary>
    ''' ImportAllRcStrings sets the ByRef flag. Compare-to-resx mode is always cleared, but
    ''' resources are stored and the three grids repainted only when at least one string was
    ''' imported.
    ''' </summary>
    Private Sub ImportResourcesForUnmanagedProjects(ByVal MLProject As clsProject)
        Dim StringsImported As Boolean = False
        MLProject.RcUtil.ImportAllRcStrings(StringsImported)
        ClearCompareToResXMode()
        If StringsImported Then
            StoreDirtyResources(MLProject, True)
            tgvControls.Invalidate()
            tgvSource.Invalidate()
            tgvResources.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Walks the whole node tree recursively, because the loop at the end visits every child
    ''' whatever its node type. Only ASP tag nodes that have a known type and a non-empty resource
    ''' key are filled in, one string property at a time.
    ''' </summary>
    Private Sub GetInferredAttributesForAspNodes(ByVal hni As HtmlStringInfo, ByVal ResSet As System.Resources.ResourceSet)
        Dim Str As String
        Dim key As String
        If hni.AspNodeType = enumAspNodeType.AspTag Then
            If hni.Type IsNot Nothing Then
                If hni.ResourceKeyPresent = True Then
                    If hni.ResourceKey.Length > 0 Then
                        For Each pi As PropertyInfo In hni.Type.GetProperties()
                            ' When WebShowAllProperties is set, every string property of the type
                            ' is tried; otherwise only the ones IsLocalizable accepts.
                            If (AddInSettings.WebShowAllProperties OrElse IsLocalizable(pi)) Then
                                If pi.PropertyType Is GetType(String) Then
                                    If String.Compare(pi.Name, "Text", True) <> 0 Then
                                        ' The lookup key is the resource key plus the property
                                        ' name; for example "Button1Resource1" and "ToolTip" give
                                        ' "Button1Resource1.ToolTip". GetString is called with
                                        ' ignoreCase True, and any exception is treated like a
                                        ' missing key.
                                        key = hni.ResourceKey & "." & pi.Name
                                        Try
                                            Str = ResSet.GetString(key, True)
                                        Catch ex As Exception
                                            Str = Nothing
                                        End Try
                                        If Str IsNot Nothing Then
                                            ' An attribute written explicitly in the markup takes
                                            ' precedence, so an inferred one is added only when no
                                            ' child attribute has that exact, case-sensitive name.
                                            Dim TagExists As Boolean = False
                                            Dim cn As HtmlStringInfo
                                            For Each cn In hni.ChildNodes
                                                If cn.AspNodeType = enumAspNodeType.AspAttribute Then
                                                    If cn.AttributeName = pi.Name Then
                                                        TagExists = True
                                                        Exit For
                                                    End If
                                                End If
                                            Next
                                            If Not TagExists Then
                                                hni.AddAttribute(pi.Name, Str, True)
                                            End If
                                        End If
                                    Else
                                        ' The Text property, matched case-insensitively above, is
                                        ' handled apart: the inferred text is set only when the
                                        ' node has no text of its own.
                                        If String.IsNullOrEmpty(hni.Text) Then
                                            key = hni.ResourceKey & "." & pi.Name
                                            Try
                                                Str = ResSet.GetString(key, True)
                                            Catch ex As Exception
                                                Str = Nothing
                                            End Try
                                            If Str IsNot Nothing Then
                                                hni.SetInferredText(Str)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            End If
        End If
        For Each cn As HtmlStringInfo In hni.ChildNodes
            GetInferredAttributesForAspNodes(cn, ResSet)
        Next
    End Sub
#End Region

#Region "Import Local Resx: Windows Forms"
    ''' <summary>
    ''' Imports translations for each selected component with a designer from its per-language resx
    ''' files next to the main file. A string is written only where it differs from the stored
    ''' translation.
    ''' </summary>
    Private Sub ImportLocalResxForWindowsForms(ByVal MLProject As clsProject, ByVal SelectedLanguages As MyCultureInfoCollection)
        Log("ImportLocalResxForWindowsForms")

        Dim Cancelled As Boolean
        Dim pic As Integer
        pic = MLProject.FormsAndControls.WithDesignerSelectedCount
        Dim foc As clsFormOrControl
        Cancelled = False
        ' All documents are saved first, so the resx files read below hold the current designer
        ' state.
        oDte.ExecuteCommand("File.SaveAll")
        InitProgressBar(pic, MLString.ml_string(282, "Importing Properties"))
        ' The multiple-usage choice is preset to apply to all, with the stored muHereOnly action,
        ' before any UpdateLanguageString call.
        MultiUseInfo.ApplyToAll = True
        MultiUseInfo.StoredAction = enumMultipleUsage.muHereOnly
        For Each foc In MLProject.FormsAndControls.WithDesignerSelected
            ' A component that is not in the controls tree is skipped, but it still advances the
            ' progress bar.
            Dim ccn As clsLanguageGridRow = FindComponentInControlsTreeByRelativeName(foc.MLProject, foc.RelativePath)
            If ccn IsNot Nothing Then
                Dim cd As String = System.IO.Path.GetDirectoryName(foc.MainPit.FileNames(0))
                Dim sFN As String = System.IO.Path.GetFileNameWithoutExtension(foc.InternalName)
                For Each ml As MyCultureInfo In SelectedLanguages
                    ' The resx name is the component's base name, the IETF tag and ".resx"; for
                    ' example, "Form1" and "de-DE" give "Form1.de-DE.resx". Languages without that
                    ' file are skipped.
                    Dim sResx As String = sFN & "." & ml.IetfTag & ".resx"
                    Dim sPath As String = cd & "\" & sResx
                    If System.IO.File.Exists(sPath) Then
                        Log("Importing resources from " & sPath)
                        Using reader As New ResXResourceReader(sPath, MLProject.TypeResolver)
                            Dim enumerator As IResourceReader = reader
                            If Not enumerator Is Nothing Then
                                reader.BasePath = System.IO.Path.GetDirectoryName(sPath)
                                Dim rs As ResourceSet = Nothing
                                Try
                                    ' A resx that cannot be parsed is logged and skipped, and the
                                    ' import goes on with the next language.
                                    rs = New System.Resources.ResourceSet(enumerator)
                                Catch ex As Exception
                                    rs = Nothing
                                    Log("Exception reading resx file: {0}", sPath)
                                    Log(ex.GetType.ToString)
                                    Log(ex.Message)
                                    Log(ex.StackTrace)
                                End Try
                                If rs IsNot Nothing Then
                                    Dim lNodes As New List(Of clsLanguageGridRow)
                                    GetTranslatableNodes(ccn.Nodes, lNodes)
                                    For Each crow As clsLanguageGridRow In lNodes
                                        Dim cn As clsControlsNodeBase = TryCast(crow, clsControlsNodeBase)
                                        Dim t As ITranslation = MLProject.TranslationStore.TranslationForIDAndLang(crow.StringId, ml.IetfTag)
                                        Dim s As String = GetStringFromResourceSet(rs, cn.ResourceName)
                                        If s IsNot Nothing Then
                                            Dim old As String
                                            If t Is Nothing Then
                                                ' A missing translation counts as "", so an empty
                                                ' resource value for a string with no translation is
                                                ' not imported: "" equals "".
                                                old = ""
                                            Else
                                                old = t.Text
                                            End If
                                            If Not s.Equals(old) Then
                                                UpdateLanguageString(crow, s, ITranslation.enumTranslationStatus.tsImportedLocalization, ml, False, enumMultipleUsageBehaviour.MultipleUsageOnlyIfNoPreviousTranslation, False, Cancelled)
                                                ' The user can cancel inside UpdateLanguageString.
                                                ' Exit Sub then stops all remaining nodes, languages
                                                ' and components, and End Using still disposes the
                                                ' reader.
                                                If Cancelled Then
                                                    Exit Sub
                                                End If
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        End Using
                    End If
                Next
            End If
            ' The progress bar advances and memory is collected twice, with pending finalizers
            ' awaited, once per component. Any exception in the collection is ignored.
            IncrementProgressBar()
            Try
                Log("Garbage collection")
                GC.Collect()
                GC.WaitForPendingFinalizers()
                GC.Collect()
                GC.WaitForPendingFinalizers()
            Catch ex As Exception
            End Try
        Next
    End Sub
#End Region

#Region "Import Local Resx: Silverlight, WPF,UWP"
    ''' <summary>
    ''' Unlike the Windows Forms import, this one reads every project language and never overwrites:
    ''' a string is stored only for selected properties that have no translation yet in that
    ''' language and a non-empty value. A component with no stored properties is left alone.
    ''' </summary>
    Private Sub ImportLocalizedResourceStrings(ByVal MLProject As clsProject, ByVal foc As clsFormOrControl)
        Dim PP As ICollection(Of IControlProperty) = Nothing
        PP = MLProject.ProjectInfo.PropertiesForComponent(foc.InternalName)
        If PP.Count > 0 Then
            Dim sDirectory As String
            Dim sName As String
            If MLProject.WindowsStoreApp Then
                sDirectory = MLProject.NamedResxDirectory
                sName = System.IO.Path.GetFileName(foc.InternalName)
            Else
                sDirectory = System.IO.Path.GetDirectoryName(foc.MainPit.FileNames(0))
                sName = System.IO.Path.GetFileNameWithoutExtension(foc.InternalName)
            End If
            Log("ImportLocalizedResourceStrings for {0}\{1}", sDirectory, sName)
            For Each ml As MyCultureInfo In MLProject.Languages
                Dim sPath As String
                If MLProject.WindowsStoreApp Then
                    sPath = MLProject.NamedResxDirectory & "\" & ml.IetfTag & "\" & sName
                Else
                    Dim sResxFN As String
                    sResxFN = sName & "." & ml.IetfTag & ".resx"
                    sPath = sDirectory & "\" & sResxFN
                End If
                If System.IO.File.Exists(sPath) Then
                    Log("Importing resources from " & sPath)
                    Using reader As New ResXResourceReader(sPath, MLProject.TypeResolver)
                        Dim enumerator As IResourceReader = reader
                        If Not enumerator Is Nothing Then
                            reader.BasePath = System.IO.Path.GetDirectoryName(sPath)
                            Dim rs As ResourceSet = Nothing
                            Try
                                rs = New System.Resources.ResourceSet(enumerator)
                            Catch ex As Exception
                                rs = Nothing
                                Log("Exception reading resx file: {0}", sPath)
                                Log(ex.GetType.ToString)
                                Log(ex.Message)
                                Log(ex.StackTrace)
                            End Try
                            If rs IsNot Nothing Then
                                For Each cp As IControlProperty In PP
                                    If cp.Selected Then
                                        If MLProject.TranslationStore.TranslationForIDAndLang(cp.StringID, ml.IetfTag) Is Nothing Then
                                            Dim s As String = GetStringFromResourceSet(rs, cp.ResourceName)
                                            If Not String.IsNullOrEmpty(s) Then
                                                MLProject.StoreText(cp.StringID, ml, s, ITranslation.enumTranslationStatus.tsImportedLocalization)
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End Using
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' The files are saved first and the component is looked up by the project's
    ''' FileForNamedResources name; if no component has that name, nothing is imported.
    ''' </summary>
    Private Sub ImportNamedResources(ByVal MLProject As clsProject)
        Log("ImportNamedResources")
        oDte.ExecuteCommand("File.SaveAll")
        Dim foc As clsFormOrControl
        foc = MLProject.FormsAndControls.FindByInternalName(MLProject.FileForNamedResources)
        If foc IsNot Nothing Then
            ImportLocalizedResourceStrings(MLProject, foc)
        End If
    End Sub
#End Region

#Region "On Error"
    ''' <summary>
    ''' The error dialog is shown first. When EnableUI is True, each active project's bulk mode is
    ''' ended and its properties are saved, with any failure there swallowed so the UI, list and
    ''' grid renumbering are still restored afterwards.
    ''' </summary>
    Private Sub ShowErrorAndCleanUp(ByVal Exc As Exception, Optional ByVal AdditionalInfo As String = "Unhandled error", Optional ByVal EnableUI As Boolean = True)
        Using E As New frmError
            E.ShowError(Exc, AdditionalInfo)
            If EnableUI Then
                Try
                    For Each P As clsProject In ActiveProjects
                        P.TranslationStore.BulkUpdate = False
                        P.ProjectInfo.SaveProperties()
                    Next
                Catch ex2 As Exception
                End Try
                ShowProjectsList()
                EnableUserInterface(True, True)
                tgvControls.ResumeRenumbering()
                tgvSource.ResumeRenumbering()
                tgvResources.ResumeRenumbering()
            End If
        End Using
    End Sub
#End Region

#Region "ReinitAfterAddingLanguage(MLProject as projectClass)/adding one extra language to existing ones"
    ''' <summary>
    ''' Compare-to-resx mode is switched off and the list of supported cultures is regenerated. When
    ''' InitColumns is True, the language columns are rebuilt as well.
    ''' </summary>
    Private Sub ReinitAfterAddingLanguage(ByVal MLProject As clsProject, Optional ByVal InitColumns As Boolean = True)
        Log("Reinitialising after adding a language")
        CompareToResXMode = False
        If InitColumns Then
            InitLanguageColumns(Nothing)
        End If
        MLProject.GenerateSupportedCulturesList()
        ' A count of 2 means the language just added is the first beyond the original, so every
        ' component with a designer is marked dirty for the original tag.
        If MLProject.Languages.Count = 2 Then
            ' There was no language extra to the original
            Dim sLang As String = MLProject.OriginalIetfTag
            For Each foc As clsFormOrControl In MLProject.FormsAndControls.WithDesigner
                foc.SetDirtyLanguage(sLang)
            Next
        End If
    End Sub
#End Region

#Region "RC Handling"
    ''' <summary>
    ''' The order matters: properties are pre-scanned and the grid cleared before the RC scan. The
    ''' scan reports through a ByRef flag whether it added a language, and that has to be handled
    ''' before the post-scan builds the rows. The resource list is rebuilt last.
    ''' </summary>
    Private Sub RcFileScan(ByVal MLProject As clsProject)
        Log("RcFileScan()")
        ActionPreScanProperties(MLProject)
        ActionPreScanControlsClearGrid(MLProject)
        Dim _languageAdded As Boolean = False
        MLProject.RcUtil.RcFileScan(_languageAdded)
        If _languageAdded Then
            ReinitAfterAddingLanguage(MLProject)
        End If
        ActionPostScanControls(MLProject)
        MLProject.RootNodeControls.Expand()
        ShowRCStringResources(MLProject)
    End Sub

    ''' <summary>
    ''' Rebuilds the resources grid from the original-language translations, one row per string ID,
    ''' named by its resource name.
    ''' </summary>
    Private Sub ShowRCStringResources(ByVal MLProject As clsProject)

        Dim ResourceGroup As String
        Dim ComponentName As String

        Dim LanguageNode As clsLanguageGridRow
        LanguageNode = MLProject.RootNodeResources
        ' The old rows are taken out of the string-ID index before the collection is cleared, so
        ' the index holds no rows that are no longer in the grid.
        MLProject.RemoveNodesFromStringIDIndex(LanguageNode.Nodes)
        LanguageNode.Nodes.Clear()

        For Each t As ITranslation In MLProject.TranslationStore.TranslationsForLang(MLProject.OriginalIetfTag, ITranslationStore.SortTranslations.stNone)
            Dim si As IStringID = MLProject.TranslationStore.GetStringID(t.ID)
            ResourceGroup = si.ResourceName
            ' A string ID without a resource name, or with one starting with "IDS_MULTILANG_",
            ' gets no row; for example "IDS_HELLO" is listed, while "IDS_MULTILANG_LANG" is not.
            If ResourceGroup IsNot Nothing AndAlso ResourceGroup.Length > 0 AndAlso Not ResourceGroup.StartsWith("IDS_MULTILANG_") Then
                ComponentName = si.ResourceName
                Dim cr As New clsLanguageGridRow(enumNodeType.ntResourceEnabled, MLProject, ComponentName, "Resources", LanguageNode.File, Nothing)
                cr.SortKey = ComponentName
                cr.IsHidden = False
                cr.FullName = ComponentName
                cr.StringId = si.ID
                cr.Comment = si.Comment()
                cr.OriginalText = t.Text
                LanguageNode.Nodes.Add(cr)
                ' A property stored under group "Resources" decides whether the row is hidden and
                ' whether it is enabled or disabled; without one, the row is enabled and visible.
                Dim cp As IControlProperty = MLProject.ProjectInfo.FindProperty("Resources", ComponentName)
                If cp IsNot Nothing Then
                    cr.IsHidden = cp.Hidden
                    If cp.Selected Then
                        cr.NodeType = enumNodeType.ntResourceEnabled
                    Else
                        cr.NodeType = enumNodeType.ntResourceDisabled
                    End If
                Else
                    cr.NodeType = enumNodeType.ntResourceEnabled
                    cr.IsHidden = False
                End If
            End If
        Next
        tgvResources.ExpandAll()
        tgvResources.ShowHiddenNodes = AddInSettings.ShowHiddenProperties
    End Sub

#End Region

#Region "HTML-expand status handling"
    ''' <summary>
    ''' Adds a cache row for each node in the given collection that carries an HtmlStringInfo,
    ''' skipping project nodes. It does not descend into child nodes.
    ''' </summary>
    Private Sub InitHtmlCache(ByVal MLProject As clsProject, ByVal Nodes As TreeGridNodeCollection, ByVal hsrDataTable As HtmlScanResultsCache.HtmlScanResultsDataTable)
        For Each cn As clsLanguageGridRow In Nodes
            Select Case cn.NodeType
                Case enumNodeType.ntProject
                Case Else
                    Dim CurrentIetfTag As String = Nothing
                    ' Only type-0 nodes record their component's current language; for every other
                    ' node, CurrentIetfTag stays Nothing.
                    If cn.NodeType = 0 Then
                        Dim foc As clsFormOrControl = MLProject.FormsAndControls.FindByInternalName(cn.ComponentName)
                        If foc IsNot Nothing Then
                            If foc.CurrentLanguage IsNot Nothing Then
                                CurrentIetfTag = foc.CurrentLanguage.IetfTag
                            End If
                        End If
                    End If
                    Dim hni As HtmlStringInfo = TryCast(cn.AssociatedObject, HtmlStringInfo)
                    If hni IsNot Nothing Then
                        ' The node name is the lookup key, so for a repeated name only the first
                        ' node is kept and the repeat is logged.
                        If hsrDataTable.FindByNodeName(cn.ComponentName) Is Nothing Then
                            hsrDataTable.AddHtmlScanResultsRow(cn.ComponentName, cn.IsExpanded, hni.OriginalText, CurrentIetfTag)
                        Else
                            Log("Unexpected duplicate node name for HTML cache {0}", cn.ComponentName)
                        End If
                    End If
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Replaces the project's saved HTML scan results with the current top-level controls nodes and
    ''' saves them. Any exception is passed to ShowErrorAndCleanUp, which also brings the UI back.
    ''' </summary>
    Private Sub StoreHtmlExpandStatusAndOriginalText(ByVal MLProject As clsProject)
        Try
            Dim hsrDataTable As HtmlScanResultsCache.HtmlScanResultsDataTable = MLProject.ClearHtmlScanResults
            If MLProject IsNot Nothing AndAlso MLProject.RootNodeControls IsNot Nothing AndAlso MLProject.RootNodeControls.Nodes IsNot Nothing AndAlso hsrDataTable IsNot Nothing Then
                InitHtmlCache(MLProject, MLProject.RootNodeControls.Nodes, hsrDataTable)
            End If
            MLProject.SaveHtmlScanResults()
        Catch ex As Exception
            ShowErrorAndCleanUp(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Reapplies the cached state to a single node: the current language for type-0 nodes when one
    ''' was stored, and the expand state only when the node has children. Nodes without
    ''' HtmlStringInfo, or without a cache row, are left as they are.
    ''' </summary>
    Private Sub RestoreHtmlExpandStatus(ByVal Node As clsLanguageGridRow, ByVal hsrDataTable As HtmlScanResultsCache.HtmlScanResultsDataTable)
        Dim CurrentNodeType As enumNodeType = Node.NodeType
        Dim MLProject As clsProject = Node.MLProject
        Select Case CurrentNodeType
            Case enumNodeType.ntProject
            Case Else
                Dim hni As HtmlStringInfo = TryCast(Node.AssociatedObject, HtmlStringInfo)
                If hni IsNot Nothing Then
                    Dim hsr As HtmlScanResultsCache.HtmlScanResultsRow = hsrDataTable.FindByNodeName(Node.ComponentName)
                    If hsr IsNot Nothing Then
                        If CurrentNodeType = 0 AndAlso Not hsr.IsCurrentLanguageNull Then
                            Dim foc As clsFormOrControl = MLProject.FormsAndControls.FindByInternalName(Node.ComponentName)
                            If foc IsNot Nothing Then
                                foc.CurrentLanguage = MLProject.Languages.GetByIetfTag(hsr.CurrentLanguage)
                            End If
                        End If
                        If Node.Nodes.Count > 0 Then
                            If hsr.Expanded Then
                                Node.Expand()
                            Else
                                Node.Collapse()
                            End If
                        End If
                    End If
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Only the root and its direct children are expanded or collapsed here, and no language is
    ''' restored. The grid is enabled for the changes and then set back to mUIEnabled.
    ''' </summary>
    Private Sub RestoreHtmlExpandStatus(ByVal MLProject As clsProject)
        Dim hsrDataTable As HtmlScanResultsCache.HtmlScanResultsDataTable = MLProject.GetHtmlScanResults
        tgvControls.Enabled = True
        MLProject.RootNodeControls.Expand()
        For Each cn As clsLanguageGridRow In MLProject.RootNodeControls.Nodes
            Dim hsr As HtmlScanResultsCache.HtmlScanResultsRow = hsrDataTable.FindByNodeName(cn.ComponentName)
            If hsr IsNot Nothing Then
                If hsr.Expanded Then
                    cn.Expand()
                Else
                    cn.Collapse()
                End If
            End If
        Next
        tgvControls.Enabled = mUIEnabled
    End Sub
#End Region

#Region "Word Wrap"
    ''' <summary>
    ''' The wrap setting is applied to all three grids, and each one auto-resizes its rows so the
    ''' row heights match the new wrap mode.
    ''' </summary>
    Private Sub EnableDisableWordWrap()
        Dim WW As DataGridViewTriState
        WW = If(AddInSettings.WrapText, DataGridViewTriState.True, DataGridViewTriState.False)
        tgvControls.DefaultCellStyle.WrapMode = WW
        tgvControls.AutoResizeRows()
        tgvSource.DefaultCellStyle.WrapMode = WW
        tgvSource.AutoResizeRows()
        tgvResources.DefaultCellStyle.WrapMode = WW
        tgvResources.AutoResizeRows()
    End Sub
#End Region
End Class
