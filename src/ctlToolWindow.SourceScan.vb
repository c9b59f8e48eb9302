Imports System.ComponentModel.Design
Imports System.Web.Razor
Imports EnvDTE
Imports MultiLangUtil
Imports System.Data
Imports Microsoft.VisualStudio.Shell.Interop
Imports Microsoft.VisualBasic.FileIO
Imports System.Windows.Threading
Imports MlRuntime.ViewModel
Imports System.IO
Imports TreeGridViewVirtual

Partial Public Class ctlToolWindow
    Inherits System.Windows.Forms.UserControl

#Region "Scan"

    Private Sub ScanSourceCode(ByVal MLProject As clsProject)
        Log("ScanSourceCode")
        SetTabIndex(enumTabNumbers.tnSource)

        MLProject.GetFunctionsInSourceFiles()

        InitProgressBar(10 * MLProject.FormsAndControls.Files.Count, String.Format(ml_string(238, "Scanning Source Code: {0}"), MLProject.ProjectName))
        If AddInSettings.CacheAdditionalInformation Then
            MLProject.ClearSourceScanResults()
        End If
        Try
            ' Bulk update is distabled again within SaveLanguageSelection()
            MLProject.TranslationStore.BulkUpdate = True
            tgvSource.SuspendRenumbering()

            MLProject.RemoveNodesFromStringIDIndex(MLProject.RootNodeSource.Nodes)
            MLProject.RootNodeSource.Nodes.Clear()

            Dim iFile As Integer = 0
            For Each cf As clsFile In MLProject.FormsAndControls.Files
                If cf.CodeFile Then
                    ' process all .aspx files and ...vb or .cs files that are
                    ' parsed with the source parser
                    ScanSourceCodeSingleComponent(cf, 10)
                Else
                    Dim ext As String = cf.DotExtension
                    If String.Compare(ext, ".cshtml", True) = 0 OrElse String.Compare(ext, ".vbhtml", True) = 0 Then
                        Using rp As New clsRazorParser
                            If rp.ScanRazorSingleComponent(cf, 10, MLProject) IsNot Nothing Then
                                tgvSource.ShowHiddenNodes = AddInSettings.ShowHiddenProperties
                            End If
                        End Using
                    End If
                End If
                iFile += 1
                SetProgressBar(10 * iFile)
            Next

            MLProject.SaveSourceScanResults()

            MLProject.RootNodeSource.Collapse()
            MLProject.RootNodeSource.Nodes.Sort(AddressOf clsLanguageGridRow.CompareNames)
            tgvSource.ExpandAll(MLProject.RootNodeSource)
        Finally
            MLProject.TranslationStore.BulkUpdate = False
            tgvSource.ResumeRenumbering()
        End Try
    End Sub


    Private Sub FromDbSourceCodeSingleComponent(ByVal cf As clsFile, ByVal ssrDataTable As SourceScanResultsCache.SourceScanResultsDataTable)

        Dim prj As clsProject = cf.MLProject
        Dim ComponentName As String = cf.InternalName

        oOutputPane.OutputString("Restore scan results from database for " & ComponentName & vbCrLf)

        Dim ProgLang As enumProgrammingLanguage = prj.ProgrammingLanguage

        Dim cpl As Integer = 0

        Select Case cf.DotExtension
            Case ".vb"
                cpl = 0
            Case ".cs", ".cpp", ".c", ".hpp", ".h"
                cpl = 1
        End Select

        Dim sn As clsSourceNode = FindOrCreateEmptyComponentNode(prj.RootNodeSource.Nodes, ComponentName, cf, Function() New clsSourceNode(enumNodeType.ntSourceFile, prj, ComponentName, ComponentName, cf))

        ' Need to escape the ' character here
        Dim sqlSelect As String = "ModuleName = '" & Replace(ComponentName, "'", "''") & "'"
        Dim drArray As SourceScanResultsCache.SourceScanResultsRow() = ssrDataTable.Select(sqlSelect, "LineNumber, ColumnNumber")
        For Each row As SourceScanResultsCache.SourceScanResultsRow In drArray
            Dim InnerLine As Integer = row.LineNumber
            Dim OrigText As String = row.OriginalText
            If AddInSettings.ShowDetailedProgress Then
                spProgress.Text = ComponentName & " Line " & InnerLine
            End If
            Dim StringID As Integer
            Dim NodeType As enumNodeType
            If row.IsStringIDNull Then
                StringID = -1
                NodeType = enumNodeType.ntSourceCodeStringDisabled
            Else
                StringID = row.StringID
                NodeType = enumNodeType.ntSourceCodeStringEnabled
                If prj.TranslationStore.GetStringID(StringID) Is Nothing Then
                    Log("Adding new StringID {0} to project database", StringID)
                    prj.TranslationStore.NewStringID(StringID)
                End If
            End If
            Dim IsHidden As Boolean
            If row.IsIsHiddenNull Then
                IsHidden = False
            Else
                IsHidden = row.IsHidden
            End If
            Dim IsHiddenString As Boolean
            If row.IsIsHiddenStringNull Then
                IsHiddenString = False
            Else
                IsHiddenString = row.IsHiddenString
            End If
            Dim IsVerbatim As Boolean
            If row.IsIsVerbatimNull Then
                IsVerbatim = False
            Else
                IsVerbatim = row.IsVerbatim
            End If
            Dim CodeElement As String
            If row.IsCodeElementNull Then
                CodeElement = ""
            Else
                CodeElement = row.CodeElement
            End If
            Dim RelativeLineNumber As Integer
            If row.IsRelativeLineNumberNull Then
                RelativeLineNumber = -1
            Else
                RelativeLineNumber = row.RelativeLineNumber
            End If

            Dim NamedResource As String
            If row.IsNamedResourceNull Then
                NamedResource = Nothing
            Else
                NamedResource = row.NamedResource
                NodeType = enumNodeType.ntNamedResourceEnabled
            End If

            Dim srcname As String

            If CodeElement.Length = 0 Then
                srcname = String.Format(ml_string(1211, "Line {0}"), InnerLine)
            Else
                If RelativeLineNumber <= 0 Then
                    srcname = String.Format("{0}", CodeElement)
                Else
                    srcname = String.Format("{0}+{1}", CodeElement, RelativeLineNumber)
                End If
            End If

            If IsRazor(NodeType) Then
                Dim rn As New clsRazorNode(NodeType, cf.MLProject, srcname, ComponentName, cf)
                Dim sl As New System.Web.Razor.Text.SourceLocation(0, InnerLine, row.ColumnNumber)
            Else
                Dim fn As clsSourceNode = New clsSourceNode(NodeType, cf.MLProject, srcname, ComponentName, cf)
                sn.Nodes.Add(fn)
                fn.IsHidden = IsHidden
                fn.IsHiddenString = IsHiddenString
                fn.OriginalText = OrigText
                fn.StringId = StringID

                fn.IsVerbatim = IsVerbatim
                fn.FullName = NamedResource

                fn.LineNumber = InnerLine
                fn.IndexOnLine = row.IndexOnLine
                fn.SourceScanID = row.SourceScanID
                fn.IsInterpolatedString = If(row.IsIsInterpolatedStringNull, False, row.IsInterpolatedString)
                fn.ClassName = If(row.IsClassNameNull, "", row.ClassName)
                fn.IsController = If(row.IsIsControllerNull, False, row.IsController)
                fn.SortKey = String.Format("{0}_{1}_{2:D5}_{3:D5}", prj.ProjectName, ComponentName, InnerLine, row.IndexOnLine)
            End If

            IncrementProgressBar()
        Next

        If sn.Nodes.Count = 0 Then
            prj.RootNodeSource.Nodes.Remove(sn)
            sn = Nothing
        Else
            Dim allHidden As Boolean = True
            For Each rowl As clsLanguageGridRow In sn.Nodes
                If Not rowl.IsHidden AndAlso Not rowl.IsHiddenString AndAlso Not rowl.IsHiddenBlock Then
                    allHidden = False
                    Exit For
                End If
            Next rowl
            sn.IsHidden = allHidden
        End If
    End Sub

    Private Function ScanSourceCodeSingleComponent(ByVal cf As clsFile, ByVal ProgressSteps As Integer) As clsLanguageGridRow

        Dim SourceScanID As Integer = -1
        Dim LastNodeEnd As clsLanguageGridRow = Nothing
        Dim LastEndOfStatement As Integer = -1
        Dim OnSameLine As List(Of clsLanguageGridRow) = Nothing

        Dim prj As clsProject = cf.MLProject
        Dim ComponentName As String = cf.InternalName
        Dim ci As clsFileCodeInfo = Nothing

        Dim pitOfFile As ProjectItem = cf.Pit

        Log(ml_string(239, "Scan source in ") & ComponentName)

        Dim IsIgnored As Boolean = prj.ProjectInfo.IsIgnoredModule(ComponentName)

        Dim ProgressBase As Integer = modProgress.ProgressInternal
        If AddInSettings.CacheAdditionalInformation Then
            Dim StoredSourceScanResults As SourceScanResultsCache.SourceScanResultsDataTable = prj.GetSourceScanResults

            Dim sqlSelect As String = "ModuleName = '" & Replace(ComponentName, "'", "''") & "'"
            Dim rows As SourceScanResultsCache.SourceScanResultsRow() = StoredSourceScanResults.Select(sqlSelect)
            For Each row As SourceScanResultsCache.SourceScanResultsRow In rows
                StoredSourceScanResults.Rows.Remove(row)
            Next
        End If

        Dim sn As clsSourceNode = FindOrCreateEmptyComponentNode(prj.RootNodeSource.Nodes, ComponentName, cf, Function() New clsSourceNode(enumNodeType.ntSourceFile, prj, ComponentName, ComponentName, cf))

        If IsIgnored Then
            sn.ImageIndex = enumToolbarImages.tiNoEntry
            sn.IsHidden = AddInSettings.HideIgnoredModules
            SetProgressBar(ProgressBase + ProgressSteps)
            Return sn
        End If

        Dim scb As New MyCodeBuffer(cf)

        If Not scb.ContainsTextInLeft("<auto-generated>", 1000) Then

            Dim ClassForAttribute As Wintellect.PowerCollections.OrderedMultiDictionary(Of Integer, EnvDTE.CodeAttribute) = Nothing
            If prj.ManagedCode Then
                ClassForAttribute = GetAttributesMap(cf.Pit)
            End If

            '*******************************************************************
            ' Parse the code file and find all SubStrings
            '*******************************************************************
            If prj.ManagedCode Then
                ci = New clsFileCodeInfo
                ci.InitFromFileCodeModel(prj, cf.Pit)
            Else
                Dim SourceFileKey As String = pitOfFile.FileNames(0).ToLower
                If prj.FuntionsInSourceFile.ContainsKey(SourceFileKey) Then
                    ci = prj.FuntionsInSourceFile(SourceFileKey)
                End If
                If ci Is Nothing Then
                    ci = New clsFileCodeInfo
                End If

            End If

            Dim pr As New clsSourceParser(cf.ProgLang, prj.MlHideCommentString)

            Dim iLoop As Integer

            Dim iNumberOfSubstrings As Integer = pr.Parse(scb, prj, cf, True, ClassForAttribute, ci)
            Log("Process {0} scan results for {1}", iNumberOfSubstrings, ComponentName)
            If iNumberOfSubstrings > 0 Then
                For iLoop = 0 To iNumberOfSubstrings - 1

                    Dim pi As SubStringInfo = pr.Item(iLoop)
                    Dim InnerLine As Integer = pi.InnerLine

                    Dim SkipScanResult As Boolean = False

                    If ci IsNot Nothing AndAlso ci.Blocked IsNot Nothing Then
                        For Each block As clsFileCodeInfo.NameAndLines In ci.Blocked
                            If InnerLine >= block.FirstLine AndAlso InnerLine <= block.LastLine Then
                                SkipScanResult = True
                                Exit For
                            End If
                        Next

                    End If

                    If pi.IsNamedResource Then
                        If prj.ProjectInfo.IsIgnoredModule(pi.NamedResource.ResourceFile.FileName) Then
                            SkipScanResult = True
                        End If
                    End If

                    If Not SkipScanResult Then


                        Dim fc As String = ""
                        Dim fl As Integer = -1
                        ci.GetFunction(InnerLine, fl, fc)

                        Dim cls As clsFileCodeInfo.ClassInfo = ci.GetClass(InnerLine)

                        Dim NodeType As enumNodeType = enumNodeType.ntSourceCodeStringDisabled
                        Dim RelativeLineNumber As Integer = InnerLine - fl
                        Dim NamedResource As String = Nothing

                        Dim StringID As Integer = pi.StringID
                        Dim Text As String = pi.Text
                        Dim IndexOnLine As Integer = pi.InnerChar
                        Dim IsVerbatim As Boolean = pi.IsVerbatim
                        Dim StartOfStatement As Integer = pi.StartOfStatement
                        Dim EndOfStatement As Integer = pi.EndOfStatement
                        Dim IsHiddenString As Boolean = pi.IsHiddenString
                        Dim IsHiddenLine As Boolean = pi.IsHiddenLine
                        Dim IsHiddenBlock As Boolean = pi.IsHiddenBlock
                        Dim IndexOfLine As Integer = pi.IndexOnLine
                        Dim IsInterpolatedString As Boolean = pi.IsInterpolatedString

                        If pi.IsAttribute Then
                            NodeType = enumNodeType.ntAttributeDisabled
                            If pi.IsDisplayAttribute Then
                                SetDisplayAttribute(NodeType)
                            ElseIf pi.IsValidationAttribute Then
                                SetValidationAttribute(NodeType)
                            End If
                        End If

                        If pi.IsNamedResource Then
                            SetNamedResource(NodeType)
                            SetEnabled(NodeType)
                            NamedResource = pi.NamedResource.ResourceName
                            StringID = GetOrCreateStringIdForProperty(prj, pi.NamedResource.ResourceFile.FileName, NamedResource, NamedResource, pi.Text)
                        ElseIf pi.IsLocalizer Then
                            SetLocalizer(NodeType)
                            SetEnabled(NodeType)
                            NamedResource = pi.LocalizerKey
                            StringID = GetOrCreateStringIdForProperty(prj, cls.FullName, NamedResource, NamedResource, pi.Text)
                        End If

                        If pi.IsValidationAttribute AndAlso prj.SourceCodeSupport = enumSourceCodeSupport.StringLocalizer Then
                            ' Note: if an attribute contains a text which is not language depndent, e.g. is does not contain a database string ID but contains a text constant,
                            ' the text constant is handled as the resource key.
                            NamedResource = pi.Text
                            Dim ppe As IControlProperty = prj.ProjectInfo.FindProperty(cls.FullName, NamedResource)
                            If ppe IsNot Nothing Then
                                StringID = ppe.StringID
                                Text = prj.TranslationStore.TranslationForIDAndLang(StringID, prj.OriginalIetfTag)?.Text
                            End If
                        End If

                        Dim si As IStringID = prj.TranslationStore.GetStringID(StringID)
                        If prj.OriginalLanguageDefined AndAlso StringID <> -1 Then
                            SetEnabled(NodeType)
                            If si Is Nothing Then
                                prj.TranslationStore.NewStringID(StringID)
                                prj.StoreText(StringID, prj.OriginalLanguage, Text, ITranslation.enumTranslationStatus.tsOriginalText)
                            End If
                        End If


                        If AddInSettings.CacheAdditionalInformation Then
                            SourceScanID = prj.NextSourceScanID
                            Dim sr As SourceScanResultsCache.SourceScanResultsRow = prj.SourceScanResults.AddSourceScanResultsRow(SourceScanID, ComponentName, InnerLine, IndexOnLine,
                               StringID, Text, IsHiddenLine, IndexOfLine, StartOfStatement, EndOfStatement, IsVerbatim, IsHiddenBlock, fc, RelativeLineNumber, NamedResource, IsHiddenString, IsInterpolatedString, cls.FullName, cls.IsController)
                            If StringID = -1 Then
                                sr.SetStringIDNull()
                            End If
                        End If

                        Dim srcname As String

                        If fc.Length = 0 Then
                            srcname = String.Format(ml_string(1211, "Line {0}"), InnerLine)
                        Else
                            If RelativeLineNumber <= 0 Then
                                srcname = String.Format("{0}", fc)
                            Else
                                srcname = String.Format("{0}+{1}", fc, RelativeLineNumber)
                            End If
                        End If

                        Dim fn As clsSourceNode = New clsSourceNode(NodeType, cf.MLProject, srcname, ComponentName, cf)
                        sn.Nodes.Add(fn)
                        fn.IsHidden = IsHiddenLine
                        fn.IsHiddenString = IsHiddenString
                        fn.IsHiddenBlock = IsHiddenBlock


                        fn.OriginalText = Text
                        fn.StringId = StringID

                        fn.IsVerbatim = IsVerbatim
                        fn.FullName = NamedResource

                        fn.IsInterpolatedString = IsInterpolatedString

                        fn.ParserInfo = pi

                        fn.SortKey = String.Format("{0}_{1}_{2:D5}_{3:D5}", prj.ProjectName, ComponentName, InnerLine, IndexOfLine)
                        ' Always assign the original line number for sorting
                        fn.LineNumber = InnerLine
                        fn.IndexOnLine = IndexOfLine
                        fn.SourceScanID = SourceScanID

                        fn.FunctionName = fc
                        fn.RelativeLineNumber = RelativeLineNumber
                        fn.ClassName = cls.FullName
                        fn.IsController = cls.IsController


                        If EndOfStatement = LastEndOfStatement Then
                            If OnSameLine Is Nothing Then
                                OnSameLine = New List(Of clsLanguageGridRow)
                                OnSameLine.Add(LastNodeEnd)
                                LastNodeEnd.OnSameLine = OnSameLine
                            End If
                            OnSameLine.Add(fn)
                            fn.OnSameLine = OnSameLine
                        Else
                            OnSameLine = Nothing
                        End If
                        LastNodeEnd = fn
                        LastEndOfStatement = EndOfStatement
                    End If

                    Dim ProgressFactor As Double = ((iLoop + 1) * ProgressSteps) / iNumberOfSubstrings
                    SetProgressBar(ProgressBase + CInt(ProgressFactor))
                Next
            End If

            For Each c As clsFileCodeInfo.ClassInfo In ci.Classes

                MarkRequiredResourcesAspNetCore(prj, sn, c.FullName)
            Next

            If prj.ManagedCode Then
                ci.Dispose()
                ci = Nothing
            End If
        End If

        If sn.Nodes.Count = 0 Then
            prj.RootNodeSource.Nodes.Remove(sn)
            sn = Nothing
        Else
            Dim allHidden As Boolean = True

            For Each rowl As clsLanguageGridRow In sn.Nodes
                If Not rowl.IsHidden AndAlso Not rowl.IsHiddenString AndAlso Not rowl.IsHiddenBlock Then
                    allHidden = False
                    Exit For
                End If
            Next rowl
            sn.IsHidden = allHidden
        End If

        Return sn
    End Function

    Private Function RescanSourceSingleComponent(ByVal cf As clsFile) As clsLanguageGridRow
        Dim sn As clsLanguageGridRow

        Dim prj As clsProject = cf.MLProject

        Dim BulkUpdate As Boolean = prj.TranslationStore.BulkUpdate

        sn = Nothing
        InitProgressBar(100, ml_string(242, "Rescanning source of ") & cf.InternalName)
        Try
            prj.CreateNamespaceResourceMap()

            prj.GetFunctionsInSourceFiles()
            EnableUserInterface(False, True)
            ShowProgressBar()

            If Not BulkUpdate Then
                prj.TranslationStore.BulkUpdate = True
            End If
            ' Bulk update is distabled again within SaveLanguageSelection()
            tgvSource.SuspendRenumbering()

            If cf.CodeFile Then
                ' process all .aspx files and ...vb or .cs files that are
                ' parsed with the source parser
                sn = ScanSourceCodeSingleComponent(cf, 100)
            Else
                Dim ext As String = cf.DotExtension
                If String.Compare(ext, ".cshtml", True) = 0 OrElse String.Compare(ext, ".vbhtml", True) = 0 Then
                    Using rp As New clsRazorParser
                        If rp.ScanRazorSingleComponent(cf, 100, prj) IsNot Nothing Then
                            tgvSource.ShowHiddenNodes = AddInSettings.ShowHiddenProperties
                        End If
                    End Using
                End If
            End If
            prj.SaveSourceScanResults()
        Finally
            If Not BulkUpdate Then
                prj.TranslationStore.BulkUpdate = BulkUpdate
            End If
            tgvSource.ResumeRenumbering()

            ShowProjectsList()

            EnableUserInterface(True, True)
        End Try
        Return sn
    End Function

    Private Sub ActionPreScanControlsProgressBar(ByVal MLProject As clsProject, ByVal Caption As String, ByVal CountAll As Boolean)
        Dim ProgressRange As Integer = 0
        If CountAll Then
            ProgressRange = MLProject.FormsAndControls.WithDesignerCount * 10
        Else
            ProgressRange = MLProject.FormsAndControls.WithDesignerSelectedCount * 10
        End If
        InitProgressBar(ProgressRange, Caption)
    End Sub

    Private Sub ActionPreScanProperties(ByVal MLProject As clsProject)

        SetTabIndex(enumTabNumbers.tnControls)

        MLProject.TranslationStore.BulkUpdate = True

        tgvControls.SuspendRenumbering()

        If Not MLProject.WebProject AndAlso AddInSettings.CacheAdditionalInformation AndAlso MLProject.RootNodeControls.Nodes.Count > 0 Then
            StoreControlsExpandStatus(MLProject)
        End If


        If MLProject.FormsAndControls.WpfCount > 0 Then

            Log("ActionPreScanProperties: Calling LoadMetaData()")

            ' Required to retrieve the current type library
            MLProject.LoadMetaData()
            ' Find the application definition in .csproj or .vbproj
            Dim pi As ProjectItem = MLProject.GetApplicationDefinitionPit

            If pi IsNot Nothing Then
                ' If a application definition (App.xaml or Application.xaml) is available, check for global resources
                XamlParser.GetApplicationResources(pi, MLProject)
            Else
                Log("No application definition file found for {0}", MLProject.ProjectName)
            End If

            ' Now check if we have to add any resource refereces
            Log("ActionPreScanProperties: Calling CheckApplicationResources()")
            XamlParser.CheckApplicationResources(MLProject)
            Log("ActionPreScanProperties: Done")
        End If

        If MLProject.WindowsStoreApp Then
            XamlParser.GetResourcesForWindowsStoreScan(MLProject)
        End If
    End Sub

    Private Sub ActionPreScanControlsClearGrid(ByVal MLProject As clsProject)

        MLProject.RemoveNodesFromStringIDIndex(MLProject.RootNodeControls.Nodes)
        MLProject.RootNodeControls.Nodes.Clear()
    End Sub


    Private Sub ActionPostScanControls(ByVal MLProject As clsProject)

        For Each row As clsLanguageGridRow In MLProject.RootNodeControls.Nodes
            row.Nodes.SortRecursive(AddressOf clsLanguageGridRow.CompareSortKeys)
        Next
        MLProject.RootNodeControls.Expand()
        MLProject.TranslationStore.BulkUpdate = False
        ' Bulk update is distabled again within SaveLanguageSelection()
        tgvControls.ResumeRenumbering()

        MLProject.ProjectInfo.SaveProperties()

        RestoreControlsExpandStatus(MLProject)
        MLProject.RootNodeControls.Expand()

        If Not MLProject.WPFProject AndAlso AddInSettings.CacheAdditionalInformation Then
            CacheControlsScanResults(MLProject)
        End If

        XamlParser.PostScan()

    End Sub

    Private Sub CacheControlsScanResults(ByVal MLProject As clsProject, ByVal Nodes As TreeGridNodeCollection, ByVal ItemLevel As Integer)
        For Each row As clsLanguageGridRow In Nodes
            Dim nt As enumNodeType = row.NodeType
            If nt <> enumNodeType.ntProject Then

                Dim cni As ControlsNodeInfo = TryCast(row.AssociatedObject, ControlsNodeInfo)
                If cni IsNot Nothing Then
                    If AddInSettings.CacheAdditionalInformation Then
                        cni.ControlsScanID = MLProject.NextControlsScanID
                        MLProject.ControlsScanResults.AddControlsScanResultsRow(cni.ControlsScanID, row.ComponentName, row.FullName, cni.SimpleName, "",
                            cni.ProgID, row.OriginalText, row.SortKey, nt, row.IsExpanded, ItemLevel, cni.ArrayIndexOrCount, cni.CompilerName)
                    End If
                End If
            End If
            CacheControlsScanResults(MLProject, row.Nodes, ItemLevel + 1)
        Next
    End Sub

    Private Sub CacheControlsScanResults(ByVal MLProject As clsProject)
        If AddInSettings.CacheAdditionalInformation Then
            Try
                MLProject.ClearControlsScanResults()
                CacheControlsScanResults(MLProject, MLProject.RootNodeControls.Nodes, 0)
                MLProject.SaveControlsScanResults()
            Catch ex As Exception
                ShowErrorAndCleanUp(ex, "Unhandled error", True) ' EnableProjectSelection
            End Try
        End If
    End Sub


    Private Sub StoreControlsExpandStatus(ByVal MLProject As clsProject, ByVal Nodes As TreeGridNodeCollection)
        If AddInSettings.CacheAdditionalInformation Then
            For Each row As clsLanguageGridRow In Nodes
                Dim nt As enumNodeType = row.NodeType

                If nt <> enumNodeType.ntProject Then
                    If row.Nodes.Count > 0 Then
                        Dim cni As ControlsNodeInfo = TryCast(row.AssociatedObject, ControlsNodeInfo)
                        If cni IsNot Nothing Then
                            If cni.ControlsScanID <> -1 Then
                                Dim crs As ControlsScanResultsCache.ControlsScanResultsRow = MLProject.GetControlsScanResults.FindByControlsScanID(cni.ControlsScanID)
                                If crs IsNot Nothing Then
                                    crs.Expanded = row.IsExpanded
                                End If

                            End If
                        End If
                    End If
                End If
                StoreControlsExpandStatus(MLProject, row.Nodes)
            Next
        End If
    End Sub

    Private Sub StoreControlsExpandStatus(ByVal MLProject As clsProject)
        Try
            If MLProject IsNot Nothing AndAlso MLProject.RootNodeControls IsNot Nothing Then
                StoreControlsExpandStatus(MLProject, MLProject.RootNodeControls.Nodes)

                MLProject.SaveControlsScanResults()
            End If
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True) ' EnableProjectSelection
        End Try
    End Sub

    Private Sub RestoreControlsExpandStatus(ByVal MLProject As clsProject)
        Try
            Dim crDataTable As ControlsScanResultsCache.ControlsScanResultsDataTable

            crDataTable = MLProject.GetControlsScanResults()


            MLProject.RootNodeControls.Expand()
            For Each lgr As clsLanguageGridRow In MLProject.RootNodeControls.Nodes
                Dim crArray As ControlsScanResultsCache.ControlsScanResultsRow() = crDataTable.Select("Component = '" & Replace(lgr.ComponentName, "'", "''") & "' AND NodeType = " & 0) ' ntProject
                If crArray.Length = 1 Then
                    If crArray(0).Expanded Then
                        lgr.Expand()
                    Else
                        lgr.Collapse()
                    End If
                End If
            Next
        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True) ' EnableProjectSelection
        End Try
    End Sub

#End Region


End Class
