' Shared state and helper routines for a Visual Studio add-in that manages translations of project
' strings: the module holds the environment handles, settings objects, three tree grids,
' translator status and colours that the rest of the add-in reads. The helpers test and change bit
' flags in enumNodeType values, log to a file and an output pane, check out and unprotect files,
' detect text encodings, and make backup copies. They also pick string IDs from a translation
' store by translation status, map statuses to colours, and build a Google translation client.
' Most helpers read the globals without a null check, so oDte, AddInSettings and the grid fields
' must be assigned first. Only LogFile and oOutputPane are tested before use.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.IO.File
Imports System.Text
Imports EnvDTE
Imports EnvDTE80
Imports System.Drawing
Imports System.Windows.Forms
Imports Google.Cloud.Translation.V2
Imports System.ComponentModel
Imports System.Reflection
Imports TreeGridViewVirtual


Module modGlobal
    ''' <summary>
    ''' Count limits for the unlicensed mode. In this module UnlicensedTotalTranslationLimit (100)
    ''' also sets the length of the log separator line and caps how many backup names
    ''' RenameFileToBackup tries.
    ''' </summary>
    Friend Const UnlicensedGlobalDatabaseLimit As Integer = 50
    Friend Const UnlicensedTotalTranslationLimit As Integer = 100

    Friend Const MicrosoftTranslatorAppID As String = "YOUR_MICROSOFT_TRANSLATOR_APP_ID"
    Friend Const MicrosoftTranslatorClientID As String = "YOUR_MICROSOFT_TRANSLATOR_CLIENT_ID"
    Friend Const MicrosoftTranslatorClientSecret As String = "YOUR_MICROSOFT_TRANSLATOR_CLIENT_SECRET"

    'Version string to be included in the logfile Start and End
    Friend VersionString As String

    ''' <summary>
    ''' Only the colour fields below are assigned in this module. The helpers read the rest
    ''' directly, so each one must be set before the code that uses it runs.
    ''' </summary>
    Friend controlToolWindow As ctlToolWindow
    Friend LogName As String
    ''' <summary>
    ''' Log, LogWithOutputPane and LogHorizontalLine write nothing at all while this is Nothing.
    ''' AddError writes to it without any test.
    ''' </summary>
    Friend LogFile As StreamWriter              ' for log file
    Friend oDte As DTE                          ' pointer to environment
    Friend oDte2 As DTE2                        ' pointer to environment
    Friend SolutionLevelTS As ITranslationStore       ' Translation store at solution level
    Friend AddInSettings As clsAddInSettings                      ' settings for add-in
    Friend GeneralSettings As GeneralOptions    ' shared options for Multi-Language
    Friend TranslationMemorySettings As TranslationMemoryOptions    ' shared options for Multi-Language for Translation Memory
    Friend WindowsFormsSettings As WindowsFormsOptions    ' shared options for Multi-Language for Windows Forms
    Friend WebProjectSettings As WebProjectOptions      ' shared options for Multi-Language for web projects
    Friend WindowsStoreSettings As WindowsStoreOptions      ' shared options for Multi-Language for Windows Store (universal) projects
    Friend WPFProjectSettings As WPFProjectOptions      ' shared options for Multi-Language for wpf projects
    Friend CppMfcSettings As CppMfcOptions      ' shared options for Multi-Language for mfc projects
    Friend SmartDeviceSettings As SmartDeviceOptions     ' shared options for Multi-Language 
    ''' <summary>
    ''' Echo target for the log methods and for MyTrace. Each of them tests it for Nothing before
    ''' writing.
    ''' </summary>
    Friend oOutputPane As OutputWindowPane                          ' instance of output window pane

    ''' <summary>
    ''' ArrayOfUsedStringIDs groups these projects by their translation store when it builds its
    ''' map.
    ''' </summary>
    Friend ActiveProjects As List(Of clsProject)        ' list of active projects selected by client code
    Friend ActiveLanguages As MyCultureInfoCollection         ' active languages selected by client code
    Friend SearchInfo As New clsSearchInfo
    Friend CopyInfo As typeCopyInfo ' Information about copy operation
    Friend MultiUseInfo As typeMultipleUsageInfo  'Information about multiple usage
    Friend gdb As IGlobalDatabase
    ''' <summary>
    ''' Folder that ExpandPathMacros substitutes for %MultiLangRoot% and that InsertPathMacros turns
    ''' back into the macro. Both pass it straight to ReplaceNoCase, so it must hold a value before
    ''' either is called.
    ''' </summary>
    Friend MultiLangRoot As String = Nothing
    Friend MultilangAppData As String = Nothing

    Friend spProgressGlobal As SmoothProgress
    ''' <summary>
    ''' ArrayOfUsedStringIDs scans these three grids for enabled rows, and GetTextEditorColours
    ''' recolours them.
    ''' </summary>
    Friend tgvControlsGlobal As TreeGridView
    Friend tgvSourceGlobal As TreeGridView
    Friend tgvResourcesGlobal As TreeGridView

    Friend gCommentCol As Integer
    ''' <summary>
    ''' Microsoft Translator status. It starts at mtCheckRequired,
    ''' MicrosoftTranslatorReallyAvailable requires mtAvailable, and OnlineTranslationStatusText
    ''' turns it into display text.
    ''' </summary>
    Friend MTStatus As enumMtStatus = enumMtStatus.mtCheckRequired
    Friend MTTokenProvider As AzureAuthToken = New AzureAuthToken()
    Friend MTIetfTags As String()
    ''' <summary>
    ''' Google service status, kept in the same enumeration. GoogleTranslatorReallyAvailable does
    ''' not read it.
    ''' </summary>
    Friend GTStatus As enumMtStatus = enumMtStatus.mtCheckRequired
    Friend GTLanguages As List(Of Google.Cloud.Translation.V2.Language)
    ''' <summary>
    ''' One parser instance of each kind, created with the module and shared by all callers.
    ''' </summary>
    Friend HtmlParser As clsHtmlParser = New clsHtmlParser
    Friend XamlParser As clsXamlParser = New clsXamlParser
    ''' <summary>
    ''' Working colours for the grids. They start at the same defaults that GetTextEditorColours
    ''' restores for UseDefaults and after a failure, and GetStatusColoursGrid hands out the plain
    ''' pair.
    ''' </summary>
    Friend PlainTextForeground As Color = SystemColors.WindowText
    Friend PlainTextBackground As Color = SystemColors.Window
    Friend SelectedTextForeground As Color = SystemColors.HighlightText
    Friend SelectedTextBackground As Color = SystemColors.Highlight
    Friend FallbackForeground As Color = Color.DarkGray 'Ok if defined as source code color
    Friend FallbackBackground As Color = SystemColors.Window  'Ok if defined as source code color
    Friend NotSelectedForeground As Color = Color.DimGray
    Friend NotSelectedBackground As Color = Color.Gainsboro
    ''' <summary>
    ''' The Type object for LocalizableAttribute, obtained once and kept for reflection checks.
    ''' </summary>
    Friend LocalizableAttributeType As Type = GetType(LocalizableAttribute)

    Friend GoogleInformationShown As Boolean = False
    Friend MLHideInformationShown As Boolean = False
    ''' <summary>
    ''' Characters that open a generic type argument list in a class name: '&lt;' as written in C#,
    ''' '(' as in VB's (Of T).
    ''' </summary>
    Friend CharactersInGenericClassName() As Char = New Char() {"<"c, "("c}


    'Check the basis node type
    Friend Function IsEnabled(NodeType As enumNodeType) As Boolean
        ' A node counts as enabled only when both the enabled bit and the can-be-translated bit
        ' are set. IsNotEnabled tests the enabled bit alone, so a non-translatable node with the
        ' enabled bit set is neither IsEnabled nor IsNotEnabled.
        Return (NodeType And enumNodeType.ntMaskEnabled) <> 0 AndAlso (NodeType And enumNodeType.ntMaskCanBeTranslated) <> 0
    End Function
    Friend Function IsNotEnabled(NodeType As enumNodeType) As Boolean
        Return (NodeType And enumNodeType.ntMaskEnabled) = 0
    End Function
    ''' <summary>
    ''' Returns a changed copy and leaves the argument alone. SetEnabled, by contrast, changes the
    ''' caller's variable through ByRef.
    ''' </summary>
    Friend Function Enabled(NodeType As enumNodeType) As enumNodeType
        Enabled = NodeType Or enumNodeType.ntMaskEnabled
    End Function
    Friend Sub SetEnabled(ByRef NodeType As enumNodeType)
        NodeType = NodeType Or enumNodeType.ntMaskEnabled
    End Sub
    Friend Sub ClearEnabled(ByRef NodeType As enumNodeType)
        ' And Not clears the enabled bit only; every other flag and the basic type bits keep their
        ' values.
        NodeType = NodeType And Not enumNodeType.ntMaskEnabled
    End Sub
    Friend Sub ModifyEnabled(ByRef NodeType As enumNodeType, NewValue As Boolean)
        If NewValue Then
            SetEnabled(NodeType)
        Else
            ClearEnabled(NodeType)
        End If
    End Sub

    Friend Function IsRequired(NodeType As enumNodeType) As Boolean
        ' Required needs all three bits: enabled, can be translated, and required.
        Return (NodeType And enumNodeType.ntMaskEnabled) <> 0 AndAlso (NodeType And enumNodeType.ntMaskCanBeTranslated) <> 0 AndAlso (NodeType And enumNodeType.ntMaskRequired) <> 0
    End Function
    Friend Function IsOptionalTranslation(NodeType As enumNodeType) As Boolean
        ' Optional means translatable without the required bit, whatever the enabled bit is.
        ' IsOptionalEnabledTranslation adds the enabled test.
        Return (NodeType And enumNodeType.ntMaskCanBeTranslated) <> 0 AndAlso (NodeType And enumNodeType.ntMaskRequired) = 0
    End Function
    Friend Function IsOptionalEnabledTranslation(NodeType As enumNodeType) As Boolean
        Return (NodeType And enumNodeType.ntMaskEnabled) <> 0 AndAlso (NodeType And enumNodeType.ntMaskCanBeTranslated) <> 0 AndAlso (NodeType And enumNodeType.ntMaskRequired) = 0
    End Function
    Friend Function IsTranslatable(NodeType As enumNodeType) As Boolean
        Return (NodeType And enumNodeType.ntMaskCanBeTranslated) <> 0
    End Function
    Friend Function IsNotTranslatable(NodeType As enumNodeType) As Boolean
        Return (NodeType And enumNodeType.ntMaskCanBeTranslated) = 0
    End Function
    Friend Function IsTranslatableDisabled(NodeType As enumNodeType) As Boolean
        ' The reverse of the enabled part of IsEnabled: translatable, but with the enabled bit
        ' clear.
        Return (NodeType And enumNodeType.ntMaskCanBeTranslated) <> 0 AndAlso (NodeType And enumNodeType.ntMaskEnabled) = 0
    End Function
    Friend Function IsSourceCode(NodeType As enumNodeType) As Boolean
        Return (NodeType And enumNodeType.ntMaskSource) <> 0
    End Function
    Friend Function IsSourceCodeInclRazor(NodeType As enumNodeType) As Boolean
        ' Razor code strings are recognised by their basic type rather than by the source mask
        ' bit. They therefore count as source code here but not in IsSourceCode.
        Return (NodeType And enumNodeType.ntMaskSource) <> 0 OrElse IsSameBasicType(NodeType, enumNodeType.ntRazorCodeStringEnabled)
    End Function
    Friend Function IsControls(NodeType As enumNodeType) As Boolean
        Return (NodeType And enumNodeType.ntMaskControls) <> 0
    End Function
    Friend Function IsAsp(NodeType As enumNodeType) As Boolean
        Return (NodeType And enumNodeType.ntMaskAsp) <> 0
    End Function
    Friend Function IsRazor(NodeType As enumNodeType) As Boolean
        Return (NodeType And enumNodeType.ntMaskRazor) <> 0
    End Function
    Friend Function IsRazorHtml(NodeType As enumNodeType) As Boolean
        ' Both Razor tests compare basic types only. The Disabled constant used here therefore
        ' also matches nodes whose extra flags differ, as long as those flags lie outside
        ' ntMaskBasicType.
        Return IsSameBasicType(NodeType, enumNodeType.ntRazorHtmlStringDisabled)
    End Function
    Friend Function IsRazorSourceCode(NodeType As enumNodeType) As Boolean
        Return IsSameBasicType(NodeType, enumNodeType.ntRazorCodeStringDisabled)
    End Function
    Friend Function IsAdditionalResources(NodeType As enumNodeType) As Boolean
        Return (NodeType And enumNodeType.ntMaskAdditionalResources) <> 0
    End Function
    Friend Function IsAttribute(NodeType As enumNodeType) As Boolean
        Return (NodeType And enumNodeType.ntMaskAttribute) <> 0
    End Function
    Friend Function IsDisplayAttribute(NodeType As enumNodeType) As Boolean
        Return (NodeType And enumNodeType.ntMaskDisplayAttribute) <> 0
    End Function
    Friend Sub SetDisplayAttribute(ByRef NodeType As enumNodeType)
        NodeType = NodeType Or enumNodeType.ntMaskDisplayAttribute
    End Sub
    Friend Function IsValidationAttribute(NodeType As enumNodeType) As Boolean
        Return (NodeType And enumNodeType.ntMaskValidationAttribute) <> 0
    End Function
    Friend Sub SetValidationAttribute(ByRef NodeType As enumNodeType)
        NodeType = NodeType Or enumNodeType.ntMaskValidationAttribute
    End Sub
    Friend Function IsAspScript(NodeType As enumNodeType) As Boolean
        Return (NodeType And enumNodeType.ntMaskAspScript) <> 0
    End Function
    Friend Function IsControlsTab(NodeType As enumNodeType) As Boolean
        ' Same bit test as IsControls; IsSourceTab likewise repeats the test in IsSourceCode.
        Return (NodeType And enumNodeType.ntMaskControls) <> 0
    End Function
    Friend Function IsSourceTab(NodeType As enumNodeType) As Boolean
        Return (NodeType And enumNodeType.ntMaskSource) <> 0
    End Function
    Friend Function IsNamedResource(NodeType As enumNodeType) As Boolean
        Return (NodeType And enumNodeType.ntMaskNamedResource) <> 0
    End Function
    Friend Sub SetNamedResource(ByRef NodeType As enumNodeType)
        NodeType = NodeType Or enumNodeType.ntMaskNamedResource
    End Sub
    Friend Sub ClearNamedResource(ByRef NodeType As enumNodeType)
        NodeType = NodeType And Not enumNodeType.ntMaskNamedResource
    End Sub
    Friend Function CanBeRenamed(NodeType As enumNodeType) As Boolean
        Return (NodeType And enumNodeType.ntMaskCanBeRenamed) <> 0
    End Function
    Friend Function CannotBeRenamed(NodeType As enumNodeType) As Boolean
        Return (NodeType And enumNodeType.ntMaskCanBeRenamed) = 0
    End Function
    Friend Function IsLocalizer(NodeType As enumNodeType) As Boolean
        Return (NodeType And enumNodeType.ntMaskLocalizer) <> 0
    End Function
    Friend Sub SetLocalizer(ByRef NodeType As enumNodeType)
        NodeType = NodeType Or enumNodeType.ntMaskLocalizer
    End Sub
    Friend Sub ClearLocalizer(ByRef NodeType As enumNodeType)
        NodeType = NodeType And Not enumNodeType.ntMaskLocalizer
    End Sub
    Friend Function IsLocalizerEnabled(NodeType As enumNodeType) As Boolean
        Return (NodeType And enumNodeType.ntMaskLocalizer) <> 0 AndAlso (NodeType And enumNodeType.ntMaskEnabled) <> 0
    End Function
    Friend Function IsNamedResourceEnabled(NodeType As enumNodeType) As Boolean
        ' Named-resource test that also requires the enabled and can-be-translated bits, the same
        ' rule as IsEnabled.
        Return (NodeType And enumNodeType.ntMaskNamedResource) <> 0 AndAlso (NodeType And enumNodeType.ntMaskEnabled) <> 0 AndAlso (NodeType And enumNodeType.ntMaskCanBeTranslated) <> 0
    End Function
    Friend Function IsNotNamedResource_IsEnabled(NodeType As enumNodeType) As Boolean
        ' Unlike IsEnabled, this ignores the can-be-translated bit.
        Return (NodeType And enumNodeType.ntMaskEnabled) <> 0 AndAlso (NodeType And enumNodeType.ntMaskNamedResource) = 0
    End Function
    Friend Function IsSameBasicType(NodeType As enumNodeType, CompareType As enumNodeType) As Boolean
        ' Both values are masked with ntMaskBasicType before they are compared, so flag bits
        ' outside that mask never change the result.
        Return (CInt(NodeType) And CInt(enumNodeType.ntMaskBasicType)) = (CInt(CompareType) And CInt(enumNodeType.ntMaskBasicType))
    End Function
    'Return self reference via the InheritedFlatNode through the Node property of the row
    Friend Function GetVirtualNode(dgv As System.Windows.Forms.DataGridView, RowIndex As Integer) As TreeGridNode
        ' Returns Nothing for any grid that is not a TreeGridView. Otherwise the node is looked up
        ' by its virtual row index, so RowIndex must be a row of that grid.
        Dim tgv As TreeGridView = TryCast(dgv, TreeGridView)
        GetVirtualNode = Nothing
        If tgv IsNot Nothing Then
            GetVirtualNode = tgv.GetNodeForVirtualIndex(RowIndex)
        End If
    End Function
    Friend Function ContainingProjectOrNothing(pit As ProjectItem) As Project
        ' Any exception thrown while reading ContainingProject from the automation object becomes
        ' Nothing, which InWebProject and ProjectKind treat as "no project".
        Try
            ContainingProjectOrNothing = pit.ContainingProject
        Catch ex As Exception
            ContainingProjectOrNothing = Nothing
        End Try
    End Function
    Friend Function InWebProject(pit As ProjectItem) As Boolean
        Dim prj As Project = ContainingProjectOrNothing(pit)
        If prj Is Nothing Then Return False
        Dim GuidString As String = GetProjectTypeGuids(prj)
        ' Counts as a web project when the GUID list from GetProjectTypeGuids contains either of
        ' these two GUIDs. Contains is case-sensitive, so the list must use the upper-case form
        ' written here.
        If GuidString.Contains("{E24C65DC-7377-472B-9ABA-BC803B73C61A}") OrElse GuidString.Contains("{349C5851-65DF-11DA-9384-00065B846F21}") Then
            Return True
        End If
        Return False
    End Function
    Friend Function ProjectKind(pit As ProjectItem) As String
        Dim prj As Project = ContainingProjectOrNothing(pit)
        If prj Is Nothing Then Return String.Empty
        ' Kind is upper-cased so callers can compare it with upper-case GUID strings. An item
        ' without a project gives an empty string.
        Return prj.Kind.ToUpper
    End Function
    Friend Function IsNullOrEmpty(s As String) As Boolean
        Return String.IsNullOrEmpty(s)
    End Function
    Friend Function HasContent(s As String) As Boolean
        Return Not String.IsNullOrEmpty(s)
    End Function
    Friend Function MatchesNoCase(s As String, t As String) As Boolean
        ' This is an instance call, so s must not be Nothing. A Nothing t simply gives False.
        Return s.Equals(t, StringComparison.InvariantCultureIgnoreCase)
    End Function
    Friend Function ReplaceNoCase(originalString As String, oldValue As String, newValue As String, comparisonType As StringComparison) As String
        Dim StartIndex As Integer = 0
        Do
            ' comparisonType controls case handling. Both macro helpers pass
            ' InvariantCultureIgnoreCase, so "%multilangroot%" is matched as well.
            StartIndex = originalString.IndexOf(oldValue, StartIndex, comparisonType)
            If StartIndex = -1 Then
                Exit Do
            End If
            originalString = originalString.Substring(0, StartIndex) & newValue & originalString.Substring(StartIndex + oldValue.Length)
            ' The next search starts after the inserted text, so a replacement that contains
            ' oldValue is not replaced again. Example: replacing "ab" with "xab" in "ab" gives
            ' "xab", then the search resumes at index 3 and finds nothing.
            StartIndex += newValue.Length
        Loop
        Return originalString
    End Function

    '''<summary> Insert project path macros into original string </summary>
    Friend Function ExpandPathMacros(originalString As String) As String
        ' Example: with MultiLangRoot "D:\ML", the text "%MultiLangRoot%\Glossary" becomes
        ' "D:\ML\Glossary".
        Return ReplaceNoCase(originalString, "%MultiLangRoot%", MultiLangRoot, StringComparison.InvariantCultureIgnoreCase)
    End Function

    Friend Function InsertPathMacros(originalString As String) As String
        ' Every occurrence of the root folder, in any letter case, becomes the macro. Passing the
        ' result to ExpandPathMacros gives the path back with the current root.
        Return ReplaceNoCase(originalString, MultiLangRoot, "%MultiLangRoot%", StringComparison.InvariantCultureIgnoreCase)
    End Function
    Friend Function AppendOnNewLine(Base As String, ToAppend As String) As String
        ' An empty or Nothing Base returns ToAppend alone, so no blank first line appears.
        ' Example: "a" and "b" give "a", NewLine, "b"; "" and "b" give just "b".
        If IsNullOrEmpty(Base) Then
            AppendOnNewLine = ToAppend
        Else
            AppendOnNewLine = Base & Environment.NewLine & ToAppend
        End If
    End Function
    Friend Function IsLetterOrDigitOrUnderscore(c As Char) As Boolean
        ' Identifier character test: the underscore plus any Unicode letter or digit.
        Return c = "_"c OrElse Char.IsLetterOrDigit(c)
    End Function
    Friend Function IsLetterOrDigit(c As Char) As Boolean
        Return Char.IsLetterOrDigit(c)
    End Function
    Friend Function IsWhiteSpace(c As Char) As Boolean
        Return Char.IsWhiteSpace(c)
    End Function
    Friend Function ToUpper(c As Char) As Char
        Return Char.ToUpper(c)
    End Function
    Friend Function ToLower(c As Char) As Char
        Return Char.ToLower(c)
    End Function

    Friend Function GetOutputWindoWPane(Name As String, Optional show As Boolean = True) As OutputWindowPane
        Dim win As Window
        Dim ow As OutputWindow
        Dim owp As OutputWindowPane
        ' Uses the Output tool window of the environment in oDte. With show set to False the
        ' window's visibility is left unchanged.
        win = oDte.Windows.Item(EnvDTE.Constants.vsWindowKindOutput)
        If show Then
            win.Visible = True
        End If
        ow = CType(win.Object, OutputWindow)
        Try
            ' Item throws when no pane has this name, and the Catch then creates one. Each call
            ' therefore returns either the existing pane or a new pane with that name.
            owp = ow.OutputWindowPanes.Item(Name)
        Catch ex As Exception
            owp = ow.OutputWindowPanes.Add(Name)
        End Try
        ' Activate selects the pane in the Output window before it is returned.
        owp.Activate()
        Return owp
    End Function

    Friend Function LoadPrivateType(ClassName As String) As Type
        ' ClassName must read "Namespace.Type,AssemblyName". Only the first two comma parts are
        ' used and no whitespace is trimmed, so "A.B, Lib" looks for an assembly named " Lib",
        ' with the leading space.
        Dim ClassParts As String() = ClassName.Split(New Char() {","c})
        If ClassParts.Length < 2 Then
            ' Each of the three failure cases throws ReflectionTypeLoadException with a message;
            ' the function never returns Nothing.
            Throw New Reflection.ReflectionTypeLoadException(Nothing, Nothing, "Invalid class name: " & ClassName)
        End If

        Dim ReferencedAssemblies() As AssemblyName = Assembly.GetExecutingAssembly.GetReferencedAssemblies
        Dim LoadedAssembly As Assembly = Nothing
        ' Only assemblies referenced by this assembly are searched, matched by simple name with an
        ' ordinal, case-sensitive comparison. The first match is loaded.
        For Each RA As AssemblyName In ReferencedAssemblies
            If String.CompareOrdinal(RA.Name, ClassParts(1)) = 0 Then
                LoadedAssembly = Assembly.Load(RA)
                Exit For
            End If
        Next

        If LoadedAssembly Is Nothing Then
            Throw New Reflection.ReflectionTypeLoadException(Nothing, Nothing, ClassParts(1) & " assembly couldn't be loaded.")
        End If

        Dim ThisType As Type = Nothing
        ' GetTypes also returns non-public types, so an internal type can be found by its exact
        ' full name.
        For Each TempType As Type In LoadedAssembly.GetTypes
            If String.CompareOrdinal(TempType.FullName, ClassParts(0)) = 0 Then
                ThisType = TempType
                Exit For
            End If
        Next

        If ThisType Is Nothing Then
            Throw New Reflection.ReflectionTypeLoadException(Nothing, Nothing, ClassName & " wasn't found.")
        End If

        Return ThisType
    End Function

    Friend Sub Log(Format As String, ParamArray Arg() As Object)
        ' The Format overloads run String.Format first, so braces in the text must form valid
        ' format items. The single-string overloads write the text exactly as given.
        Log(String.Format(Format, Arg))
    End Sub
    'Writes just to the output window, not to the file
    Friend Sub MyTrace(LogText As String)
        If oOutputPane IsNot Nothing Then
            ' Needs only the pane and writes whether or not a log file is open. The format gives
            ' six fractional digits of the seconds.
            oOutputPane.OutputString(Microsoft.VisualBasic.Now.ToString("HH:mm:ss.ffffff: ") & LogText & vbCrLf)
        End If
    End Sub
    Friend Sub Log(LogText As String)
        ' While no log file is open nothing is written, not even to the pane.
        If LogFile IsNot Nothing Then
            LogFile.Write(Microsoft.VisualBasic.Now.ToString("HH:mm:ss.ffffff: "))
            LogFile.WriteLine(LogText)
            ' The pane copy depends on ShowDebugMessages and carries no timestamp; the file line
            ' always has one.
            If oOutputPane IsNot Nothing AndAlso AddInSettings.ShowDebugMessages Then
                oOutputPane.OutputString(LogText & vbCrLf)
            End If
        End If
    End Sub
    Friend Sub LogWithOutputPane(Format As String, ParamArray Arg() As Object)
        LogWithOutputPane(String.Format(Format, Arg))
    End Sub
    Friend Sub LogWithOutputPane(LogText As String)
        ' Same as Log, except that the pane copy does not depend on ShowDebugMessages.
        If LogFile IsNot Nothing Then
            LogFile.Write(Microsoft.VisualBasic.Now.ToString("HH:mm:ss.ffffff: "))
            LogFile.WriteLine(LogText)
            If oOutputPane IsNot Nothing Then
                oOutputPane.OutputString(LogText & vbCrLf)
            End If
        End If
    End Sub
    Friend Sub LogHorizontalLine()
        ' Static, so the 100-dash line is built on the first call and reused afterwards.
        Static HorizontalLine As String = New String("-"c, UnlicensedTotalTranslationLimit)
        Log(HorizontalLine)
    End Sub
    Friend Sub AddError(Format As String, ParamArray Arg() As Object)
        AddError(String.Format(Format, Arg))
    End Sub
    Friend Sub AddError(LogText As String)
        'This method assumes that logfile is active
        LogFile.WriteLine(LogText)
        ' No timestamp is written, and the pane always gets the text, whatever ShowDebugMessages
        ' says.
        If oOutputPane IsNot Nothing Then
            oOutputPane.OutputString(LogText & vbCrLf)
        End If
    End Sub
    Friend Sub CheckOutFile(Filename As String)
        Try
            Dim sc As SourceControl = oDte.DTE.SourceControl
            ' Checks out only an item that is under source control and not already checked out.
            ' Other files pass through untouched.
            If sc.IsItemUnderSCC(Filename) AndAlso Not sc.IsItemCheckedOut(Filename) Then
                Log("Checking out file: " + Filename)
                sc.CheckOutItem(Filename)
            End If

            sc = Nothing
        Catch ex As Exception
            ' Any failure is only logged with the file name and not rethrown, so callers carry on
            ' regardless.
            Log("Exception checking out file {0}", Filename)
        End Try
    End Sub
    Friend Sub CheckOutProjectItem(Pit As ProjectItem)
        ' Checks out only the item's first file name. CheckOutAllProjectItemFiles covers every
        ' file and all nested items.
        CheckOutFile(Pit.FileNames(0))
    End Sub
    Friend Sub CheckOutAllProjectItemFiles(Pit As ProjectItem)
        Dim i As Integer
        ' FileNames takes a Short index, hence the CShort.
        For i = 0 To Pit.FileCount - 1
            CheckOutFile(Pit.FileNames(CShort(i)))
        Next i

        ' Recurses depth-first into nested items, skipping the step when the child collection is
        ' Nothing.
        If Pit.ProjectItems IsNot Nothing Then
            For Each ISubPit As ProjectItem In Pit.ProjectItems
                CheckOutAllProjectItemFiles(ISubPit)
            Next ISubPit
        End If
    End Sub
    Friend Sub CloseNonVisibleWindows()

    End Sub
    Friend Sub CloseResourceEditorWindows()
        'Close resource editor windows
        Dim Doc As Document = Nothing
        Dim Win As Window = Nothing
        Try
            For Each Doc In oDte.Documents
                ' Documents whose name ends in "resx", ignoring case, have each window's document
                ' saved and then the window closed, with a prompt if changes remain.
                If Doc.Name.EndsWith("resx", True, Nothing) Then
                    For Each Win In Doc.Windows
                        Log("Closing resource editor window " & Win.Caption)
                        If Win.Document IsNot Nothing Then Win.Document.Save()
                        Win.Close(vsSaveChanges.vsSaveChangesPrompt)
                    Next Win
                End If
            Next Doc
        Catch ex As Exception
            ' The Try wraps both loops, so the first exception ends the whole pass and later
            ' windows stay open. Win still names the window that was being handled.
            Log("Exception {0} closing window {1}", ex.Message, If(Win IsNot Nothing, Win.Caption, String.Empty))
        End Try
    End Sub
    Friend Sub CloseCustomToolGeneratedFile(FileName As String)
        ' Example: for "Resources.resx" the pattern is "Resources.designer". A case-insensitive
        ' substring search then matches names such as "Resources.Designer.vb" or
        ' "Resources.Designer.cs".
        Dim BaseName As String = Path.GetFileNameWithoutExtension(FileName) & ".designer"
        If oDte.Documents IsNot Nothing Then
            For Each doc As Document In oDte.Documents
                If doc.Name IsNot Nothing AndAlso doc.Name.IndexOf(BaseName, StringComparison.OrdinalIgnoreCase) >= 0 AndAlso doc.Windows IsNot Nothing Then
                    For Each Win As Window In doc.Windows
                        ' Each window has its own Try, so one failed close does not stop the
                        ' others.
                        Try
                            Log("Closing editor window " + Win.Caption)
                            Win.Close(vsSaveChanges.vsSaveChangesPrompt)
                        Catch ex As Exception
                            Log("Exception {0} closing window {1}", ex.Message, Win.Caption)
                        End Try
                    Next
                End If
            Next
        End If
    End Sub
    Friend Sub SaveFileIfOpen(Name As String)
        Dim Doc As Document = Nothing

        Try
            For Each Doc In oDte.Documents
                ' Full paths are compared ignoring case. Only a document with unsaved changes is
                ' saved, and the search stops at the first match.
                If String.Compare(Doc.FullName, Name, ignoreCase:=True) = 0 Then
                    If Not Doc.Saved Then
                        Doc.Save()
                    End If
                    Exit For
                End If
            Next
        Catch ex As Exception
            ' Exceptions are only logged, so the caller cannot tell whether the save took place.
            Log("Exception {0} in SaveFileIfOpen", ex.Message)
        End Try
    End Sub
    Friend Function DotExtension(Pit As ProjectItem) As String
        If Pit Is Nothing Then Return String.Empty
        ' Lower-cased and including the dot: "Form1.Designer.VB" gives ".vb". Nothing gives an
        ' empty string.
        Return System.IO.Path.GetExtension(Pit.Name).ToLower
    End Function
    Friend Function ProjectItemNameContains(Pit As ProjectItem, Pattern As String) As Boolean
        If Pit Is Nothing Then Return False
        ' Only the name is lower-cased, so Pattern must be written in lower case to match.
        Return Pit.Name.ToLower.Contains(Pattern)
    End Function
    Friend Sub CopyFilesRecursive(DestDir As DirectoryInfo, SourceDir As DirectoryInfo)
        Dim FileInSource As FileInfo
        Dim DestFileName As String
        Dim SourceSubdir As DirectoryInfo

        'First copy any files
        For Each FileInSource In SourceDir.GetFiles
            DestFileName = Path.Combine(DestDir.FullName, FileInSource.Name)
            ' Files that already exist in the destination are kept, never overwritten.
            If Not System.IO.File.Exists(DestFileName) Then
                FileInSource.CopyTo(DestFileName)
            End If
        Next FileInSource

        'Then recurse for lower directories
        For Each SourceSubdir In SourceDir.GetDirectories
            ' CreateSubdirectory also returns a folder that already exists, so the copy merges
            ' into existing trees.
            CopyFilesRecursive(DestDir.CreateSubdirectory(SourceSubdir.Name), SourceSubdir)
        Next
    End Sub
    Friend Sub RemoveReadOnly(FileName As String)
        ' Mixes the VB FileAttribute enum with IO.FileAttributes; both use the same value for
        ' ReadOnly. Only that bit is cleared and all other attributes are kept. GetAttributes
        ' throws for a missing file, which is why RemoveReadOnlyIfFileExists checks first.
        Dim ExistingAttrs As FileAttribute = CType(GetAttributes(FileName), FileAttribute)
        If (ExistingAttrs And Microsoft.VisualBasic.FileAttribute.ReadOnly) <> 0 Then
            SetAttributes(FileName, CType((CInt(ExistingAttrs) And Not CInt(Microsoft.VisualBasic.FileAttribute.ReadOnly)), IO.FileAttributes))
        End If
    End Sub
    Friend Sub RemoveReadOnlyIfFileExists(FileName As String)
        If System.IO.File.Exists(FileName) Then RemoveReadOnly(FileName)
    End Sub
    Friend Function CheckReadOnly(Filename As String) As Boolean
        ' Returns True only when the file exists, is read-only, and the user answers No. A missing
        ' file, a writable file, or a Yes answer (after which the flag is cleared) all give False.
        ' True therefore means the caller must not write the file.
        CheckReadOnly = False
        If System.IO.File.Exists(Filename) Then
            Dim fa As FileAttribute = CType(System.IO.File.GetAttributes(Filename), FileAttribute)
            If CInt(fa And FileAttribute.ReadOnly) <> 0 Then
                If clsMessage.ShowMessage(String.Format(MLString.ml_string(1402, "The file {0} is readonly."), Filename) + vbCrLf + vbCrLf + MLString.ml_string(1403, "Should the Multi-Language remove the protection, so that it can modify the file?"), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                    System.IO.File.SetAttributes(Filename, CType(CInt(fa) And Not CInt(FileAttribute.ReadOnly), System.IO.FileAttributes))
                Else
                    CheckReadOnly = True
                End If
            End If
        End If
    End Function

    Friend Function CheckOutAndCheckReadOnly(FileName As String) As Boolean
        ' Checkout runs first, so the read-only test and any prompt see the file as it is after
        ' the checkout.
        CheckOutFile(FileName)
        Return CheckReadOnly(FileName)
    End Function
    Friend Function GetFullText(Pit As ProjectItem) As String
        Dim Td As TextDocument
        ' An item open in code view is read from the editor buffer, so unsaved edits are included.
        ' Otherwise, or when the document has no text object, the first file on disk is read.
        If Pit.IsOpen(EnvDTE.Constants.vsViewKindCode) Then
            Td = CType(Pit.Document.Object(""), TextDocument)
            If Td IsNot Nothing Then
                Return Td.StartPoint.CreateEditPoint().GetText(Td.EndPoint)
            Else
                Return GetFullText(Pit.FileNames(0))
            End If
        End If
        Return GetFullText(Pit.FileNames(0))
    End Function
    Friend Function GetFullText(cf As clsFile) As String
        ' Same as the ProjectItem overload, except that the disk fallback uses the clsFile path
        ' instead of the item's first file name.
        If cf.Pit.IsOpen(EnvDTE.Constants.vsViewKindCode) Then
            Dim Td As TextDocument = CType(cf.Pit.Document.Object(""), TextDocument)
            If Td IsNot Nothing Then
                Return Td.StartPoint.CreateEditPoint().GetText(Td.EndPoint)
            Else
                Return GetFullText(cf.FullPath)
            End If
        End If
        Return GetFullText(cf.FullPath)
    End Function
    Friend Function GetStreamReader(FileName As String) As StreamReader

        ' CheckUtf8Encoding is True for a UTF-8 BOM, a UTF-16 BOM, or BOM-less text containing
        ' valid multi-byte UTF-8. With detectEncodingFromByteOrderMarks set, a UTF-16 BOM still
        ' overrides the UTF-8 choice. Plain 7-bit text and text that is not UTF-8 are read with
        ' the system ANSI code page.
        If CheckUtf8Encoding(FileName) Then
            Return New StreamReader(FileName, System.Text.Encoding.UTF8, True)
        Else
            Return New StreamReader(FileName, System.Text.Encoding.Default, True)
        End If
    End Function

    Friend Function GetFullText(FileName As String) As String
        ' Using closes the reader even when ReadToEnd throws.
        Using sr = GetStreamReader(FileName)
            Return sr.ReadToEnd
        End Using
    End Function
    Friend Function ListOfUntranslatedIds(ts As ITranslationStore, UsedIds As List(Of Integer), SelectedIetfTags As List(Of String)) As List(Of Integer)
        ListOfUntranslatedIds = New List(Of Integer)
        ' An ID is kept when, for at least one selected language, its translation status is one
        ' the ExcelExportStatus settings allow; a missing translation follows
        ' ExcelExportStatusMissing. An empty language list never enters the inner loop, so the
        ' result is empty. The order follows UsedIds and is not sorted.
        With ts
            For Each ID As Integer In UsedIds
                For Each ietf As String In SelectedIetfTags
                    Dim Trans As ITranslation = .TranslationForIDAndLang(ID, ietf)
                    Dim Include As Boolean = True
                    If Trans Is Nothing Then
                        Include = AddInSettings.ExcelExportStatusMissing
                    Else
                        Select Case Trans.Status
                            Case ITranslation.enumTranslationStatus.tsOriginalText
                                Include = AddInSettings.ExcelExportStatusOriginal
                            Case ITranslation.enumTranslationStatus.tsEdited
                                Include = AddInSettings.ExcelExportStatusEdited
                            Case ITranslation.enumTranslationStatus.tsGlobalDatabase
                                Include = AddInSettings.ExcelExportStatusGlobalDB
                            Case ITranslation.enumTranslationStatus.tsExcelImport
                                Include = AddInSettings.ExcelExportStatusExcelImp
                            Case ITranslation.enumTranslationStatus.tsOnlineTranslation
                                Include = AddInSettings.ExcelExportStatusOnline
                            Case ITranslation.enumTranslationStatus.tsImportedLocalization
                                Include = AddInSettings.ExcelExportStatusImported
                            Case ITranslation.enumTranslationStatus.tsOutOfDate
                                Include = AddInSettings.ExcelExportStatusOutOfDate
                            ' Unknown status follows the Edited setting here, while the overload
                            ' without UsedIds always includes it.
                            Case ITranslation.enumTranslationStatus.tsUnknown
                                Include = AddInSettings.ExcelExportStatusEdited
                        End Select
                    End If
                    If Include Then
                        ListOfUntranslatedIds.Add(ID)
                        ' Exit For stops at the first qualifying language, so no ID is added
                        ' twice. Example: for ID 7, de is Edited with that setting off and fr is
                        ' missing with Missing on; ID 7 is added once, when fr is checked.
                        Exit For
                    End If
                Next ietf
            Next ID
        End With
    End Function
    Friend Function ListOfUntranslatedIds(ts As ITranslationStore, SelectedIetfTags As List(Of String)) As List(Of Integer)
        'Calculate list of string IDs
        Dim UsedIds As New List(Of Integer)
        With ts
            ' The candidates here are all string IDs of the store, not only those shown in the
            ' grids.
            For Each StringID As IStringID In .ProjectStringIDs
                Dim ID As Integer = StringID.ID
                For Each ietf As String In SelectedIetfTags
                    Dim Trans As ITranslation = .TranslationForIDAndLang(ID, ietf)
                    Dim Include As Boolean = True
                    If Trans Is Nothing Then
                        Include = AddInSettings.ExcelExportStatusMissing
                    Else
                        Select Case Trans.Status
                            Case ITranslation.enumTranslationStatus.tsOriginalText
                                Include = AddInSettings.ExcelExportStatusOriginal
                            Case ITranslation.enumTranslationStatus.tsEdited
                                Include = AddInSettings.ExcelExportStatusEdited
                            Case ITranslation.enumTranslationStatus.tsGlobalDatabase
                                Include = AddInSettings.ExcelExportStatusGlobalDB
                            Case ITranslation.enumTranslationStatus.tsExcelImport
                                Include = AddInSettings.ExcelExportStatusExcelImp
                            Case ITranslation.enumTranslationStatus.tsOnlineTranslation
                                Include = AddInSettings.ExcelExportStatusOnline
                            Case ITranslation.enumTranslationStatus.tsImportedLocalization
                                Include = AddInSettings.ExcelExportStatusImported
                            Case ITranslation.enumTranslationStatus.tsOutOfDate
                                Include = AddInSettings.ExcelExportStatusOutOfDate
                            Case ITranslation.enumTranslationStatus.tsUnknown
                                Include = True
                        End Select
                    End If
                    If Include Then
                        UsedIds.Add(ID)
                        Exit For
                    End If
                Next ietf
            Next StringID
        End With
        ListOfUntranslatedIds = UsedIds
        ' Sorted ascending before it is returned, unlike the overload that takes UsedIds.
        ListOfUntranslatedIds.Sort()
    End Function
    Friend Sub GetStatusColoursGrid(Status As ITranslation.enumTranslationStatus, ByRef Background As Color, ByRef Foreground As Color)
        ' Statuses without a colour of their own, and any value outside the listed ones, get the
        ' plain text pair, so those rows follow GetTextEditorColours.
        Select Case Status
            Case ITranslation.enumTranslationStatus.tsUnknown
                Background = PlainTextBackground
                Foreground = PlainTextForeground
            Case ITranslation.enumTranslationStatus.tsOriginalText
                Background = Color.LightBlue
                Foreground = Color.Black
            Case ITranslation.enumTranslationStatus.tsEdited
                Background = PlainTextBackground
                Foreground = PlainTextForeground
            Case ITranslation.enumTranslationStatus.tsGlobalDatabase
                Background = Color.Khaki
                Foreground = Color.Black
            Case ITranslation.enumTranslationStatus.tsExcelImport
                Background = Color.PaleGreen
                Foreground = Color.Black
            Case ITranslation.enumTranslationStatus.tsOnlineTranslation
                Background = Color.LightCoral
                Foreground = Color.Black
            Case ITranslation.enumTranslationStatus.tsImportedLocalization
                Background = Color.LightCyan
                Foreground = Color.Black
            Case ITranslation.enumTranslationStatus.tsOutOfDate
                Background = PlainTextBackground
                Foreground = PlainTextForeground
            Case Else
                Background = PlainTextBackground
                Foreground = PlainTextForeground
        End Select
    End Sub
    Friend Function GetStatusColourExcel(Status As ITranslation.enumTranslationStatus) As Color
        ' White is the default, so only four statuses get a tint. These are fixed ARGB values and
        ' ignore the editor colour settings.
        GetStatusColourExcel = Color.White
        Select Case Status
            Case ITranslation.enumTranslationStatus.tsUnknown
                GetStatusColourExcel = Color.White
            Case ITranslation.enumTranslationStatus.tsOriginalText
                GetStatusColourExcel = Color.FromArgb(255, 204, 255, 255)
            Case ITranslation.enumTranslationStatus.tsEdited
                GetStatusColourExcel = Color.White
            Case ITranslation.enumTranslationStatus.tsGlobalDatabase
                GetStatusColourExcel = Color.FromArgb(255, 255, 204, 153)
            Case ITranslation.enumTranslationStatus.tsExcelImport
                GetStatusColourExcel = Color.FromArgb(255, 204, 255, 204)
            Case ITranslation.enumTranslationStatus.tsOnlineTranslation
                GetStatusColourExcel = Color.FromArgb(255, 255, 153, 204)
            Case ITranslation.enumTranslationStatus.tsImportedLocalization
                GetStatusColourExcel = Color.White
            Case ITranslation.enumTranslationStatus.tsOutOfDate
                GetStatusColourExcel = Color.White
        End Select
    End Function
    Friend Function MicrosoftTranslatorReallyAvailable(MLProject As clsProject) As Boolean
        ' All conditions must hold: MTStatus is mtAvailable, the option is on, a project is given
        ' with its original language defined, and that language is supported by the service.
        Return MTStatus = enumMtStatus.mtAvailable _
            AndAlso AddInSettings.UseMicrosoftTranslator AndAlso
            MLProject IsNot Nothing AndAlso
            MLProject.OriginalLanguageDefined AndAlso MLProject.OriginalLanguage.MicrosoftTranslatorSupport
    End Function
    Friend Function GoogleTranslatorReallyAvailable(MLProject As clsProject) As Boolean
        ' Same test for Google, except that GTStatus is not consulted.
        Return AddInSettings.UseGoogleTranslator AndAlso
            MLProject IsNot Nothing AndAlso
            MLProject.OriginalLanguageDefined AndAlso MLProject.OriginalLanguage.GoogleTranslatorSupport
    End Function
    Friend Function OnlineTranslationStatusText(TranslatorStatus As enumMtStatus) As String
        ' Each status maps to a text from MLString.ml_string, keyed by number with an English text
        ' passed alongside. Any value not listed gets the last entry.
        Select Case TranslatorStatus
            Case enumMtStatus.mtCheckRequired
                Return MLString.ml_string(3695, "Online check pending")
            Case enumMtStatus.mtCheckInProgress
                Return MLString.ml_string(3696, "Online check in progress")
            Case enumMtStatus.mtNotAvailable
                Return MLString.ml_string(3697, "Service not available")
            Case enumMtStatus.mtAvailable
                Return MLString.ml_string(3698, "Service available")
            Case enumMtStatus.mtOptionNotSelected
                Return MLString.ml_string(3699, "Option not selected")
            Case Else
                Return MLString.ml_string(3700, "Unknown status")
        End Select
    End Function
    Friend Function RenameFileToBackup(RcFileName As String, ByRef BackupName As String) As Boolean
        Dim TryNewBackupName As Boolean = True
        Dim NewBackupIndex As Integer = 0
        Dim Success As Boolean = False

        ' Trace for "App.rc": the first name tried is "App.rc.backup". An existing backup there is
        ' deleted and the name reused. Only if that delete fails are "App.rc.bk1", then "bk2" and
        ' so on, tried.
        BackupName = RcFileName & ".backup"
        Do
            TryNewBackupName = System.IO.File.Exists(BackupName)
            If TryNewBackupName Then
                Try
                    Log("Before export: Deleting " & BackupName)
                    System.IO.File.Delete(BackupName)
                    TryNewBackupName = False
                Catch ex As Exception
                    Log(ex.GetType.ToString)
                End Try
            End If
            ' The loop stops at the first name that is free or could be deleted. The limit is
            ' checked after the increment, so "bk100" is never tested: at most 100 names ("backup"
            ' and "bk1" to "bk99") are tried.
            If TryNewBackupName Then
                NewBackupIndex += 1
                BackupName = RcFileName & ".bk" & NewBackupIndex
            End If
        Loop While TryNewBackupName AndAlso NewBackupIndex < UnlicensedTotalTranslationLimit

        ' BackupName is ByRef, so the caller gets the chosen name, or the last name tried when
        ' every delete failed.
        If TryNewBackupName Then
            'If TryNewBackupName, we failed to delete the file(s)
            clsMessage.ShowMessage(String.Format(MLString.ml_string(1409, "Failed to delete backup file for {0}"), RcFileName), MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
        Else
            ' A missing source file counts as success, since there is nothing to back up. A failed
            ' Move returns False after logging the exception type.
            If System.IO.File.Exists(RcFileName) Then
                Try
                    Log("Renaming {0} to {1}", RcFileName, BackupName)
                    System.IO.File.Move(RcFileName, BackupName)
                    Success = True
                Catch ex As Exception
                    Log(ex.GetType.ToString)
                End Try
            Else
                'There is no old RC file
                Success = True
            End If
        End If

        Return Success

    End Function

    Private Function CheckUtf8Encoding(Filename As String) As Boolean
        Dim BomCheckInfo As System.IO.FileInfo = New System.IO.FileInfo(Filename)
        ' The whole file is read into memory. CInt throws for lengths above Int32.MaxValue, so
        ' larger files raise an exception.
        Dim fln As Long = BomCheckInfo.Length
        Dim BomCheckStream As System.IO.FileStream = New System.IO.FileStream(Filename, System.IO.FileMode.Open, System.IO.FileAccess.Read)
        Dim BomCheckReader As System.IO.BinaryReader = New System.IO.BinaryReader(BomCheckStream)
        Dim Content As Byte() = BomCheckReader.ReadBytes(CInt(fln))
        BomCheckReader.Close()
        BomCheckStream.Close()
        'Assume that the content is valid UTF-8
        Dim LooksLikeUTF8 As Boolean = True
        'Set when multi-byte sequences are found
        Dim HasMultiByteChars As Boolean = False
        ' Files under 3 bytes return False before any check, so they are read with the ANSI code
        ' page.
        If fln < 3 Then
            ' No point checking encoding.
            Return False
        ElseIf Content(0) = 239 AndAlso Content(1) = 187 AndAlso Content(2) = 191 Then
            ' EF BB BF (239 187 191) is the UTF-8 byte order mark. FE FF and FF FE, tested next,
            ' are the big-endian and little-endian UTF-16 marks.
            Return True
        ElseIf Content(0) = 254 AndAlso Content(1) = 255 Then
            Return True
        ElseIf Content(0) = 255 AndAlso Content(1) = 254 Then
            Return True
        End If
        Dim i As Integer
        Dim CharBytes As Integer
        i = 0
        While i < fln
            Dim c As Byte = Content(i)
            ' The lead byte's high bits give the sequence length: 0xxxxxxx is one byte, 110xxxxx
            ' two, 1110xxxx three, 11110xxx four. Any other lead byte, including a stray
            ' continuation byte, ends the scan as not UTF-8.
            If (c And &H80) = 0 Then
                CharBytes = 1
            ElseIf (c And &HE0) = &HC0 Then
                CharBytes = 2
                HasMultiByteChars = True
            ElseIf (c And &HF0) = &HE0 Then
                CharBytes = 3
                HasMultiByteChars = True
            ElseIf (c And &HF8) = &HF0 Then
                CharBytes = 4
                HasMultiByteChars = True
            Else
                LooksLikeUTF8 = False
                GoTo UtfCheckDone
            End If
            ' Each following byte must be a continuation byte (10xxxxxx) and lie inside the file.
            ' Example: for C3 A9, C3 And E0 = C0 means two bytes, and A9 And C0 = 80 accepts the
            ' second byte, so HasMultiByteChars is set.
            For j As Integer = i + 1 To i + CharBytes - 1
                If j >= fln Then
                    LooksLikeUTF8 = False
                    GoTo UtfCheckDone
                End If
                If (Content(j) And &HC0) <> &H80 Then
                    LooksLikeUTF8 = False
                    GoTo UtfCheckDone
                End If
            Next
            i += CharBytes
        End While
UtfCheckDone:
        ' Pure 7-bit text returns False as well, so only text with at least one valid multi-byte
        ' sequence counts as UTF-8 here.
        If LooksLikeUTF8 AndAlso HasMultiByteChars Then
            Return True
        End If
        Return False
    End Function
    Friend Function GetEncoding(FileName As String) As System.Text.Encoding
        Dim BomCheckInfo As System.IO.FileInfo = New System.IO.FileInfo(FileName)
        Dim fln As Long = BomCheckInfo.Length
        Dim BomCheckStream As System.IO.FileStream = New System.IO.FileStream(FileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
        Dim BomCheckReader As System.IO.BinaryReader = New System.IO.BinaryReader(BomCheckStream)
        ' Same whole-file read as CheckUtf8Encoding, with the same CInt limit on file size.
        Dim Content As Byte() = BomCheckReader.ReadBytes(CInt(fln))
        BomCheckReader.Close()
        BomCheckStream.Close()
        'Assume that the content is valid UTF-8
        Dim LooksLikeUTF8 As Boolean = True
        'Set when multi-byte sequences are found
        Dim HasMultiByteChars As Boolean = False
        ' Same scan as CheckUtf8Encoding, but it returns an Encoding. ASCII is returned for files
        ' under 3 bytes and for plain 7-bit text; a file that is neither BOM-marked nor UTF-8 gets
        ' the system ANSI code page, as GetStreamReader reads it.
        If fln < 3 Then
            ' No point checking encoding.
            Return System.Text.Encoding.ASCII
        ElseIf Content(0) = 239 AndAlso Content(1) = 187 AndAlso Content(2) = 191 Then
            Return System.Text.Encoding.UTF8
        ElseIf Content(0) = 254 AndAlso Content(1) = 255 Then
            ' An FE FF start is taken as big-endian UTF-16, and FF FE as little-endian, which .NET
            ' calls Encoding.Unicode.
            Return System.Text.Encoding.BigEndianUnicode
        ElseIf Content(0) = 255 AndAlso Content(1) = 254 Then
            Return System.Text.Encoding.Unicode
        End If
        Dim i As Integer
        Dim CharBytes As Integer
        i = 0
        While i < fln
            Dim c As Byte = Content(i)
            If (c And &H80) = 0 Then
                CharBytes = 1
            ElseIf (c And &HE0) = &HC0 Then
                CharBytes = 2
                HasMultiByteChars = True
            ElseIf (c And &HF0) = &HE0 Then
                CharBytes = 3
                HasMultiByteChars = True
            ElseIf (c And &HF8) = &HF0 Then
                CharBytes = 4
                HasMultiByteChars = True
            Else
                LooksLikeUTF8 = False
                GoTo UtfCheckDone
            End If
            For j As Integer = i + 1 To i + CharBytes - 1
                If j >= fln Then
                    LooksLikeUTF8 = False
                    GoTo UtfCheckDone
                End If
                If (Content(j) And &HC0) <> &H80 Then
                    LooksLikeUTF8 = False
                    GoTo UtfCheckDone
                End If
            Next
            i += CharBytes
        End While
UtfCheckDone:
        If LooksLikeUTF8 AndAlso HasMultiByteChars Then
            Return System.Text.Encoding.UTF8
        ElseIf LooksLikeUTF8 Then
            Return System.Text.Encoding.ASCII
        Else
            Return System.Text.Encoding.Default
        End If
    End Function

    '''Create list of used IDs. Note that you can't rely on the ID from the grid
    '''since the language code for Windows Forms is not included.
    Friend Function ListOfUsedIDs(MLProject As clsProject) As List(Of Integer)
        'Calculate list of string IDs
        Dim UsedIds As New List(Of Integer)
        ' Rows come from all grids of this project. ID -1 marks a row without a string ID and is
        ' skipped, and duplicates are dropped, so the result is distinct and ascending.
        Dim AllEnabledNodes As List(Of clsLanguageGridRow) = GetEnabledNodesForProjectAllGrids(MLProject)
        For Each rw As clsLanguageGridRow In AllEnabledNodes
            Dim ID As Integer = rw.StringId
            If ID <> -1 Then
                If Not UsedIds.Contains(ID) Then
                    UsedIds.Add(ID)
                End If
            End If
        Next
        UsedIds.Sort()
        Return UsedIds
    End Function

    Private Function NewUsedIDsInStore(MLProject As clsProject) As UsedIDsInStore
        Dim Tsto As ITranslationStore = MLProject.TranslationStore
        ' UsedIDs gets MaxStringID + 1 flags, indexes 0 to MaxStringID, and the project list
        ' starts with this project alone. Example: MaxStringID 4 gives five flags.
        NewUsedIDsInStore = New UsedIDsInStore
        With NewUsedIDsInStore
            .TransStore = Tsto
            .ProjectList = New List(Of clsProject)
            .ProjectList.Add(MLProject)
            ReDim .UsedIDs(Tsto.MaxStringID)
            ' ReDim already fills a Boolean array with False; the loop sets every flag to False
            ' again.
            For i As Integer = LBound(.UsedIDs) To UBound(.UsedIDs)
                .UsedIDs(i) = False
            Next i
        End With
    End Function

    Friend Sub ArrayOfUsedStringIDs(MLProject As clsProject, MapOfUsedIDs As Dictionary(Of ITranslationStore, UsedIDsInStore))

        ' Without a project, one entry is built for each distinct store among the active projects,
        ' and projects sharing a store are listed under that entry.
        If MLProject Is Nothing Then
            For Each prj As clsProject In ActiveProjects
                Dim Tsto As ITranslationStore = prj.TranslationStore
                If MapOfUsedIDs.ContainsKey(Tsto) Then
                    MapOfUsedIDs(Tsto).ProjectList.Add(prj)
                Else
                    MapOfUsedIDs.Add(Tsto, NewUsedIDsInStore(prj))
                End If
            Next
        Else
            Dim Tsto As ITranslationStore = MLProject.TranslationStore
            Dim ui As UsedIDsInStore = NewUsedIDsInStore(MLProject)
            ' With a project, only its own store gets an entry. Dictionary.Add throws if the map
            ' already holds that store, so the caller's map must not contain it yet.
            MapOfUsedIDs.Add(Tsto, ui)
            ' Other active projects that use the same store object are added to that entry's list.
            For Each prj As clsProject In ActiveProjects
                If prj IsNot MLProject AndAlso Tsto Is prj.TranslationStore Then
                    ui.ProjectList.Add(prj)
                End If
            Next
        End If

        'Create a new list
        Dim UnorderedList As New List(Of clsLanguageGridRow)

        'Fill with all nodes
        GetEnabledNodes(tgvControlsGlobal.Nodes, UnorderedList)
        GetEnabledNodes(tgvSourceGlobal.Nodes, UnorderedList)
        GetEnabledNodes(tgvResourcesGlobal.Nodes, UnorderedList)

        ' Each enabled row marks its ID in the array of its project's store. Rows with ID -1, and
        ' rows whose store has no entry, are skipped, so when a project is given only its store is
        ' marked.
        For Each node As clsLanguageGridRow In UnorderedList
            Dim ID As Integer = node.StringId
            If ID <> -1 Then
                Dim Tsto As ITranslationStore = node.MLProject.TranslationStore

                If MapOfUsedIDs.ContainsKey(Tsto) Then
                    With MapOfUsedIDs(Tsto)
                        ' IDs outside 0 to MaxStringID, as read when the array was made, are
                        ' logged instead of marked; the array is never grown.
                        If ID < LBound(.UsedIDs) OrElse UBound(.UsedIDs) < ID Then
                            Log("StringID {0} out of range at node {1}", ID, node.Name)
                        Else
                            .UsedIDs(ID) = True
                        End If
                    End With
                End If
            End If
        Next
    End Sub

    '''Create native name, directory and base name
    Friend Sub FullPathOfResXFileForProjectItemCore(Pit As ProjectItem, IsWebPrj As Boolean, ByRef ResourcePath As String, ByRef BaseName As String)
        ' Example: a non-web item "Form1.vb" in folder P gives folder P and base "Form1". A web
        ' item "Default.aspx" in folder Site gives "Site\App_LocalResources" and base
        ' "Default.aspx", keeping the extension.
        ResourcePath = Path.GetDirectoryName(Pit.FileNames(0))

        If IsWebPrj Then
            ResourcePath &= "\App_LocalResources"
            BaseName = Path.GetFileName(Pit.Name)
        Else
            BaseName = Path.GetFileNameWithoutExtension(Pit.Name)
        End If
    End Sub
    Friend Function FullPathOfResXFileForProjectItem(Pit As ProjectItem, IsWebPrj As Boolean) As String
        Dim ResourcePath As String = Nothing
        Dim BaseName As String = Nothing
        FullPathOfResXFileForProjectItemCore(Pit, IsWebPrj, ResourcePath, BaseName)

        ' Built from the Core outputs, so both routines agree on the folder and base name. The web
        ' example gives "Site\App_LocalResources\Default.aspx.resx".
        Return ResourcePath & "\" & BaseName & ".resx"
    End Function
    Friend Function GetStringFromResourceSet(ResSet As System.Resources.ResourceSet, ResourceName As String) As String
        Try
            ' GetString throws InvalidOperationException when the resource exists but is not a
            ' string. That case is logged and gives Nothing, the same result as a missing name.
            Return ResSet.GetString(ResourceName)
        Catch ex As System.InvalidOperationException
            Log("Resource {0} is not a string", ResourceName)
            Return Nothing
        End Try
    End Function
    Friend Sub GetTextEditorColours()
        ' Three modes: Windows system colours, the colours stored in AddInSettings, or the Visual
        ' Studio text editor colours.
        Select Case AddInSettings.ColourConfig
            Case clsAddInSettings.enumColourConfig.UseDefaults   'One option: Use default colours (Windows defaults)
                PlainTextForeground = SystemColors.WindowText
                PlainTextBackground = SystemColors.Window
                SelectedTextForeground = SystemColors.HighlightText
                SelectedTextBackground = SystemColors.Highlight
                FallbackForeground = Color.DarkGray 'Ok if defined as source code color
                FallbackBackground = SystemColors.Window  'Ok if defined as source code color
                NotSelectedForeground = Color.DimGray
                NotSelectedBackground = Color.Gainsboro
            Case clsAddInSettings.enumColourConfig.UseCustomColours   'Second option: Use customer settings
                PlainTextForeground = AddInSettings.PlainTextForeground
                PlainTextBackground = AddInSettings.PlainTextBackground
                SelectedTextForeground = AddInSettings.SelectedTextForeground
                SelectedTextBackground = AddInSettings.SelectedTextBackground
                FallbackForeground = AddInSettings.FallbackForeground
                FallbackBackground = AddInSettings.FallbackBackground
                NotSelectedForeground = AddInSettings.NotSelectedForeground
                NotSelectedBackground = AddInSettings.NotSelectedBackground
            Case clsAddInSettings.enumColourConfig.UseTextEditorColours   'Third option: Use visual studio settings
                Try
                    ' Colours are read from the TextEditor page of the environment's Fonts and
                    ' Colors settings. Each item is looked up by its display name, and an absent
                    ' item falls back to that pair's defaults.
                    Dim FontAndColorsProperty As EnvDTE.FontsAndColorsItems = CType(oDte.Properties("FontsAndColors", "TextEditor").Item("FontsAndColorsItems").Object, EnvDTE.FontsAndColorsItems)
                    Dim cItem As EnvDTE.ColorableItems = FontAndColorsProperty.Item("Plain Text")
                    If cItem Is Nothing Then
                        'Error fallback
                        PlainTextForeground = SystemColors.WindowText
                        PlainTextBackground = SystemColors.Window
                    Else
                        ' Item colours are OLE colours with red in the low byte, so &H00FF0000
                        ' becomes blue. Convert.ToInt32 throws for values above Int32.MaxValue,
                        ' and that, like any other failure, lands in the Catch, which restores all
                        ' eight defaults.
                        PlainTextBackground = ColorTranslator.FromOle(Convert.ToInt32(cItem.Background))
                        PlainTextForeground = ColorTranslator.FromOle(Convert.ToInt32(cItem.Foreground))
                    End If
                    cItem = FontAndColorsProperty.Item("Selected Text")
                    If cItem Is Nothing Then
                        'Error fallback
                        SelectedTextForeground = SystemColors.HighlightText
                        SelectedTextBackground = SystemColors.Highlight
                    Else
                        SelectedTextBackground = ColorTranslator.FromOle(Convert.ToInt32(cItem.Background))
                        SelectedTextForeground = ColorTranslator.FromOle(Convert.ToInt32(cItem.Foreground))
                    End If
                    ' Excluded Code supplies the fallback pair, and Knockout Region below supplies
                    ' the not-selected pair.
                    cItem = FontAndColorsProperty.Item("Excluded Code")
                    If cItem Is Nothing Then
                        'Error fallback
                        FallbackForeground = Color.DarkGray 'Ok if defined as source code color
                        FallbackBackground = SystemColors.Window  'Ok if defined as source code color
                    Else
                        FallbackForeground = ColorTranslator.FromOle(Convert.ToInt32(cItem.Foreground))
                        FallbackBackground = ColorTranslator.FromOle(Convert.ToInt32(cItem.Background))
                    End If
                    cItem = FontAndColorsProperty.Item("Knockout Region")
                    If cItem Is Nothing Then
                        'Error fallback
                        NotSelectedForeground = Color.DimGray
                        NotSelectedBackground = Color.Gainsboro
                    Else
                        NotSelectedForeground = ColorTranslator.FromOle(Convert.ToInt32(cItem.Foreground))
                        NotSelectedBackground = ColorTranslator.FromOle(Convert.ToInt32(cItem.Background))
                    End If
                Catch ex As Exception
                    PlainTextForeground = SystemColors.WindowText
                    PlainTextBackground = SystemColors.Window
                    SelectedTextForeground = SystemColors.HighlightText
                    SelectedTextBackground = SystemColors.Highlight
                    FallbackForeground = Color.DarkGray 'Ok if defined as source code color
                    FallbackBackground = SystemColors.Window  'Ok if defined as source code color
                    NotSelectedForeground = Color.DimGray
                    NotSelectedBackground = Color.Gainsboro
                End Try
        End Select
        Try
            ' The chosen colours are applied to the three grids. Any exception here, such as a
            ' grid that is still Nothing, is ignored, so the global colours stay updated even when
            ' the grids are not.
            tgvControlsGlobal.BackgroundColor = PlainTextBackground
            tgvSourceGlobal.BackgroundColor = PlainTextBackground
            tgvResourcesGlobal.BackgroundColor = PlainTextBackground

            With tgvControlsGlobal.DefaultCellStyle
                .ForeColor = PlainTextForeground
                .BackColor = PlainTextBackground
                .SelectionForeColor = SelectedTextForeground
                .SelectionBackColor = SelectedTextBackground
            End With

            With tgvSourceGlobal.DefaultCellStyle
                .ForeColor = PlainTextForeground
                .BackColor = PlainTextBackground
                .SelectionForeColor = SelectedTextForeground
                .SelectionBackColor = SelectedTextBackground
            End With

            With tgvResourcesGlobal.DefaultCellStyle
                .ForeColor = PlainTextForeground
                .BackColor = PlainTextBackground
                .SelectionForeColor = SelectedTextForeground
                .SelectionBackColor = SelectedTextBackground
            End With

        Catch ex As Exception

        End Try

    End Sub

    Friend Sub ShowProjectItemTypes(Pits As ProjectItems)
        ' Every item at this level is handled before any children, then each child collection is
        ' handled in turn.
        For Each Pit As ProjectItem In Pits
            ShowProjectItemType(Pit)
        Next

        For Each Pit As ProjectItem In Pits
            ShowProjectItemTypes(Pit.ProjectItems)
        Next
    End Sub

    Friend Sub ShowProjectItemType(Pit As ProjectItem)
        For Each PropertyInfo As EnvDTE.Property In Pit.Properties
            If MatchesNoCase(PropertyInfo.Name, "ItemType") Then
            ElseIf MatchesNoCase(PropertyInfo.Name, "BuildAction") Then
            End If
        Next
    End Sub

    ''' <summary>
    ''' Starts a process that hands a folder, file or address to the desktop (UseShellExecute). Mono on Linux
    ''' finds xdg-open for such a target but then does not run it, so there xdg-open is started with the target,
    ''' its backslashes turned into the separator that xdg-open knows (MONO_IOMAP maps them for Mono's own file calls).
    ''' </summary>
    Friend Sub StartWithDesktop(ByVal p As System.Diagnostics.Process)
        ' The rewrite applies only when the Mono runtime type exists and the platform reports
        ' Unix. Elsewhere the process starts unchanged.
        If Type.GetType("Mono.Runtime") IsNot Nothing AndAlso Environment.OSVersion.Platform = PlatformID.Unix Then
            ' The target is wrapped in quotes so that a path containing spaces stays a single
            ' xdg-open argument.
            p.StartInfo.Arguments = """" & p.StartInfo.FileName.Replace("\"c, IO.Path.DirectorySeparatorChar) & """"
            p.StartInfo.FileName = "xdg-open"
        End If
        p.Start()
    End Sub

    ''' <summary>
    ''' A new client is built on every call: from the Google API key, at the Google Translation address,
    ''' when a key is set, else from the credential JSON.
    ''' </summary>
    Friend Function GoogleTranslationClient() As TranslationClient
        ' An API key, when present, takes precedence, and that client sends its requests to
        ' GeneralSettings.GoogleTranslationAddress.
        If Not String.IsNullOrEmpty(GeneralSettings.GoogleApiKey) Then
            Return New TranslationClientBuilder With {.ApiKey = GeneralSettings.GoogleApiKey, .BaseUri = GeneralSettings.GoogleTranslationAddress}.Build()
        End If
        ' The credential JSON is added as the text content of a throwaway XML element, and Value
        ' returns it as one string for GoogleCredential.FromJson.
        Dim js As New System.Xml.Linq.XElement(XName.Get("js", ""))
        js.Add("{
                            ""type"": ""service_account"",
                            ""project_id"": ""YOUR_PROJECT_ID"",
                            ""private_key_id"": ""YOUR_PRIVATE_KEY_ID"",
                            ""private_key"": ""YOUR_PRIVATE_KEY"",
                            ""client_email"": ""YOUR_SERVICE_ACCOUNT@YOUR_PROJECT_ID.iam.gserviceaccount.com"",
                            ""client_id"": ""YOUR_CLIENT_ID"",
                            ""auth_uri"": ""https://accounts.google.com/o/oauth2/auth"",
                            ""token_uri"": ""https://accounts.google.com/o/oauth2/token"",
                            ""auth_provider_x509_cert_url"": ""https://www.googleapis.com/oauth2/v1/certs"",
                            ""client_x509_cert_url"": ""https://www.googleapis.com/robot/v1/metadata/x509/YOUR_SERVICE_ACCOUNT%40YOUR_PROJECT_ID.iam.gserviceaccount.com""
                          }")
        ' Without an API key, the client is authorised by the service account credential parsed
        ' from that JSON.
        Return TranslationClient.Create(Google.Apis.Auth.OAuth2.GoogleCredential.FromJson(js.Value))
    End Function

    ' OLE Shortcuts
    ' Collection of helper methods for conversion between
    ' the COM OLE world and the .Net world.
    <System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
    Friend Class OLECvt
        Inherits System.Windows.Forms.AxHost

        ''' <summary>
        ''' Deriving from AxHost gives access to its protected shared conversion methods used below;
        ''' they are called without creating an instance.
        ''' </summary>
        Public Sub New()
            ' This is a filler to create the instance.
            MyBase.New("59EE46BA-677D-4d20-BF10-8D8067CB8B32")
        End Sub

        Public Shared Function ToOLEPic(I As Image) As stdole.StdPicture
            ' Mono has no OLE pictures (AxHost throws NotImplementedException there): no picture.
            If Type.GetType("Mono.Runtime") IsNot Nothing Then Return Nothing
            ' Converts the image through AxHost and casts the result to StdPicture.
            Return CType(System.Windows.Forms.AxHost.GetIPictureDispFromPicture(I), stdole.StdPicture)
        End Function

        Public Shared Function Convert(Image As Drawing.Image) As stdole.IPictureDisp
            ' Returns the IPicture form of the image cast to IPictureDisp. Unlike ToOLEPic, this
            ' has no Mono check.
            Return CType(System.Windows.Forms.AxHost.GetIPictureFromPicture(Image), stdole.IPictureDisp)
        End Function

        Public Shared Function ToOLEFont(f As Drawing.Font) As stdole.StdFont
            Return CType(System.Windows.Forms.AxHost.GetIFontFromFont(f), stdole.StdFont)
        End Function

        Public Shared Function ToOleColor(c As Drawing.Color) As UInt32
            ' OLE colours keep red in the low byte, so Color.Red comes back as &H000000FF.
            Return System.Windows.Forms.AxHost.GetOleColorFromColor(c)
        End Function
    End Class
End Module
