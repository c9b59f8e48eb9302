' Keeps the project's localization caches and named-resource bookkeeping in step with the Visual
' Studio project. Source, controls and HTML scan results each live in a typed DataSet. That
' DataSet is loaded lazily from an XML file in the data directory on the first Get, cached in a
' field, and written back only by the matching Save. The source and controls sets also track their
' highest row ID, so Next…ScanID can hand out fresh IDs. CreateNamespaceResourceMap builds the
' namespace-to-resource-string map from the project's resx files (and, for Windows Store apps, a
' resw file); the named-resource methods then add to that map, record properties in the project
' info and keep the grid nodes under mRootNodeResources in sync. For WPF projects,
' InitialiseFormsAndControls writes the root namespace into the language extension module when
' that module has just been added.
Option Strict Off
Option Explicit On

Imports EnvDTE80
Imports EnvDTE
Imports System.IO
Imports System.Resources
Imports System.Collections.Generic
Imports System.ComponentModel.Design
Imports System.Text.RegularExpressions
Imports System.Xml
Imports Microsoft.Data.ConnectionUI
Imports System.Data
Imports System.Text
Imports Microsoft.Data.ConnectionUI.Dialog
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Wintellect.PowerCollections

Partial Friend Class clsProject
	Implements System.ComponentModel.IEditableObject
	Implements System.ComponentModel.INotifyPropertyChanged
	Implements IDisposable


	''' <summary>
	''' Folder, relative to mBaseDirectory, in which SimilarStuffLocalizerResources creates a resx
	''' file for a class that has no grid node yet.
	''' </summary>
	Private mAspNetCoreResourceDirectory As String
	''' <summary>
	''' Highest SourceScanID loaded or handed out. It is set from the table's maximum on first load,
	''' reset to 0 on clear and incremented by NextSourceScanID.
	''' </summary>
	Private mSourceResultsMaxID As Integer
	''' <summary>
	''' Highest ControlsScanID loaded or handed out, kept the same way as the source counter but for
	''' the controls cache.
	''' </summary>
	Private mControlsResultsMaxID As Integer
	''' <summary>
	''' HTML scan DataSet, Nothing until GetHtmlScanResults first runs; unlike the other two caches
	''' it has no ID counter.
	''' </summary>
	Private mHtmlResultsSet As HtmlScanResultsCache
	Private mResXUtil As clsResXUtil
	''' <summary>
	''' Passed to both ResXResourceReader instances below so typed entries in the resource files can
	''' be resolved while reading.
	''' </summary>
	Private mTypeResolver As ITypeResolutionService
	Private mFacs As clsFormsAndControls
	''' <summary>
	''' Root of the resources grid. Its direct children are per-file component nodes, which the
	''' named and localizer resource methods find or create, matched on relative path or on
	''' ClassName.
	''' </summary>
	Private mRootNodeResources As clsLanguageGridRow
	''' <summary>
	''' Outer key is a resource namespace prefix, or ":strings" for the Windows Store resw file;
	''' inner key is the resource name. CreateNamespaceResourceMap rebuilds it from scratch, so it
	''' is Nothing before that runs.
	''' </summary>
	Private mNSResMap As Dictionary(Of String, Dictionary(Of String, clsResourceString))
	''' <summary>
	''' State for the single named-resource file: its internal name, the namespace used to qualify
	''' names, the using value that enables the short form, and the short prefix itself.
	''' ReinitResourcePrefix resets the namespace.
	''' </summary>
	Private mFileForNamedResources, mNamespaceForNamedResources, mUsingForNamedResources, mPrefixForNamedResources As String

    ''' <summary>
    ''' Writes a RootNamespace field holding the project's root namespace into the WPF language
    ''' extension module. It replaces an existing RootNamespace variable or, if there is none, adds
    ''' one inside the LangExtension class; it returns early for non-WPF projects or when the module
    ''' isn't in the project.
    ''' </summary>
    Public Sub GenRootNamespaceInLangExtensionModule()
        ' The hide marker is appended only when a new line is inserted, not when an existing
        ' declaration is replaced; C++ gets a marker here but no template below.
        Dim CommentString As String = String.Empty

        Select Case mProgrammingLanguage
            Case enumProgrammingLanguage.clVisualBasic
                CommentString = " '" & mMlHideString
            Case enumProgrammingLanguage.clCSharp
                CommentString = " //" & mMlHideString
            Case enumProgrammingLanguage.clCpp
                CommentString = " //" & mMlHideString
        End Select

        Dim LangExtensionFileTemplate As String = Nothing

        If Not mWPFProject Then Return

        Select Case mProgrammingLanguage
            Case enumProgrammingLanguage.clVisualBasic
                LangExtensionFileTemplate = AddInSettings.VBLangExtensionTemplate
            Case enumProgrammingLanguage.clCSharp
                LangExtensionFileTemplate = AddInSettings.CSLangExtensionTemplate
        End Select

        ' Only the file name of the configured template is used; the project item is then found by
        ' that name anywhere in the project tree.
        Dim LangExtensionFileName As String = System.IO.Path.GetFileName(LangExtensionFileTemplate)


        Dim LangExtensionPit As EnvDTE.ProjectItem = GetPit(LangExtensionFileName)
        If LangExtensionPit Is Nothing Then Return

        ' The item is checked out before the text view opens it for editing.
        CheckOutProjectItem(LangExtensionPit)


        Dim SearchForCodeElement As EnvDTE.CodeElement = Nothing
        Dim InsertBeforeCodeElement As EnvDTE.CodeElement = Nothing
        Dim InsertionPoint As EnvDTE.EditPoint = Nothing

        Using pers As TextViewWrapper = New TextViewWrapper(LangExtensionPit, False)
            If LangExtensionPit.FileCodeModel Is Nothing Then
                clsMessage.ShowMessage(String.Format(ml_string(1044, "Can't access code model for {0}. Sometimes this means that the Build Action for the project item is not set to Compile."), LangExtensionFileName),
                            MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
            Else
                ' With no root namespace nothing is written, but the file is still passed to
                ' SaveConditional at the end.
                Dim rns As String = Me.RootNamespace
                If Not rns Is Nothing Then

                    Dim SetRoot As String
                    Select Case Me.mProgrammingLanguage
                        Case enumProgrammingLanguage.clVisualBasic
                            SetRoot = "Private Shared RootNamespace As String = """ & rns & """"
                        Case enumProgrammingLanguage.clCSharp
                            SetRoot = "private static string RootNamespace = """ & rns & """ ;"
                        Case Else
                            SetRoot = ""
                    End Select

                    SetRoot = SetRoot

                    ' Looks for a non-shared variable named RootNamespace, scanning into classes,
                    ' so a declaration written by an earlier run is overwritten rather than
                    ' duplicated.
                    SearchForCodeElement = RecursiveFindCodeElement("RootNamespace", EnvDTE.vsCMElement.vsCMElementVariable,
                                    LangExtensionPit.FileCodeModel.CodeElements, enumShared.IsNotShared, enumScanClasses.Yes, False, 0)

                    If SearchForCodeElement IsNot Nothing Then
                        ' The whole declaration span, start point to end point, is replaced by the
                        ' new text, so a changed root namespace updates the existing literal in
                        ' place.
                        InsertionPoint = SearchForCodeElement.StartPoint.CreateEditPoint
                        '**** CHANGE SETTING DO NOT REMOVE LINES
                        pers.ReplaceText(InsertionPoint, SearchForCodeElement.EndPoint, SetRoot, 0)
                    Else
                        ' Fallback anchor is the LangExtension class itself; the new field goes
                        ' inside it, at its closing line.
                        InsertBeforeCodeElement = RecursiveFindCodeElement("LangExtension", vsCMElement.vsCMElementClass, LangExtensionPit.FileCodeModel.CodeElements, enumShared.IsNotShared, enumScanClasses.Yes, False, 0)
                        If InsertBeforeCodeElement Is Nothing Then
                            clsMessage.ShowMessage(String.Format("Failed to find position in ""{0}"" at which to insert the RootNamespace name.", LangExtensionFileName),
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                        Else
                            InsertionPoint = InsertBeforeCodeElement.EndPoint.CreateEditPoint
                            ' Moving to the start of the class's last line lets the regex read
                            ' that line's indentation. For example, a closing line indented 4
                            ' spaces gives a 6-space indent for the new field.
                            InsertionPoint.StartOfLine()
                            Dim r As Regex = New Regex("^\s*")
                            Dim sTheLine As String = InsertionPoint.GetText(InsertionPoint.LineLength)

                            Dim sSpaces As String = r.Match(sTheLine).Value() + "  "

                            pers.InsertLine(InsertionPoint, sSpaces + SetRoot + CommentString)
                        End If
                    End If
                End If
            End If
            ' Runs whether or not the code model was available or an edit was made;
            ' SaveConditional decides whether anything is saved.
            pers.SaveConditional()
        End Using

    End Sub

    ''' <summary>
    ''' Regenerates the supported-cultures list, first in the language selection code and then in
    ''' the ml_string module.
    ''' </summary>
    Public Sub GenerateSupportedCulturesList()
        GenSupportedCulturesListInLangSelect()

        GenSupportedCulturesListInMlStringModule()
    End Sub

#Region "Source scan results maintenance"
    ' Determine if cached source scan results are available
    Public Function SourceScanResultsAvailable() As Boolean
        ' Only checks that the cache file exists; it neither loads nor reads it.
        Return File.Exists(mDataDirectory & "\" & "ml_temp_SourceScan.xml")
    End Function

    Public Function GetSourceScanResults() As SourceScanResultsCache.SourceScanResultsDataTable
        ' Create new dataset and table, load the data from file if it exists
        Dim dt As SourceScanResultsCache.SourceScanResultsDataTable = Nothing
        Dim filename As String

        ' The first call creates the set and reads the file. Later calls return the cached table
        ' without re-reading, so changes made to the file after that are not seen.
        If mSourceResultsSet Is Nothing Then
            mSourceResultsSet = New SourceScanResultsCache
            dt = mSourceResultsSet.SourceScanResults
            filename = mDataDirectory & "\" & "ml_temp_SourceScan.xml"
            If System.IO.File.Exists(filename) Then
                Try
                    ' ReadXml fills the same table object captured in dt above; a
                    ' ConstraintException is handed to FixConstraintsInSourceResults instead of
                    ' propagating.
                    mSourceResultsSet.ReadXml(filename)
                Catch e1 As System.Data.ConstraintException
                    FixConstraintsInSourceResults()
                End Try
            End If
            ' Seeds the ID counter from the loaded rows. With IDs 3 and 7 present,
            ' mSourceResultsMaxID becomes 7 and NextSourceScanID returns 8; an empty table starts
            ' at 0, so the first ID is 1.
            If dt.Count = 0 Then
                mSourceResultsMaxID = 0
            Else
                mSourceResultsMaxID = CInt(dt.Compute("Max(SourceScanID)", String.Empty))
            End If
        Else
            dt = mSourceResultsSet.SourceScanResults
        End If

        Return dt
    End Function

    Public Function FindBySourceScanID(ByVal SourceScanID As Integer) As SourceScanResultsCache.SourceScanResultsRow
        ' Needs GetSourceScanResults to have created mSourceResultsSet already; the typed Find
        ' returns Nothing when no row has that ID.
        Return mSourceResultsSet.SourceScanResults.FindBySourceScanID(SourceScanID)
    End Function

    Public Function ClearSourceScanResults() As SourceScanResultsCache.SourceScanResultsDataTable
        Dim dt As SourceScanResultsCache.SourceScanResultsDataTable

        ' Loading first guarantees the set exists. The clear stays in memory until
        ' SaveSourceScanResults runs, and the reset counter makes new IDs start again at 1.
        dt = GetSourceScanResults()
        dt.Clear()
        mSourceResultsMaxID = 0
        Return dt
    End Function

    Public Sub SaveSourceScanResults()
        ' Does nothing if the results were never loaded, so the file is written only from a set
        ' that has been created in memory.
        If mSourceResultsSet IsNot Nothing Then
            System.IO.Directory.CreateDirectory(Me.mDataDirectory)
            Dim filename As String = mDataDirectory & "\" & "ml_temp_SourceScan.xml"

            ' The file is checked out and its read-only flag cleared before WriteXml replaces it
            ' with the whole dataset.
            CheckOutFile(filename)

            RemoveReadOnlyIfFileExists(filename)
            mSourceResultsSet.WriteXml(filename)
        End If
    End Sub

    ''' <summary>
    ''' Increments before returning, so each call yields an ID above every one loaded or issued
    ''' since the last clear.
    ''' </summary>
    Public Function NextSourceScanID() As Integer
        Me.mSourceResultsMaxID += 1
        Return mSourceResultsMaxID
    End Function
#End Region

#Region "Controls scan results maintenance"
    ' Determine if cached controls scan results are available
    Public Function ControlsScanResultsAvailable() As Boolean
        ' WPF and web projects never report cached controls results, even when the file exists.
        If mWPFProject Then
            Return False
        ElseIf mWebProject Then
            Return False
        Else
            Return (System.IO.File.Exists(mDataDirectory & "\" & "ml_temp_ControlsScan.xml"))
        End If

    End Function

    Public Function GetControlsScanResults() As ControlsScanResultsCache.ControlsScanResultsDataTable
        ' Create new dataset and table, load the data from file if it exists.
        Dim dt As ControlsScanResultsCache.ControlsScanResultsDataTable
        Dim filename As String

        ' The same lazy load as the source cache: the first call reads the file, and later calls
        ' reuse the cached set.
        If mControlsResultsSet Is Nothing Then
            mControlsResultsSet = New ControlsScanResultsCache
            dt = mControlsResultsSet.ControlsScanResults
            filename = mDataDirectory & "\" & "ml_temp_ControlsScan.xml"

            If System.IO.File.Exists(filename) Then
                Try
                    mControlsResultsSet.ReadXml(filename)
                Catch e1 As System.Data.ConstraintException
                    FixConstraintsInControlsResults()
                End Try
            End If

            If dt.Count = 0 Then
                mControlsResultsMaxID = 0
            Else
                ' Same seeding as the source cache: the highest ControlsScanID, or 0 for an empty
                ' table.
                mControlsResultsMaxID = CInt(dt.Compute("Max(ControlsScanID)", String.Empty))
            End If
        Else
            dt = mControlsResultsSet.ControlsScanResults
        End If

        Return dt
    End Function

    Public Function FindByControlsScanID(ByVal ControlsScanID As Integer) As ControlsScanResultsCache.ControlsScanResultsRow
        ' Needs mControlsResultsSet to be loaded already by GetControlsScanResults.
        Return mControlsResultsSet.ControlsScanResults.FindByControlsScanID(ControlsScanID)
    End Function

    Public Function ClearControlsScanResults() As ControlsScanResultsCache.ControlsScanResultsDataTable
        Dim dt As ControlsScanResultsCache.ControlsScanResultsDataTable

        dt = GetControlsScanResults()
        ' Clears only the ControlsScanResults table; the SelectedComponents table in the same set
        ' is left as it was.
        dt.Clear()
        mControlsResultsMaxID = 0
        Return dt
    End Function

    Public Sub SaveControlsScanResults()
        If mControlsResultsSet IsNot Nothing Then
            System.IO.Directory.CreateDirectory(mDataDirectory)
            Dim filename As String = mDataDirectory & "\" & "ml_temp_ControlsScan.xml"

            CheckOutFile(filename)

            RemoveReadOnlyIfFileExists(filename)
            mControlsResultsSet.WriteXml(filename)
        End If
    End Sub

    ''' <summary>
    ''' Like NextSourceScanID, it pre-increments, so IDs continue from the highest one loaded.
    ''' </summary>
    Public Function NextControlsScanID() As Integer
        Me.mControlsResultsMaxID += 1
        Return mControlsResultsMaxID
    End Function
#End Region

#Region "Save/restore selected form/control state"
    ''' <summary>
    ''' Saves each form/control's Selected flag into the SelectedComponents table of the controls
    ''' cache, but only when additional information caching is enabled.
    ''' </summary>
    Public Sub SaveSelectedComponents()
        If AddInSettings.CacheAdditionalInformation Then
            ' Called for its side effect of loading mControlsResultsSet, which owns the
            ' SelectedComponents table.
            GetControlsScanResults()

            Dim dt As ControlsScanResultsCache.SelectedComponentsDataTable
            dt = mControlsResultsSet.SelectedComponents
            ' The table is rebuilt from scratch, so components that no longer exist drop out of
            ' it.
            dt.Clear()

            For Each fac As clsFormOrControl In mFacs
                ' When two entries share an InternalName, only the first one's state is stored.
                If dt.FindByComponent(fac.InternalName) Is Nothing Then
                    dt.AddSelectedComponentsRow(fac.InternalName, fac.Selected)
                End If
            Next

            ' Writes the whole controls dataset, including any unsaved scan-result changes, not
            ' just the selection table.
            SaveControlsScanResults()
        End If
    End Sub

    ''' <summary>
    ''' Reverse of SaveSelectedComponents: components that have a stored row get its IsSelected
    ''' value, and the rest keep their current Selected state.
    ''' </summary>
    Public Sub RestoreSelectedComponents()
        If AddInSettings.CacheAdditionalInformation Then
            GetControlsScanResults()

            Dim dt As ControlsScanResultsCache.SelectedComponentsDataTable
            dt = mControlsResultsSet.SelectedComponents

            For Each fac As clsFormOrControl In mFacs
                Dim row As ControlsScanResultsCache.SelectedComponentsRow
                row = dt.FindByComponent(fac.InternalName)
                If row IsNot Nothing Then
                    fac.Selected = row.IsSelected
                End If
            Next
        End If
    End Sub
#End Region

#Region "Html scan results maintenance"
    ''' <summary>
    ''' Same lazy load as the other caches, but there is no ID counter to seed; a
    ''' ConstraintException on read goes to FixConstraintsInHtmlResults.
    ''' </summary>
    Public Function GetHtmlScanResults() As HtmlScanResultsCache.HtmlScanResultsDataTable
        If mHtmlResultsSet Is Nothing Then
            mHtmlResultsSet = New HtmlScanResultsCache
            Dim filename As String = mDataDirectory & "\" & "ml_temp_HtmlScan.xml"
            If System.IO.File.Exists(filename) Then
                Try
                    mHtmlResultsSet.ReadXml(filename)
                Catch e1 As System.Data.ConstraintException
                    FixConstraintsInHtmlResults()
                End Try
            End If
        End If
        Return mHtmlResultsSet.HtmlScanResults
    End Function

    Public Function ClearHtmlScanResults() As HtmlScanResultsCache.HtmlScanResultsDataTable
        Dim dt As HtmlScanResultsCache.HtmlScanResultsDataTable

        dt = GetHtmlScanResults()
        ' In memory only; the file changes when SaveHtmlScanResults is called.
        dt.Clear()
        Return dt
    End Function

    Public Sub SaveHtmlScanResults()
        If mHtmlResultsSet IsNot Nothing Then
            System.IO.Directory.CreateDirectory(mDataDirectory)
            Dim filename As String = mDataDirectory & "\" & "ml_temp_HtmlScan.xml"

            CheckOutFile(filename)

            RemoveReadOnlyIfFileExists(filename)
            mHtmlResultsSet.WriteXml(filename)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Switches the original language to the culture in mLanguages whose IETF tag matches. If
    ''' nothing matches, nothing changes.
    ''' </summary>
    Public Sub ChangeOriginalLanguage(ByVal NewOriginalIetfTag As String)
        For Each ci As MyCultureInfo In mLanguages
            If ci.IetfTag = NewOriginalIetfTag Then
                If mRcUtil.RcFiles IsNot Nothing Then
                    ' RC files are updated while mOriginalCulture still holds the old culture, so
                    ' this must run before the fields below are replaced.
                    mRcUtil.ChangeOriginalLanguage(mOriginalCulture, ci)
                End If

                ' The tag is stored under OriginalLanguageIetfTag and the OriginalLanguage
                ' attribute is removed, so the project info keeps only one form.
                mProjectInfo.SetStringAttribute("OriginalLanguageIetfTag", NewOriginalIetfTag)
                mProjectInfo.RemoveAttribute("OriginalLanguage")
                mOriginalCulture = ci
                mOriginalCultureInfo = ci.CultureInfo
                mOriginalIetfTag = ci.IetfTag
                ' Stops at the first match, so a tag that appears twice in mLanguages is applied
                ' once.
                Exit For
            End If
        Next
    End Sub

    Public Function GetPit(ByVal FileName As String) As EnvDTE.ProjectItem
        Dim pit As EnvDTE.ProjectItem

        ' The search covers nested project items, not just the top level; callers such as
        ' GenRootNamespaceInLangExtensionModule handle a Nothing result.
        pit = GetPitRecursive(mProj.ProjectItems, FileName)

        Return pit
    End Function

    Public Function GetApplicationDefinitionPit() As EnvDTE.ProjectItem
        Dim pit As EnvDTE.ProjectItem
        pit = GetApplicationDefinitionPitRecursive(mProj.ProjectItems)
        Return pit
    End Function

    ''' <summary>
    ''' Resets the forms-and-controls collection and the named-resource file, removes ignored
    ''' modules and, for WPF projects, makes sure the language extension module exists.
    ''' </summary>
    Public Function InitialiseFormsAndControls() As clsFormsAndControls
        mFacs.Reinitialise()
        GetFileForNamedResources()
        CleanUpIgnoredModules()
        If mWPFProject Then
            Dim added As Boolean = False
            ' The added flag tells whether the module was just added; the root namespace and the
            ' condition are written only in that case.
            AddLangExtensionModule(added)
            If added Then
                GenRootNamespaceInLangExtensionModule()
                UpdateConditionInLangExtension(Me)
            End If
        End If
        Return mFacs
    End Function

    Public Sub ReinitResourcePrefix(ByVal Pit As EnvDTE.ProjectItem)
        ' Resets the namespace that PrefixNamespaceForNamedResources prepends, taking it from the
        ' given item's resource prefix.
        mNamespaceForNamedResources = GetResourcePrefix(Pit)
    End Sub

    Public Sub CheckPreviousTextComment(ByVal StringID As Integer)
        modTranslationStoreUtil.CheckPreviousTextComment(mTranslationStore, StringID)
    End Sub

    ''' <summary>
    ''' Rebuilds mNSResMap from scratch from the global resource files and then, for Windows Store
    ''' apps only, from Strings\&lt;original tag&gt;\Resources.resw.
    ''' </summary>
    Public Sub CreateNamespaceResourceMap()
        mNSResMap = New Dictionary(Of String, Dictionary(Of String, clsResourceString))

        For Each fac As clsFormOrControl In mFacs.GlobalResources
            Try
                Dim pit As EnvDTE.ProjectItem = fac.MainPit

                Dim cust As String = Nothing
                Try
                    ' Reading CustomTool can throw for items without that property; the exception
                    ' is treated as no custom tool.
                    cust = pit.Properties.Item("CustomTool").Value
                Catch exCust As Exception
                    cust = Nothing
                End Try

                ' Only files with a custom tool are read, except in web projects, where every
                ' global resource file is included.
                If HasContent(cust) OrElse mWebProject Then
                    Dim resname As String = GetResourcePrefix(pit)
                    Dim rf As New clsResourceFile(pit.Name, resname)

                    Dim currentres As Dictionary(Of String, clsResourceString)
                    ' Files that share a resource prefix merge into one inner dictionary.
                    If mNSResMap.ContainsKey(resname) Then
                        currentres = mNSResMap(resname)
                    Else
                        currentres = New Dictionary(Of String, clsResourceString)
                        mNSResMap.Add(resname, currentres)
                    End If

                    Dim filename As String = pit.FileNames(0)

                    Log("Reading string resources from namespace {0} in file {1}", {resname, filename})
                    Using resx As ResXResourceReader = New ResXResourceReader(filename, mTypeResolver)
                        If resx IsNot Nothing Then
                            resx.BasePath = System.IO.Path.GetDirectoryName(filename)
                            Try
                                ' Only string-valued entries are kept. On a duplicate key the
                                ' first value stays and the duplicate is logged; an exception
                                ' during the read is logged, and the entries read so far are kept.
                                For Each e As DictionaryEntry In resx
                                    If TypeOf e.Value Is String Then
                                        If currentres.ContainsKey(e.Key) Then
                                            Log("Duplicate resource name {0} detected in namespace {1} in file {2}", {e.Key, resname, filename})
                                        Else
                                            currentres.Add(e.Key, New clsResourceString(rf, e.Key, e.Value.ToString()))
                                        End If
                                    End If
                                Next
                            Catch ex As Exception
                                Log("Exception reading resource file {0} {1}", {ex.GetType().ToString(), ex.Message})
                            End Try
                        End If
                    End Using

                    Dim f As clsFile = mFacs.Files.FindByProjectItem(pit)
                    If f IsNot Nothing Then
                        ' Properties recorded in the project info for this file but absent from
                        ' the resx are added with their original-language translation, when one
                        ' exists.
                        For Each prop In mProjectInfo.PropertiesForComponent(f.InternalName)
                            If currentres.ContainsKey(prop.ResourceName) = False Then
                                Dim t As ITranslation = mTranslationStore.TranslationForIDAndLang(prop.StringID, mOriginalIetfTag)
                                If t IsNot Nothing Then
                                    currentres.Add(prop.ResourceName, New clsResourceString(rf, prop.ResourceName, t.Text))
                                End If
                            End If
                        Next
                    End If
                End If
            Catch ex As Exception
                ' A failure on one file is logged and the loop moves on to the next one; the map
                ' keeps whatever was already added.
                Log("Exception in CreateNamespaceResourceMap() {0} {1}", {ex.GetType().ToString(), ex.Message})
            End Try
        Next

        If Not mWindowsStoreApp Then Return

        ' Add any WinRT resources here too.
        Dim stringsFolderPit As EnvDTE.ProjectItem = Nothing
        Dim stringsCultureFolderPit As EnvDTE.ProjectItem = Nothing
        Dim stringsResxPit As EnvDTE.ProjectItem = Nothing

        ' Walks three levels, matching each name without regard to case along with the item Kind:
        ' a top-level Strings item, its child named after the original IETF tag, and within that
        ' the Resources.resw item.
        For Each pit As EnvDTE.ProjectItem In mProj.ProjectItems
            If pit.Kind = "{6BB5F8EF-4483-11D3-8BCF-00C04F8EC28C}" AndAlso String.Compare(pit.Name, "Strings", True) = 0 Then
                stringsFolderPit = pit
                Exit For
            End If
        Next
        If stringsFolderPit IsNot Nothing Then
            For Each pit As EnvDTE.ProjectItem In stringsFolderPit.ProjectItems
                If pit.Kind = "{6BB5F8EF-4483-11D3-8BCF-00C04F8EC28C}" AndAlso String.Compare(pit.Name, mOriginalIetfTag, True) = 0 Then
                    stringsCultureFolderPit = pit
                    Exit For
                End If
            Next
        End If

        If stringsCultureFolderPit IsNot Nothing Then
            For Each pit As EnvDTE.ProjectItem In stringsCultureFolderPit.ProjectItems
                If pit.Kind = "{6BB5F8EE-4483-11D3-8BCF-00C04F8EC28C}" AndAlso String.Compare(pit.Name, "Resources.resw", True) = 0 Then
                    stringsResxPit = pit
                    Exit For
                End If
            Next
        End If

        If stringsResxPit IsNot Nothing Then
            Dim stringscurrentres As Dictionary(Of String, clsResourceString) = New Dictionary(Of String, clsResourceString)
            ' Resw entries are stored under the fixed key ":strings", apart from the namespace
            ' keys above.
            mNSResMap.Add(":strings", stringscurrentres)
            Dim stringsrf As New clsResourceFile(stringsResxPit.Name, ":strings")

            Dim stringsFilename As String = stringsResxPit.FileNames(0)

            Log("Reading string resources from {0}", {stringsFilename})

            ' The resw file is read with the same ResX reader and the same rules: strings only,
            ' and the first value wins on a duplicate key.
            Using resx As ResXResourceReader = New ResXResourceReader(stringsFilename, mTypeResolver)
                If resx IsNot Nothing Then
                    resx.BasePath = System.IO.Path.GetDirectoryName(stringsFilename)
                    Try
                        For Each e As DictionaryEntry In resx
                            If TypeOf e.Value Is String Then
                                If stringscurrentres.ContainsKey(e.Key) Then
                                    Log("Duplicate resource name {0} detected in namespace {1} in file {2}", {e.Key, ":strings", stringsFilename})
                                Else
                                    stringscurrentres.Add(e.Key, New clsResourceString(stringsrf, e.Key, e.Value.ToString()))
                                End If
                            End If
                        Next
                    Catch ex As Exception
                        Log("Exception reading resource file {0} {1}", {ex.GetType().ToString(), ex.Message})
                    End Try
                End If
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Qualifies a resource name. With no namespace the name comes back unchanged; with ShortPrefix
    ''' and a non-empty using value the short prefix is used; otherwise the full namespace is. For
    ''' example, namespace "App.Strings" and name "Hello" give "App.Strings.Hello". With no As
    ''' clause, the return type is Object.
    ''' </summary>
    Public Function PrefixNamespaceForNamedResources(ByVal ResourceName As String, Optional ByVal ShortPrefix As Boolean = False)

        If String.IsNullOrEmpty(mNamespaceForNamedResources) Then
            PrefixNamespaceForNamedResources = ResourceName
        ElseIf ShortPrefix AndAlso HasContent(mUsingForNamedResources) Then
            Return mPrefixForNamedResources & "." & ResourceName
        Else
            PrefixNamespaceForNamedResources = _
                mNamespaceForNamedResources & "." & ResourceName
        End If
    End Function

    ''' <summary>
    ''' Builds the code expression that fetches a named resource. Windows Store apps get an
    ''' ml.GetString call with dots turned into slashes, so "Page.Title" becomes
    ''' ml.GetString("Page/Title"); other projects get the short-prefix qualified name.
    ''' </summary>
    Public Function OuterTextForNamedResources(ByVal ResourceName As String)
        If mWindowsStoreApp Then
            ResourceName = ResourceName.Replace("."c, "/"c)
            Return String.Format("ml.GetString(""{0}"")", ResourceName)
        End If
        Return PrefixNamespaceForNamedResources(ResourceName, True)
    End Function

    ''' <summary>
    ''' Returns the resource name already tied to StringID in the named-resource file, or fabricates
    ''' one from the text, then registers it as renameable through CommonStuffNamedResources.
    ''' </summary>
    Public Function GetOrFabricateResourceName(ByVal StringID As Integer, ByVal Text As String)
        ' The file's base name, without its extension, is passed to FabricateUniqueResourceName.
        Dim s As String = Path.GetFileNameWithoutExtension(mFileForNamedResources)
        Dim Name As String = Nothing
        Dim PIs As ICollection(Of IControlProperty) = mProjectInfo.PropertiesForComponent(mFileForNamedResources)

        ' The first property with a matching StringID wins.
        For Each pi As IControlProperty In PIs
            If pi.StringID = StringID Then
                Name = pi.ResourceName
                Exit For
            End If
        Next

        If String.IsNullOrEmpty(Name) Then

            ' Getting the map also creates the named-resource file if it is missing, so the
            ' fabricator receives the current entries for that namespace.
            Dim NSResMap As Dictionary(Of String, clsResourceString) = GetOrCreateResMapForNamedResources()
            Name = FabricateUniqueResourceName(Text, PIs, s, NSResMap)
            Log("Resource name {0}", {Name})
        End If

        ' Runs for found and fabricated names alike, refreshing the map entry with the current
        ' text.
        CommonStuffNamedResources(StringID, Text, Name, True)
        Return Name
    End Function

    ''' <summary>
    ''' Puts one named resource into the map, the project info and the grid. The map entry is
    ''' replaced or added, the property is recorded against the existing StringID, languages with a
    ''' translation are marked dirty, and the grid node is found or created and then refreshed.
    ''' </summary>
    Public Sub CommonStuffNamedResources(ByVal StringID As Integer, ByVal Text As String, ByVal ResourceName As String, ByVal CanBeRenamed As Boolean)
        Dim ResMap As Dictionary(Of String, clsResourceString) = GetOrCreateResMapForNamedResources()
        Dim rf As New clsResourceFile(mFileForNamedResources, mNamespaceForNamedResources)

        ' Replacing rather than adding keeps the latest text and the current namespace without a
        ' duplicate-key exception.
        If ResMap.ContainsKey(ResourceName) Then
            ResMap(ResourceName) = New clsResourceString(rf, ResourceName, Text)
        Else
            ResMap.Add(ResourceName, New clsResourceString(rf, ResourceName, Text))
        End If

        Call modDbUtil.AddPropertyWithExistingStringId(Me, mFileForNamedResources, ResourceName, ResourceName, StringID)

        ' If there's no form/control for the named resource file it might need to be fabricated.
        Dim form As clsFormOrControl = mFacs.FindByInternalName(mFileForNamedResources)
        ' If the named-resource file has no form/control yet, it is created and looked up again.
        ' If it still can't be found, the method stops before touching the grid.
        If form Is Nothing Then
            mResXUtil.CreateNamedResourceFile()
            form = mFacs.FindByInternalName(FileForNamedResources)
        End If
        If form IsNot Nothing Then
            ' Each language holding a translation of this string ID is flagged dirty on the file.
            For Each tn As ITranslation In mTranslationStore.TranslationsForID(StringID)
                form.SetDirtyLanguage(tn.IetfTag)
            Next
        End If

        If form Is Nothing Then Return

        Dim fileParentNode As clsLanguageGridRow
        ' The file's component node is found by relative path under the resources root, and
        ' created if absent.
        fileParentNode = modNewGridsUtil.FindOrCreateComponentNodeInNodes(Me, mRootNodeResources.Nodes, form.RelativePath, form)

        Dim NodeForNamedResource As clsLanguageGridRow = modNewGridsUtil.FindNodeWithFullNameRecursive(fileParentNode.Nodes, ResourceName)
        If NodeForNamedResource Is Nothing Then
            NodeForNamedResource = New clsLanguageGridRow(enumNodeType.ntSimpleProperty, Me, ResourceName, FileForNamedResources, fileParentNode.File, Nothing)
            fileParentNode.Nodes.Add(NodeForNamedResource)
        End If

        NodeForNamedResource.OriginalText = Text ' We have an original text but it does not reflect any string we actually use in the current application.
        NodeForNamedResource.StringId = StringID
        NodeForNamedResource.IsHidden = False
        NodeForNamedResource.FullName = ResourceName
        ' Renameable names stay simple properties; any other name is marked as a required named
        ' resource.
        NodeForNamedResource.NodeType = If(CanBeRenamed, enumNodeType.ntSimpleProperty, enumNodeType.ntNamedResourceRequired)
        NodeForNamedResource.InvalidateRow()
    End Sub

    ''' <summary>
    ''' Localizer counterpart of CommonStuffNamedResources: Text serves as both the property name
    ''' and the resource name. A class with no grid node gets a new resx file, a project item, a
    ''' clsFile and an alphabetically placed node.
    ''' </summary>
    Public Sub SimilarStuffLocalizerResources(ByVal StringID As Integer, ByVal ClassName As String, ByVal Text As String)
        modDbUtil.AddPropertyWithExistingStringId(Me, ClassName, Text, Text, StringID)

        ' Only direct children of the resources root are searched, matched on ClassName.
        Dim FileNode As clsLanguageGridRow = mRootNodeResources.Nodes.OfType(Of clsLanguageGridRow).FirstOrDefault(Function(rn) rn.ClassName = ClassName)
        Dim Component As String

        If FileNode Is Nothing Then


            Dim CoreClassName As String = ClassName

            Dim dir As String = Path.Combine(mBaseDirectory, mAspNetCoreResourceDirectory)

            ' Assume that standard resource naming includes the root namespace at the start.
            Dim prefix As String = RootNamespace & "."
            ' Strips a leading root namespace, ignoring case, and then turns the remaining dots
            ' into folders. For example, root namespace "Web" and class "Web.Controllers.Home"
            ' give <dir>\Controllers\Home.resx.
            If CoreClassName.StartsWith(prefix, True, Globalization.CultureInfo.InvariantCulture) Then
                CoreClassName = CoreClassName.Substring(prefix.Length)
            End If

            Dim filename As String = Path.Combine(dir, CoreClassName) & ".resx"
            filename = Path.Combine(dir, CoreClassName.Replace("."c, "\"c)) & ".resx"

            ' Create the directory if needed
            IO.Directory.CreateDirectory(Path.GetDirectoryName(filename))

            ' The writer produces the resx file on disk before it is added to the project below.
            Using Writer As New Resources.ResXResourceWriter(filename)
                Writer.OpenIfEmpty()
                Writer.Generate()
                Writer.Close()
            End Using

            Dim ourPit As EnvDTE.ProjectItem = mResXUtil.AddResxFileToProject(mProj.ProjectItems, filename)

            Dim file As New clsFile(Me, ourPit)
            mFacs.Files.Add(file)

            Component = file.InternalName

            FileNode = New clsLanguageGridRow(enumNodeType.ntComponent, Me, Component, Component, file, Nothing)

            FileNode.ImageIndex = enumToolbarImages.tiClosedFolder
            FileNode.ClassName = ClassName

            ' Placed alphabetically among the existing file nodes, not appended at the end.
            modNewGridsUtil.InsertNodeAlphabetically(mRootNodeResources.Nodes, FileNode)
        End If

        ' Resource nodes are looked up by Text, since Text is also the resource name here.
        Dim NodeForLocalizerResource As clsLanguageGridRow = modNewGridsUtil.FindNodeWithFullNameRecursive(FileNode.Nodes, Text)

        If NodeForLocalizerResource Is Nothing Then
            NodeForLocalizerResource = New clsLanguageGridRow(enumNodeType.ntNamedResourceRequired, Me, Text, ClassName, FileNode.File, Nothing)
            FileNode.Nodes.Add(NodeForLocalizerResource)
        End If

        NodeForLocalizerResource.OriginalText = Text ' We have an original text but it does not reflect any string we actually use in the current application.
        NodeForLocalizerResource.StringId = StringID
        NodeForLocalizerResource.IsHidden = False
        NodeForLocalizerResource.FullName = Text
        ' Always set to a required named resource; unlike CommonStuffNamedResources, there is no
        ' renameable case.
        NodeForLocalizerResource.NodeType = enumNodeType.ntNamedResourceRequired
        NodeForLocalizerResource.InvalidateRow()
    End Sub

    ''' <summary>
    ''' Removes a localizer resource only when no grid node for that class still uses it. The
    ''' property is then dropped from the project info and saved, and the grid node, if present, is
    ''' removed.
    ''' </summary>
    Public Sub RemoveLocalizerResoourceIfNotUsed(ByVal ClassName As String, ByVal ResourceName As String)
        Dim NodesForClass As List(Of clsLanguageGridRow) = New List(Of clsLanguageGridRow)
        ' Find if old property was used elsewhere in the code.
        modNewGridsUtil.GetNodesForLocalizerResource(Me.RootNodeResources.Nodes, NodesForClass, ClassName, ResourceName)
        ' Any remaining use leaves the project info and the grid untouched.
        If NodesForClass.Count = 0 Then
            ' It isn't used anywhere.

            ' Remove the component.property setting from the project info
            mProjectInfo.RemoveSingleProperty(ClassName, ResourceName)
            mProjectInfo.SaveProperties()

            ' Remove the grid node (if it is already in the grid)
            Dim FileNode As clsLanguageGridRow = mRootNodeResources.Nodes.OfType(Of clsLanguageGridRow).FirstOrDefault(Function(rn) rn.ClassName = ClassName)
            If FileNode IsNot Nothing Then
                Dim NodeToRemove As clsLanguageGridRow = modNewGridsUtil.FindNodeWithFullNameRecursive(FileNode.Nodes, ResourceName)
                If NodeToRemove IsNot Nothing Then
                    FileNode.Nodes.Remove(NodeToRemove)
                    ' The deletion and the dirty original language are recorded only when a grid
                    ' node was actually removed.
                    DeletedAspCoreResources.Add(ClassName, ResourceName)
                    DirtyAspCoreLanguages.Add(ClassName, OriginalIetfTag)
                End If
            End If
        End If
    End Sub

    Public Function GetOrCreateResMapForNamedResources() As Dictionary(Of String, clsResourceString)
        Dim ResMap As Dictionary(Of String, clsResourceString) = Nothing
        ' Precondition: CreateNamespaceResourceMap must have run, otherwise mNSResMap is Nothing.
        ' The key is the namespace that creating the named-resource file sets, so a missing file is
        ' created first.
        If mFacs.FindByInternalName(mFileForNamedResources) Is Nothing Then mResXUtil.CreateNamedResourceFile()
        Dim Key As String = KeyForNamespaceForNamedResources

        ' The dictionary returned is the one stored in mNSResMap, so callers' additions land
        ' directly in the shared map.
        If mNSResMap.ContainsKey(Key) Then
            ResMap = mNSResMap(Key)
        Else
            ResMap = New Dictionary(Of String, clsResourceString)
            mNSResMap.Add(Key, ResMap)
        End If

        Return ResMap
    End Function

End Class
