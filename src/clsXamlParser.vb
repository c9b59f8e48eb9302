' Reads and rewrites a project's XAML files through LINQ to XML, both to find localizable text and
' to switch that text between literal values and resource references. Public methods that work on
' a file set the context fields, load the file with LoadXDocmuent (usually followed by
' ProcessNamespaces), work on the shared document, namespace manager and prefix-specific XPath
' strings, and clear them again with FreeSomeStuff, so calls on one instance must not interleave.
' Scanning walks the element tree recursively in ProcessNode, which records an XPath for every
' localizable value and adds one grid row per property under the file's component row. Editing
' methods later resolve those XPaths with XPathInXDocument. SaveXmlDocument writes changes back by
' diffing against the original text, and the application and Windows Store resource maps must be
' prepared before a scan.
Imports MultiLanguage
Imports MlResources
Imports System.Runtime.InteropServices.Marshal
Imports Microsoft.VisualStudio.Shell.Design
Imports EnvDTE80
Imports EnvDTE
Imports System.IO
Imports System.Xml
Imports System.Xml.Linq
Imports System.Xml.XPath
Imports Microsoft.Win32
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Globalization
Imports System.Resources
Imports System.CodeDom.Compiler
Imports System.Web.Razor
Imports Wintellect.PowerCollections
Imports TreeGridViewVirtual

''' <summary>
''' Keeps one XAML document in its fields at a time, so one instance processes files one after
''' another; Dispose only releases the ResourceSet kept by FindStaticProperty2, while the
''' per-document fields are cleared by FreeSomeStuff.
''' </summary>
Friend Class clsXamlParser
    Implements IDisposable

    ''' <summary>
    ''' Form or control whose main project item is being processed; set at the start of the
    ''' file-level entry points, and to Nothing by the ones that read the application definition.
    ''' </summary>
    Private mFoc As clsFormOrControl
    ''' <summary>
    ''' Internal name of the current component; rows are taken into account only when their
    ''' ComponentName equals it.
    ''' </summary>
    Private mCompName As String
    ''' <summary>
    ''' Project whose metadata resolves XAML prefixes to CLR namespaces and types, and whose flags
    ''' record what the scan found.
    ''' </summary>
    Private mMLProject As clsProject
    ''' <summary>
    ''' Exact file text as read by LoadXDocmuent; SaveXmlDocument diffs the edited document against
    ''' it, so it must come from the same load as xd.
    ''' </summary>
    Private OriginalText As String
    Private RootNode As XElement
    Private xd As XDocument
    ''' <summary>
    ''' Prefix table for every XPath query on the document; it starts empty and is filled by
    ''' AddNamespaces, which registers the default namespace under "def".
    ''' </summary>
    Private xn As XmlNamespaceManager
    ''' <summary>
    ''' XAML language namespace used for x:Key, x:Name, x:Uid and x:Class; it is Nothing when the
    ''' file declares none, until Check_x_Namespace adds it.
    ''' </summary>
    Private xx As XNamespace
    ''' <summary>
    ''' Presentation namespace, used when new Run and Resources elements are created.
    ''' </summary>
    Private xdef As XNamespace
    Private Xaml_def_Prefix As String
    ''' <summary>
    ''' Three states: Nothing means no x namespace was seen, "" means it is the default namespace,
    ''' and any other value is the file's own prefix; AddNamespaces picks its XPath spellings from
    ''' this state.
    ''' </summary>
    Private Xaml_x_Prefix As String
    ''' <summary>
    ''' ResourceSet read from a resx file by FindStaticProperty2; released by ScanSingleXamlFile
    ''' after each file and by Dispose.
    ''' </summary>
    Private mResSet As ResourceSet = Nothing
    Private mResxFilePath As String = Nothing
    ''' <summary>
    ''' Single-character delimiter arrays, reused for String.Split calls.
    ''' </summary>
    Private ReadOnly mDelimiterColon() As Char = New Char() {":"c}
    Private ReadOnly mDelimiterSemiColon() As Char = New Char() {";"c}
    Private ReadOnly mDelimiterEquals() As Char = New Char() {"="c}
    Private ReadOnly mDelimiterDot() As Char = New Char() {"."c}
    ''' <summary>
    ''' Built per document by AddNamespaces so that it matches the file's x prefix; the value group
    ''' captures what follows "Static ".
    ''' </summary>
    Private RegExMarkupExtensionStatic As Regex
    ''' <summary>
    ''' XPath strings built by AddNamespaces for the file's x prefix: keys equal to "ml" or "rs",
    ''' keys ending in "_ml", and Name or Uid values starting with "ML_".
    ''' </summary>
    Private KeyMlPath As String
    Private KeyRsPath As String
    Private KeyEndsWithMlPath As String
    Private Path_StartsWith_x_Name_ML As String
    Private Path_StartsWith_x_Uid_ML As String
    ''' <summary>
    ''' Example: "{Binding Path=_75722, Source={StaticResource ml}}" gives prop "_75722" and key
    ''' "ml"; the Path= part is optional, but Source must follow after a comma.
    ''' </summary>
    Private ReadOnly RegExMarkupExtensionBinding As New Regex("\{\s*Binding\s+(Path\s*=\s*)?(?<prop>[^\s,]+)\s*,\s*Source\s*=\s*\{\s*StaticResource\s*(?<key>[^\s\}]*)\s*\}\s*\}", RegexOptions.IgnoreCase)
    ''' <summary>
    ''' Example: "MultiLang._1234" gives id "1234".
    ''' </summary>
    Private ReadOnly RegExMultiLangResource As New Regex("MultiLang\._(?<id>[0-9]+)", RegexOptions.IgnoreCase)
    ''' <summary>
    ''' Example: "/def:Window[1]/def:Label[2]/text()[3]" gives base "/def:Window[1]/def:Label[2]"
    ''' and index 3.
    ''' </summary>
    Private ReadOnly RegExXPathText As New Regex("(?<base>.*)/text\(\)\[(?<index>[0-9]+)\]$", RegexOptions.IgnoreCase)
    Private ReadOnly RegExXPathTextReplace As New Regex("/text\(\)(\[[0-9]+\])?$", RegexOptions.IgnoreCase)
    ''' <summary>
    ''' Example: "/def:Window[1]/def:TextBlock[2]/node()[3]" gives base
    ''' "/def:Window[1]/def:TextBlock[2]" and index 3.
    ''' </summary>
    Private ReadOnly RegExXPathNode As New Regex("(?<base>.*)/node\(\)\[(?<index>[0-9]+)\]$", RegexOptions.IgnoreCase)
    ''' <summary>
    ''' Removes a trailing /node() or /node()[n]; this redirects a row's XPath after its text has
    ''' become an attribute or a Run.
    ''' </summary>
    Private ReadOnly RegExXPathNodeReplace As New Regex("/node\(\)(\[[0-9]+\])?$", RegexOptions.IgnoreCase)
    ''' <summary>
    ''' Example: "{m:Lang Title}" gives res "Title"; the prefix m is fixed, matching the markup that
    ''' SelectOrDeselectNodes writes.
    ''' </summary>
    Private ReadOnly RegExMarkupExtensionLang As New Regex("\{\s*m:Lang\s+(?<res>[^\s\}]+)\s*\}", RegexOptions.IgnoreCase)
    ''' <summary>
    ''' Largest number found after "ML_" in names and Uids of the last file checked; -1 when there
    ''' is none.
    ''' </summary>
    Private mMaxMLID As Integer
    ''' <summary>
    ''' Resource key to CLR type full name, taken from the Application.Resources section; used as
    ''' the starting content of every file's map.
    ''' </summary>
    Private ApplicationResourcesMap As Dictionary(Of String, String)
    ''' <summary>
    ''' Per-file copy of the application map, extended by the file's own Resources sections; Binding
    ''' sources are resolved through it.
    ''' </summary>
    Private FileResourcesMap As Dictionary(Of String, String)
    ''' <summary>
    ''' Windows Store only: Uid to the (property name, text) pairs from the named resource file;
    ''' Nothing for other projects or outside a scan.
    ''' </summary>
    Private ResourcesForWindowsStoreScan As MultiDictionary(Of String, Tuple(Of String, String))

    ''' <summary>
    ''' Releases the ResourceSet that FindStaticProperty2 may have left open; the document fields
    ''' need no disposal.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If mResSet IsNot Nothing Then
            DirectCast(mResSet, IDisposable).Dispose()
            mResSet = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Scans the component's main XAML file and returns its component row, with one child row per
    ''' localizable property. Returns Nothing when the root is an Application or FlowDocument, or
    ''' when an exception stopped the scan and was shown to the user.
    ''' </summary>
    Public Function ScanSingleXamlFile(ByVal foc As clsFormOrControl) As clsLanguageGridRow
        ScanSingleXamlFile = Nothing
        mFoc = foc
        mCompName = mFoc.InternalName
        mMLProject = mFoc.MLProject
        Try
            Log("ScanSingleXamlFile: {0}", mCompName)
            ' Loading must come before ProcessNamespaces and ProcessNode, because both read
            ' RootNode, xd and xn as set here.
            LoadXDocmuent(foc.MainPit)
            If ApplicationResourcesMap IsNot Nothing Then
                ' Starting from a copy means keys declared in this file's Resources sections do
                ' not leak into later files; without an earlier GetApplicationResources call the
                ' map starts empty.
                FileResourcesMap = New Dictionary(Of String, String)(ApplicationResourcesMap)
            Else
                FileResourcesMap = New Dictionary(Of String, String)
            End If
            ProcessNamespaces(RootNode)
            ' Starts the recursion at the root with an empty XPath and no parent row; the root
            ' branch of ProcessNode creates or reuses the component row and returns it.
            ScanSingleXamlFile = ProcessNode(RootNode, "", Nothing, Nothing, Nothing, Nothing, "", False, foc)
            FreeSomeStuff()
            ' The ResourceSet opened while resolving x:Static and Binding references is released
            ' here, once per file.
            If mResSet IsNot Nothing Then
                mResSet.Dispose()
                mResSet = Nothing
            End If
            Log("ScanSingleXamlFile done: {0}", mCompName)
        Catch ex As Exception
            Using f As New frmError
                f.ShowError(ex, String.Format("Error scanning XAML file {0}", mCompName))
            End Using
        End Try
        Return ScanSingleXamlFile
    End Function

    ''' <summary>
    ''' Returns the largest number following "ML_" in the file's Name, x:Name or x:Uid values, or -1
    ''' when there is none; these are the names ProcessNode generates as "ML_" plus four digits.
    ''' </summary>
    Public Function GetMaxMLIdForXamlInFile(ByVal foc As clsFormOrControl) As Integer
        mFoc = foc
        mCompName = mFoc.InternalName
        mMLProject = mFoc.MLProject
        Try
            Log("GetMaxMLIdForXamlInFile: {0}", mCompName)
            LoadXDocmuent(foc.MainPit)
            ProcessNamespaces(RootNode)
            GetMaxMLID()
            FreeSomeStuff()
        Catch ex As Exception
            Using f As New frmError
                f.ShowError(ex, String.Format("Error getting max ID in XAML file {0}", mCompName))
            End Using
        End Try
        Return mMaxMLID
    End Function

    ''' <summary>
    ''' Declares xmlns:Prefix=NamespaceValue on the root unless an existing xmlns: declaration
    ''' already has exactly that value, whatever its prefix, and returns True only when it writes
    ''' one. The default xmlns attribute is not checked, because its name carries no xmlns prefix.
    ''' </summary>
    Private Function AddNamespaceInternal(ByVal Prefix As String, ByVal NamespaceValue As String) As Boolean
        AddNamespaceInternal = False
        Dim NamespaceFound As Boolean = False
        For Each Attr As XAttribute In RootNode.Attributes
            If RootNode.GetPrefixOfNamespace(Attr.Name.Namespace) = "xmlns" AndAlso Attr.Value = NamespaceValue Then
                NamespaceFound = True
                Exit For
            End If
        Next
        If Not NamespaceFound Then
            ' Attribute names in the reserved xmlns namespace serialize as namespace declarations;
            ' SetAttributeValue replaces an existing declaration of the same prefix.
            RootNode.SetAttributeValue(xd.Root.GetNamespaceOfPrefix("xmlns") + Prefix, NamespaceValue) 'Set new mapping
            AddNamespaceInternal = True
        End If
    End Function

    ''' <summary>
    ''' Maps the prefix ml to the project's ml_resources namespace; for example, RootNamespace
    ''' "MyApp" gives "clr-namespace:MyApp.ml_resources". A project with no root namespace is left
    ''' unchanged and False is returned.
    ''' </summary>
    Private Function AddMultiLangNamespaceInternal(ByVal MLProject As clsProject) As Boolean
        AddMultiLangNamespaceInternal = False
        Dim RootNamespace As String = MLProject.RootNamespace
        If RootNamespace IsNot Nothing Then
            Dim ModuleNamespace As String = String.Format("clr-namespace:{0}.ml_resources", RootNamespace)
            AddMultiLangNamespaceInternal = AddNamespaceInternal("ml", ModuleNamespace)
        End If
    End Function

    ''' <summary>
    ''' Maps the prefix res to the namespace of the project's default resources class:
    ''' "{root}.My.Resources" for Visual Basic, and "{root}.Properties" for C# and every other
    ''' language.
    ''' </summary>
    Private Function AddNamedResourceNamespaceInternal(ByVal MLProject As clsProject) As Boolean
        AddNamedResourceNamespaceInternal = False
        Dim RootNamespace As String = MLProject.RootNamespace
        If RootNamespace IsNot Nothing Then
            Dim ModuleNamespace As String = Nothing
            Select Case MLProject.ProgrammingLanguage
                Case enumProgrammingLanguage.clVisualBasic
                    ModuleNamespace = String.Format("clr-namespace:{0}.My.Resources", RootNamespace)
                Case enumProgrammingLanguage.clCSharp
                    ModuleNamespace = String.Format("clr-namespace:{0}.Properties", RootNamespace)
                Case Else
                    ModuleNamespace = String.Format("clr-namespace:{0}.Properties", RootNamespace)
            End Select
            AddNamedResourceNamespaceInternal = AddNamespaceInternal("res", ModuleNamespace)
        End If
    End Function

    ''' <summary>
    ''' Removes the xmlns:ml declaration from the root and saves the file; only a root attribute is
    ''' touched, so namespaces are not processed first.
    ''' </summary>
    Public Sub RemoveMultiLangNamespace(ByVal foc As clsFormOrControl)
        mFoc = foc
        mCompName = mFoc.InternalName
        mMLProject = mFoc.MLProject
        If mFoc.MLProject.RootNamespace Is Nothing Then
            Exit Sub
        End If
        Dim pit As ProjectItem = foc.MainPit
        CheckOutProjectItem(pit)
        LoadXDocmuent(pit)
        ' Setting an attribute value to Nothing removes the attribute; when xmlns:ml is absent the
        ' document is not changed.
        RootNode.SetAttributeValue(xd.Root.GetNamespaceOfPrefix("xmlns") + "ml", Nothing)
        SaveXmlDocument(pit)
        FreeSomeStuff()
    End Sub

    ''' <summary>
    ''' Switches this component's listed rows between localized and literal form. Selecting replaces
    ''' attribute values with {m:Lang name} markup and turns text into such attributes; deselecting
    ''' restores the original attribute text. Rows of other components or other row types are
    ''' ignored, and the file is checked out, edited in memory and saved once at the end.
    ''' </summary>
    Public Sub SelectOrDeselectNodes(ByVal NewState As Boolean, ByVal Nodes As List(Of clsLanguageGridRow), ByVal foc As clsFormOrControl)
        mFoc = foc
        mCompName = mFoc.InternalName
        mMLProject = mFoc.MLProject
        Dim pit As ProjectItem = foc.MainPit
        Dim ComponentFound As Boolean = False, AddMlNamespace As Boolean = False
        Dim AddNamedResourceNamespace As Boolean = False, AddmNamespace As Boolean = False

        CheckOutProjectItem(pit)
        If mMLProject.MetaData Is Nothing Then
            mMLProject.LoadMetaData()
        End If
        LoadXDocmuent(pit)
        ProcessNamespaces(RootNode)
        ' Guarantees an x namespace, so the x:Uid written by MakeSureElementHasName has a declared
        ' prefix.
        Check_x_Namespace()
        For Each nd As clsLanguageGridRow In Nodes
            Dim XamlNode As clsXamlNode = TryCast(nd, clsXamlNode)
            If XamlNode IsNot Nothing AndAlso nd.ComponentName = mCompName Then
                ComponentFound = True
                Dim XPathNode As String = XamlNode.XPath
                Dim element As XElement = Nothing, attribute As XAttribute = Nothing, text As XText = Nothing
                Dim AddXName As XElement = Nothing
                ' Resolves the stored XPath to the element and, depending on the last step, to one
                ' of its attributes or text children; a path that matches nothing leaves element
                ' Nothing and the row is skipped.
                XPathInXDocument(XPathNode, xd, xn, element, attribute, text)
                If element IsNot Nothing Then
                    If attribute IsNot Nothing Then
                        ' Attribute value
                        If mMLProject.WindowsStoreApp Then
                            ' Nop
                        ElseIf NewState Then
                            ' Example: resource name "Title" gives the value "{m:Lang Title}", the
                            ' form that RegExMarkupExtensionLang recognises on the next scan.
                            attribute.Value = String.Format("{{m:Lang {0}}}", XamlNode.ResourceName)

                            ' Only flags the m namespace declaration that is added after the loop,
                            ' so it is written once per file however many rows are selected.
                            AddmNamespace = True
                            SetNamedResource(XamlNode.NodeType)
                        Else
                            ' Deselecting writes the row's original text back; for Windows Store
                            ' apps the attribute value is never changed.
                            attribute.Value = nd.OriginalText
                        End If
                        ' Only a selected row gets an x:Uid on its element; when deselecting,
                        ' AddXName stays Nothing and MakeSureElementHasName returns at once.
                        If NewState Then
                            AddXName = element
                        End If
                    ElseIf text IsNot Nothing Then
                        ' Text value
                        If NewState Then
                            AddXName = element
                            ' For a text row of an Inlines property, TransformInlineElement wraps
                            ' the text in a new Run and repoints text, AddXName and the row's
                            ' XPath and SimpleName at that Run; for any other row it changes
                            ' nothing.
                            TransformInlineElement(XamlNode, text, AddXName)
                            If mMLProject.WindowsStoreApp Then
                                ' REMARK: Transform Inline element does this too because XamlNode.Uid was used
                            Else
                                ' The text node is removed and its content moved into an attribute
                                ' named after the property; for example, SimpleName "Content"
                                ' gives Content="{m:Lang name}" on the element.
                                text.Remove()
                                Dim ResourceText As String = Nothing
                                ResourceText = String.Format("{{m:Lang {0}}}", XamlNode.ResourceName)

                                AddmNamespace = True
                                SetNamedResource(XamlNode.NodeType)
                                AddXName.SetAttributeValue(XamlNode.SimpleName, ResourceText)
                                ' The row's XPath must follow the move:
                                ' "/def:Window[1]/def:Button[2]/node()[1]" becomes
                                ' "/def:Window[1]/def:Button[2]/@Content", so later calls find an
                                ' attribute instead of text.
                                XPathNode = RegExXPathNodeReplace.Replace(XamlNode.XPath, "/@" + XamlNode.SimpleName)
                                XamlNode.XPath = XPathNode
                            End If
                        End If

                    Else
                        ' Node value
                        AddXName = element
                        ' When the path resolved only to an element, the original text is written
                        ' into an attribute named after the property, on both select and deselect.
                        ' The row's XPath is then extended with /@name so that it points at that
                        ' attribute.
                        AddXName.SetAttributeValue(XamlNode.SimpleName, nd.OriginalText)
                        XPathNode = XamlNode.XPath & "/@" & XamlNode.SimpleName
                        XamlNode.XPath = XPathNode
                    End If

                    ' Add x:Name or x:Uid to element node
                    MakeSureElementHasName(AddXName, XamlNode, NameOrUID.UID)
                    ' A selected row found inside a Resources section marks the project as having
                    ' localized XAML resources.
                    If NewState AndAlso XamlNode.IsXamlResource Then
                        mMLProject.WPFLocalizedResources = True
                    End If
                End If
            End If
        Next
        ' Namespace declarations and the dirty flag are applied only when a row of this file was
        ' processed; Windows Store apps get no declarations because their attribute values are
        ' never rewritten.
        If ComponentFound Then
            If Not foc.MLProject.WindowsStoreApp Then
                If AddMlNamespace Then
                    AddMultiLangNamespaceInternal(foc.MLProject)
                End If
                If AddNamedResourceNamespace Then
                    AddNamedResourceNamespaceInternal(foc.MLProject)
                End If
                If AddmNamespace Then
                    AddNamespaceInternal("m", "clr-namespace:MultiLanguageMarkup")
                End If
            End If
            mFoc.MLProject.Dirty = True
        End If
        ' The document is saved whether or not a row matched this component.
        SaveXmlDocument(pit)
        FreeSomeStuff()
    End Sub

    ''' <summary>
    ''' Windows Store apps only: writes each row's TextForUpdate into the attribute or text that its
    ''' XPath resolves to, leaving element-only matches untouched, then saves. For other projects
    ''' the method returns without loading the file.
    ''' </summary>
    Public Sub UpdateOriginalString(ByVal Nodes As List(Of clsLanguageGridRow), ByVal foc As clsFormOrControl)
        If foc.MLProject.WindowsStoreApp Then
            mFoc = foc
            mCompName = mFoc.InternalName
            mMLProject = mFoc.MLProject
            Dim pit As ProjectItem = foc.MainPit
            CheckOutProjectItem(pit)
            LoadXDocmuent(pit)
            ProcessNamespaces(RootNode)
            For Each nd As clsLanguageGridRow In Nodes
                Dim XamlNode As clsXamlNode = TryCast(nd, clsXamlNode)
                If XamlNode IsNot Nothing AndAlso nd.ComponentName = mCompName Then
                    Dim XPathNode As String = XamlNode.XPath
                    Dim element As XElement = Nothing, attribute As XAttribute = Nothing, text As XText = Nothing
                    XPathInXDocument(XPathNode, xd, xn, element, attribute, text)
                    If attribute IsNot Nothing Then
                        attribute.Value = nd.TextForUpdate
                    ElseIf text IsNot Nothing Then
                        text.Value = nd.TextForUpdate
                    End If
                End If
            Next
            SaveXmlDocument(pit)
            FreeSomeStuff()
        End If
    End Sub

    ''' <summary>
    ''' Finds where a row's XAML sits in the file, for editor navigation. For an element it returns
    ''' start and end line and column, with Length -1. For an attribute or text it returns the start
    ''' and the length of its text, with EndLine and EndColumn -1. Returns False when the component
    ''' or the XPath match is not found.
    ''' </summary>
    Public Function GetLineAndColumn( _
                ByVal Node As clsLanguageGridRow, _
                ByRef StartLine As Integer, _
                ByRef StartColumn As Integer, _
                ByRef EndLine As Integer, _
                ByRef EndColumn As Integer, _
                ByRef Length As Integer _
            ) As Boolean
        GetLineAndColumn = False
        Dim XamlNode As clsXamlNode = TryCast(Node, clsXamlNode)
        If XamlNode IsNot Nothing Then
            mMLProject = Node.MLProject
            mCompName = Node.ComponentName
            mFoc = mMLProject.FormsAndControls.FindByInternalName(mCompName)
            If mFoc Is Nothing Then
                Return False
            End If
            Dim pit As ProjectItem = mFoc.MainPit
            ' Metadata must be present, because ProcessNamespaces fills its prefix map.
            If mMLProject.MetaData Is Nothing Then
                mMLProject.LoadMetaData()
            End If
            ' The XDocument is loaded here only so that ProcessNamespaces registers the file's
            ' prefixes in xn; positions come from the second parse below.
            LoadXDocmuent(pit)
            ProcessNamespaces(RootNode)
            Dim XPath As String = XamlNode.XPath
            Dim EditDocument As XPathDocument
            ' Reads the file on disk with the same single-byte encoding as LoadXDocmuent, which
            ' has just saved any unsaved editor changes, so the positions refer to the saved file.
            Using sr As New System.IO.StreamReader(pit.FileNames(0), System.Text.Encoding.GetEncoding("ISO-8859-1"))
                Dim EditDoc As XDocument = XDocument.Load( _
                    sr, LoadOptions.PreserveWhitespace Or LoadOptions.SetLineInfo _
                )
                ' An XPathDocument built from a reader over the line-annotated XDocument; its
                ' navigators implement IXmlLineInfo, which is used below.
                EditDocument = New XPathDocument(EditDoc.CreateReader, XmlSpace.Preserve)
            End Using
            Dim nav As XPathNavigator = EditDocument.CreateNavigator
            Dim expr As XPathExpression = nav.Compile(XPath)
            ' Attaching xn lets the stored XPath use prefixes such as def and x.
            expr.SetContext(xn)
            Dim iterator As XPathNodeIterator = nav.Select(expr)
            If iterator.MoveNext Then
                Dim nodeAfterLine As XPathNavigator = iterator.Current
                Dim lineInfo As IXmlLineInfo = nodeAfterLine
                StartLine = lineInfo.LineNumber
                StartColumn = lineInfo.LinePosition
                ' An element's outer XML starts with "<"; attribute and text navigators take the
                ' other branch.
                If nodeAfterLine.OuterXml.StartsWith("<") Then

                    ' Node
                    StartColumn -= 1   ' The parser gives the position of the first character after the start tag
                    ' An element ends where its next sibling starts or, for a last child, where
                    ' the next node in document order starts; the navigator itself moves, so
                    ' lineInfo is read again from it.
                    If Not nodeAfterLine.MoveToNext Then
                        nodeAfterLine.MoveToFollowing(XPathNodeType.All)
                    End If
                    lineInfo = nodeAfterLine
                    EndLine = lineInfo.LineNumber
                    EndColumn = lineInfo.LinePosition
                    Length = -1
                    If nodeAfterLine.OuterXml.StartsWith("<") Then
                        EndColumn -= 1   ' The parser gives the position of the first character after the start tag
                    End If
                Else

                    ' Attribute
                    EndLine = -1
                    EndColumn = -1
                    ' The OuterXml of an attribute navigator is name="value"; for example,
                    ' Text="Hi" gives Length 9.
                    Length = nodeAfterLine.OuterXml.Length
                End If
                GetLineAndColumn = True
            End If
            ' Runs whether or not the XPath matched.
            FreeSomeStuff()
        End If
    End Function

    ''' <summary>
    ''' Gives the elements of the listed rows an x:Uid or a name, as Mode chooses, after first
    ''' wrapping single inline texts into Run elements; the file is saved only when an element or
    ''' text was changed.
    ''' </summary>
    Public Sub MakeSureParentsHaveNames(ByVal Nodes As List(Of clsLanguageGridRow), ByVal foc As clsFormOrControl, ByVal Mode As NameOrUID)
        mFoc = foc
        mCompName = mFoc.InternalName
        mMLProject = mFoc.MLProject
        Dim pit As ProjectItem = foc.MainPit
        Dim FileModified As Boolean = False

        CheckOutProjectItem(pit)
        If mMLProject.MetaData Is Nothing Then
            mMLProject.LoadMetaData()
        End If
        LoadXDocmuent(pit)
        ProcessNamespaces(RootNode)
        Check_x_Namespace()
        For Each nd As clsLanguageGridRow In Nodes
            Dim XamlNode As clsXamlNode = TryCast(nd, clsXamlNode)
            If XamlNode IsNot Nothing AndAlso nd.ComponentName = mCompName Then
                Dim XPathNode As String = XamlNode.XPath
                Dim element As XElement = Nothing, attribute As XAttribute = Nothing, text As XText = Nothing
                XPathInXDocument(XPathNode, xd, xn, element, attribute, text)
                If text IsNot Nothing Then
                    ' The call stands before OrElse so that it runs for every row even once
                    ' FileModified is True; reversing the operands would skip all later rows.
                    FileModified = TransformInlineElement(XamlNode, text, element) OrElse FileModified
                End If
                If element IsNot Nothing Then
                    ' Same ordering as above, so each row's element is named even after an earlier
                    ' change.
                    FileModified = MakeSureElementHasName(element, XamlNode, Mode) OrElse FileModified
                End If
            End If
        Next
        If FileModified Then
            SaveXmlDocument(pit)
        End If
        FreeSomeStuff()
    End Sub

    ''' <summary>
    ''' Reads the Startup handler name and the x:Class of an application definition file without
    ''' changing the file; each output stays empty when its attribute is missing. The root must be
    ''' an Application element in the document's default namespace, because the lookup uses the def
    ''' alias.
    ''' </summary>
    Public Sub FindStartupHandler(ByVal Pit As ProjectItem, ByVal MLProject As clsProject, ByRef ClassName As String, ByRef StartupHandlerName As String)
        Dim AppNode As XElement = Nothing, attr As XAttribute = Nothing
        mFoc = Nothing
        mCompName = Nothing
        mMLProject = MLProject
        ClassName = ""
        StartupHandlerName = ""

        If mMLProject.MetaData Is Nothing Then
            mMLProject.LoadMetaData()
        End If
        LoadXDocmuent(Pit)
        ProcessNamespaces(RootNode)
        AppNode = xd.XPathSelectElement("/def:Application", xn)
        attr = AppNode.Attribute("Startup")
        If attr IsNot Nothing Then
            StartupHandlerName = attr.Value
        End If
        If xx IsNot Nothing Then
            attr = AppNode.Attribute(xx + "Class")
            If attr IsNot Nothing Then
                ClassName = attr.Value
                Dim RootNamespace As String = MLProject.RootNamespace
                If HasContent(RootNamespace) Then
                    ' x:Class is qualified with the root namespace unless it already starts with
                    ' it: root "MyApp" and "App" give "MyApp.App", while "MyApp.App" stays as it
                    ' is.
                    Dim x As String = RootNamespace + "."
                    If Not ClassName.StartsWith(x) Then
                        ClassName = x + ClassName
                    End If
                End If
            End If
        End If
        FreeSomeStuff()
    End Sub

    ''' <summary>
    ''' Like FindStartupHandler, but when the Application element has no Startup attribute, it adds
    ''' Startup="Application_Startup", saves the file and reports that name.
    ''' </summary>
    Public Sub AddStartupHandler(ByVal Pit As ProjectItem, ByVal MLProject As clsProject, ByRef ClassName As String, ByRef StartupName As String)
        Dim AppNode As XElement, attr As XAttribute = Nothing
        mFoc = Nothing
        mCompName = Nothing
        mMLProject = MLProject
        ClassName = ""
        StartupName = ""

        ' Unlike FindStartupHandler, this does not load metadata, so the caller must have loaded
        ' it before ProcessNamespaces uses it.
        LoadXDocmuent(Pit)
        ProcessNamespaces(RootNode)
        AppNode = xd.XPathSelectElement("/def:Application", xn)
        If xx IsNot Nothing Then
            attr = AppNode.Attribute(xx + "Class")
            If attr IsNot Nothing Then
                ClassName = attr.Value
                Dim RootNamespace As String = MLProject.RootNamespace
                If HasContent(RootNamespace) Then
                    Dim x As String = RootNamespace + "."
                    If Not ClassName.StartsWith(x) Then
                        ClassName = x + ClassName
                    End If
                End If
            End If
        End If
        attr = AppNode.Attribute("Startup")
        If attr IsNot Nothing Then
            StartupName = attr.Value
        Else
            StartupName = "Application_Startup"
            AppNode.SetAttributeValue("Startup", StartupName)
            ' The file is written only when the attribute was added.
            SaveXmlDocument(Pit)
        End If
        FreeSomeStuff()
    End Sub

    ''' <summary>
    ''' Fills ApplicationResourcesMap from the Application.Resources section of the given
    ''' application definition. ScanSingleXamlFile copies this map for each file, so it must run
    ''' before scanning if application-wide keys are to be resolved. A file without that section
    ''' leaves the map empty.
    ''' </summary>
    Public Sub GetApplicationResources(ByVal Pit As ProjectItem, ByVal MLProject As clsProject)
        mFoc = Nothing
        mCompName = Nothing
        mMLProject = MLProject
        ApplicationResourcesMap = New Dictionary(Of String, String)

        LoadXDocmuent(Pit)
        ProcessNamespaces(RootNode)
        ' The // search finds the section anywhere in the document, not only directly under the
        ' root.
        Dim ResNode As XElement = xd.XPathSelectElement("//def:Application.Resources", xn)
        If ResNode IsNot Nothing Then
            Call Me.GetDeclaredResources(ResNode, ApplicationResourcesMap)
        End If

        FreeSomeStuff()
    End Sub

    Public Sub CheckApplicationResources(ByVal MLProject As clsProject)
        Dim ResNode As XElement
        Dim AppPit As ProjectItem

        mFoc = Nothing
        mCompName = Nothing
        mMLProject = MLProject

        AppPit = MLProject.GetApplicationDefinitionPit()
        ' Projects without an application definition return before anything is loaded.
        If AppPit Is Nothing Then
            Return
        End If

        LoadXDocmuent(AppPit)
        ProcessNamespaces(RootNode)

        ResNode = xd.XPathSelectElement("//def:Application.Resources", xn)
        If ResNode IsNot Nothing Then
            ResNode.XPathSelectElement(KeyMlPath, xn)
            ResNode.XPathSelectElement(KeyRsPath, xn)
        End If
        FreeSomeStuff()
        Exit Sub
    End Sub  ' From CheckApplicationResources()

    ''' <summary>
    ''' Ensures the file declares a resource of the generated ml_resources type. It looks in the
    ''' root's Resources section for a resource whose key ends in "_ml", creating the section when
    ''' it is missing. When there is no such resource it adds &lt;res:BaseName
    ''' x:Key="BaseName_ml"/&gt; and saves.
    ''' </summary>
    Public Sub CheckAndAddMlResources(ByVal foc As clsFormOrControl, _
                                      ByVal BaseName As String)
        Dim Node As XElement = Nothing
        Dim OuterNode As XElement

        mFoc = foc
        mCompName = mFoc.InternalName
        mMLProject = mFoc.MLProject

        Try
            Log("CheckAndAddMlResources: {0}", mCompName)
            LoadXDocmuent(foc.MainPit)
            ProcessNamespaces(RootNode)
            Dim RootName As String = RootNode.Name.LocalName
            ' The section is the root's property element; for example, root Window gives
            ' "//def:Window.Resources".
            Dim Path As String = "//def:" + RootName + ".Resources"
            OuterNode = xd.XPathSelectElement(Path, xn)
            If OuterNode IsNot Nothing Then
                ' KeyEndsWithMlPath compares the last three characters of the key: for
                ' "Strings_ml" (10 characters) the substring from position 8 is "_ml".
                Node = OuterNode.XPathSelectElement(KeyEndsWithMlPath, xn)
            Else
                OuterNode = New XElement(xdef + (RootName + ".Resources"))
                ' AddFirst places the new section before the root's other content; it is saved
                ' together with the resource added below, which always follows because Node is
                ' still Nothing.
                RootNode.AddFirst(OuterNode)
            End If

            If Node Is Nothing Then
                ' The x namespace is needed for the x:Key attribute written below.
                Check_x_Namespace()
                Dim ns As XNamespace = String.Format("clr-namespace:{0}.ml_resources", mMLProject.RootNamespace)
                Node = New XElement(ns + BaseName)
                ' Declaring xmlns:res on the new element itself binds a prefix to the element's
                ' namespace without changing the root.
                Node.SetAttributeValue(xd.Root.GetNamespaceOfPrefix("xmlns") + "res", ns)
                ' Example: BaseName "Strings" gives x:Key="Strings_ml", which the
                ' KeyEndsWithMlPath search finds next time, so no second resource is added.
                Node.SetAttributeValue(xx + "Key", BaseName + "_ml")
                OuterNode.Add(Node)
                SaveXmlDocument(foc.MainPit)
            End If
            FreeSomeStuff()
            Log("CheckAndAddMlResources done: {0}", mCompName)
        Catch ex As Exception
            Using f As New frmError
                f.ShowError(ex, String.Format("Error adding ml_resources resource to XAML file {0}", mCompName))
            End Using
        End Try
    End Sub

    ''' <summary>
    ''' Prepares, for Windows Store apps, the map that GetInferredAttributes and AddTextNodeWithText
    ''' receive: each translatable row of the named-resources component is split at its first dot
    ''' into a Uid and a property name. It must run before such a project is scanned; for other
    ''' projects the map is set to Nothing.
    ''' </summary>
    Public Sub GetResourcesForWindowsStoreScan(ByVal MLProject As clsProject)
        Dim SingleComponentNode As clsLanguageGridRow
        Dim NodeList As List(Of clsLanguageGridRow)

        If MLProject.WindowsStoreApp Then
            Static cr() As Char = New Char() {"."c}
            ' False disallows duplicate values, so an identical (property, text) pair under one
            ' Uid is stored once. The map exists, even if empty, before the early exit below, so
            ' ContainsKey calls during the scan still work.
            ResourcesForWindowsStoreScan = New MultiDictionary(Of String, Tuple(Of String, String))(False)
            SingleComponentNode = FindComponentInResourcesTreeByInternalName( _
                MLProject, _
                MLProject.FileForNamedResources _
            )
            If SingleComponentNode Is Nothing Then
                Exit Sub
            End If
            NodeList = New List(Of clsLanguageGridRow)

            GetTranslatableNodes(SingleComponentNode.Nodes, NodeList)
            For Each nd As clsLanguageGridRow In NodeList
                ' Example: FullName "ML_0003.Text" gives Uid "ML_0003" and property "Text"; the
                ' limit of 2 keeps any further dots in the property part, and names without a dot
                ' are skipped.
                Dim SplitResult() As String = nd.FullName.Split(cr, 2)
                If SplitResult.Length = 2 Then
                    Dim UidName As String = SplitResult(0)
                    Dim SimpleName As String = SplitResult(1)
                    Dim Text As String = nd.OriginalText
                    ResourcesForWindowsStoreScan.Add( _
                        UidName, _
                        New Tuple(Of String, String)(SimpleName, Text) _
                    )
                End If
            Next
        Else
            ResourcesForWindowsStoreScan = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Drops the Windows Store map after a scan, so it has to be prepared again for the next one.
    ''' </summary>
    Public Sub PostScan()
        ResourcesForWindowsStoreScan = Nothing
    End Sub

    ''' <summary>
    ''' Fills the project's prefix map and xn from the root's declarations. It needs loaded metadata
    ''' and a loaded document, and must precede any XPath query that uses the file's prefixes.
    ''' </summary>
    Private Sub ProcessNamespaces(ByVal RootNode As XElement)
        mMLProject.MetaData.CreatePrefixClrMap()
        Log("Calling AddNamespaces() for root node")
        AddNamespaces(RootNode)
    End Sub

    ''' <summary>
    ''' The parameter shadows the RootNode field and may be a nested element: ProcessNode and
    ''' GetDeclaredResources call this for elements whose prefix is not yet mapped, so declarations
    ''' made below the root are registered too.
    ''' </summary>
    Private Sub AddNamespaces(ByVal RootNode As XElement)
        If RootNode Is Nothing Then
            Log("AddNamespaces(): Ignoring RootNode=Nothing")
        ElseIf RootNode.Attributes Is Nothing Then
            Log("AddNamespaces(): Ignoring RootNode.Attributes=Nothing")
        Else
            For Each Attr As XAttribute In RootNode.Attributes
                ' Only xmlns:prefix declarations reach this branch; the default xmlns attribute
                ' has no namespace and is handled further down.
                If RootNode.GetPrefixOfNamespace(Attr.Name.Namespace) = "xmlns" Then
                    If Attr.Value.StartsWith("clr-namespace:") Then
                        ' clr-namespace:System.Windows;assembly=ReachFramework 
                        Dim Vals() As String = Attr.Value.Split(mDelimiterSemiColon)
                        ' Example: "clr-namespace:System.Windows;assembly=ReachFramework" gives
                        ' clrns "System.Windows", and the loop gives Assy "ReachFramework"; the
                        ' loop also visits the first part, which never equals "assembly".
                        Dim clrns As String = Vals(0).Split(mDelimiterColon, 2)(1)
                        Dim Assy As String = Nothing
                        If Vals.Length > 1 Then
                            For Each s As String In Vals
                                Dim EqualPos() As String = s.Split(mDelimiterEquals, 2)
                                If EqualPos(0) = "assembly" Then
                                    Assy = EqualPos(1)
                                End If
                            Next
                        End If
                        If Assy IsNot Nothing Then
                            mMLProject.MetaData.AddToPrefixClrMap(Attr.Name.LocalName, clrns, Assy)
                        Else
                            mMLProject.MetaData.AddToPrefixClrMap(Attr.Name.LocalName, clrns)
                        End If
                    ElseIf Attr.Value.StartsWith("using:") Then
                        ' using:System.Windows.Interactivity
                        Dim Vals() As String = Attr.Value.Split(mDelimiterColon, 2)
                        ' Example: "using:System.Windows.Interactivity" gives
                        ' "System.Windows.Interactivity".
                        Dim Ns As String = Vals(1)
                        mMLProject.MetaData.AddToPrefixClrMap(Attr.Name.LocalName, Ns)
                    Else
                        ' Any other value is treated as an XML namespace URI and is checked for
                        ' the two XAML namespaces.
                        HandleXamlNamespace(Attr.Name.LocalName, Attr.Value)
                    End If
                    ' Each prefixed declaration is also registered in xn, so XPath can use the
                    ' same prefix.
                    xn.AddNamespace(Attr.Name.LocalName, Attr.Value)
                ElseIf Attr.Name.Namespace Is XNamespace.None AndAlso Attr.Name.LocalName = "xmlns" Then
                    HandleXamlNamespace("", Attr.Value)
                    ' XPath has no default namespace, so the default namespace is registered under
                    ' the alias def; ProcessNode therefore writes unprefixed elements as def:Name
                    ' in every path it builds.
                    xn.AddNamespace("def", Attr.Value)
                End If
            Next
        End If

        Dim StaticPath As String
        If Xaml_x_Prefix Is Nothing Then
            StaticPath = "\{x:Static (?<value>[^\}]+)\}"
            KeyMlPath = "//*[@x:Key='ml']"
            KeyRsPath = "//*[@x:Key='rs']"
            KeyEndsWithMlPath = "//*['_ml' = substring(@x:Key, string-length(@x:Key) - 2)]"
            Path_StartsWith_x_Name_ML = "//*[starts-with(@x:Name,'ML_')]"
            Path_StartsWith_x_Uid_ML = "//*[starts-with(@x:Uid,'ML_')]"
        ElseIf Xaml_x_Prefix.Length = 0 Then
            StaticPath = "\{Static (?<value>[^\}]+)\}"
            KeyMlPath = "//*[@Key='ml']"
            KeyRsPath = "//*[@Key='rs']"
            KeyEndsWithMlPath = "//*['_ml' = substring(@Key, string-length(@Key) - 2)]"
            Path_StartsWith_x_Name_ML = "//*[starts-with(@Name,'ML_')]"
            Path_StartsWith_x_Uid_ML = "//*[starts-with(@Uid,'ML_')]"
        Else
            StaticPath = "\{" + Xaml_x_Prefix + ":Static (?<value>[^\}]+)\}"
            KeyMlPath = "//*[@" + Xaml_x_Prefix + ":Key='ml']"
            KeyRsPath = "//*[@" + Xaml_x_Prefix + ":Key='rs']"
            KeyEndsWithMlPath = "//*['_ml' = substring(@" + Xaml_x_Prefix + ":Key, string-length(@" + Xaml_x_Prefix + ":Key) - 2)]"
            Path_StartsWith_x_Name_ML = "//*[starts-with(@" + Xaml_x_Prefix + ":Name,'ML_')]"
            Path_StartsWith_x_Uid_ML = "//*[starts-with(@" + Xaml_x_Prefix + ":Uid,'ML_')]"
        End If
        ' Rebuilt on each call, so the pattern uses the x prefix known at that moment; for
        ' example, "{x:Static ml:MultiLang._12}" captures "ml:MultiLang._12".
        RegExMarkupExtensionStatic = New Regex(StaticPath, RegexOptions.IgnoreCase)

    End Sub  ' From AddNamespaces()

    ''' <summary>
    ''' Tracks the two XAML namespaces: the presentation URI sets Xaml_def_Prefix and xdef, and the
    ''' language URI sets Xaml_x_Prefix and xx. Both URIs are compared case-insensitively, and
    ''' prefixes are looked up on the root element.
    ''' </summary>
    Private Sub HandleXamlNamespace(ByVal Prefix As String, ByVal uri As String)
        mMLProject.MetaData.CopyFromXmlClrMapToPrefixClrMap(Prefix, uri, mMLProject.WindowsStoreApp)
        If String.Compare(uri, "http://schemas.microsoft.com/winfx/2006/xaml/presentation", True) = 0 Then
            'xmlns:p="http://schemas.microsoft.com/winfx/2006/xaml/presentation"
            If IsNullOrEmpty(Prefix) Then
                ' An unprefixed presentation namespace is addressed through the def alias that
                ' AddNamespaces registers for the default namespace.
                Xaml_def_Prefix = "def"
                xdef = RootNode.GetDefaultNamespace()
            Else
                Xaml_def_Prefix = Prefix
                xdef = RootNode.GetNamespaceOfPrefix(Prefix)
            End If
        ElseIf String.Compare(uri, "http://schemas.microsoft.com/winfx/2006/xaml", True) = 0 Then
            'xmlns:x="http://schemas.microsoft.com/winfx/2006/xaml" 
            Xaml_x_Prefix = Prefix
            ' An empty prefix is stored as "" rather than Nothing, which makes AddNamespaces build
            ' unprefixed XPath strings.
            xx = RootNode.GetNamespaceOfPrefix(Prefix)
        End If

    End Sub

    ''' <summary>
    ''' Recursively walks one XML node and adds grid rows for its localizable properties under the
    ''' component row. The arguments carry context down the tree: the nearest known type, the
    ''' property that text under this node sets, the component row, the inherited control name and
    ''' Uid, the parent's XPath, and whether the node lies inside a Resources section. Returns the
    ''' component row for the root call and Nothing otherwise.
    ''' </summary>
    Private Function ProcessNode(ByVal Node As XNode, _
                                 ByVal ParentTypeFullName As String, _
                                 ByVal ParentElementName As String, _
                                 ByVal ParentNode As clsXamlNode, _
                                 ByVal ControlName As String, _
                                 ByVal UidName As String, _
                                 ByVal XPathNode As String, _
                                 ByVal IsXamlResource As Boolean, _
                                 ByVal FormOrControl As clsFormOrControl) As clsLanguageGridRow
        '-----------------------------------------------------------------------------------------
        ProcessNode = Nothing
        Dim CurrentNode As XElement = TryCast(Node, XElement)
        Dim CurrentText As XText = TryCast(Node, XText)
        Dim LineInfo As IXmlLineInfo = Node
        If CurrentNode IsNot Nothing Then

            Dim TypeFullName As String
            Dim TypePrefix As String
            Dim LocalName As String
            Dim AttachedProperty As String
            Dim XpPrefix As String


            ' The prefix under which the element's namespace is declared in scope; unprefixed
            ' elements use "" for the map lookup and "def" for XPath.
            TypePrefix = CurrentNode.GetPrefixOfNamespace(CurrentNode.Name.Namespace)
            XpPrefix = TypePrefix
            LocalName = CurrentNode.Name.LocalName
            TypeFullName = ""
            AttachedProperty = "Content"

            If String.IsNullOrEmpty(TypePrefix) Then
                TypePrefix = ""
                XpPrefix = "def"
            End If

            ' Skipped for the root, whose declarations ProcessNamespaces has already read; a child
            ' with an unknown prefix may declare that prefix on itself.
            If HasContent(ParentTypeFullName) Then
                If Not mMLProject.MetaData.PrefixClrMapContainsKey(TypePrefix) Then
                    Log("Calling AddNamespaces() for node {0}", CurrentNode.Name.LocalName)
                    AddNamespaces(CurrentNode)
                End If
            End If

            If ParentNode Is Nothing Then

                ' Root node

                TypeFullName = mMLProject.MetaData.GetTypeFullNameForPrefixAndTypeName(TypePrefix, LocalName)
                ' Application definitions and flow documents have no localizable GUI, so the scan
                ' ends with Nothing and no component row is made.
                If String.Compare(TypeFullName, "System.Windows.Application", True) = 0 OrElse String.Compare(TypeFullName, "System.Windows.Documents.FlowDocument", True) = 0 Then

                    ' No GUI

                    Exit Function   ' From ProcessNode()()
                End If

                Dim frcn As clsLanguageGridRow = mFoc.MLProject.RootNodeControls
                Dim FilePath As String = FormOrControl.MainFile.RelativePath
                For Each XamlProjectNode As clsLanguageGridRow In frcn.Nodes
                    If XamlProjectNode.NodeType = enumNodeType.ntComponent AndAlso XamlProjectNode.Name = FilePath Then
                        ' This should already be true because AddComponent() is called before this code 
                        ' for all new components at start of GUI scan code.

                        mMLProject.RemoveNodesFromStringIDIndex(XamlProjectNode.Nodes)
                        ' Reusing the existing component row keeps its place in the grid; its old
                        ' children are removed from the string-ID index and from the row, so a
                        ' rescan does not duplicate them.
                        XamlProjectNode.Nodes.Clear()
                        XamlProjectNode.IsHidden = False
                        ParentNode = TryCast(XamlProjectNode, clsXamlNode)
                        Exit For
                    End If
                Next
                If ParentNode Is Nothing Then

                    ' This will happen when new components are added afer the LanguageGrid is created.

                    ParentNode = New clsXamlNode( _
                        enumNodeType.ntComponent, _
                        mFoc.MLProject, _
                        mCompName, _
                        mCompName, _
                        FormOrControl.MainFile _
                    )
                    SetComponentNodeImageControls(ParentNode, TypeFullName)
                    InsertNodeAlphabetically( _
                        frcn.Nodes, _
                        ParentNode _
                    )
                End If
                ParentNode.Collapse()
                ProcessNode = ParentNode

                ' For the root, ExtendXPathWithIndexedElement searches the document and gives, for
                ' example, "/def:Window[1]"; this path is the prefix of every XPath in the file.
                XPathNode = ExtendXPathWithIndexedElement(CurrentNode, XpPrefix, LocalName, "")
                With ParentNode
                    .SimpleName = mCompName
                    .ArrayIndexOrCount = -1 ' a single object, not an array element
                    .ProgID = TypeFullName
                    .XPath = XPathNode
                    If LineInfo IsNot Nothing AndAlso LineInfo.HasLineInfo Then
                        .LineNumber = LineInfo.LineNumber
                        .LinePosition = LineInfo.LinePosition
                    End If
                    ' Length is the length of the concatenated text of the whole element.
                    .Length = CurrentNode.Value.Length
                End With
                ParentNode.SortKey = "B" + mCompName

                If Not mMLProject.WindowsStoreApp Then
                    ' Windows Store roots get no attribute rows.
                    AddAttributeNodes(CurrentNode, ParentNode, TypeFullName, XPathNode, "", Nothing, IsXamlResource)
                End If
            Else
                ' Not root node

                If mMLProject.MetaData.PrefixClrMapContainsKey(TypePrefix) Then
                    ' A property element is named after its parent plus a dot, such as
                    ' <Button.Content> inside <Button>; its children inherit the parent's type and
                    ' set the property named after the dot.
                    If CurrentNode.Parent IsNot Nothing AndAlso LocalName.StartsWith(CurrentNode.Parent.Name.LocalName + ".") Then

                        ' XAML property node

                        Log("XAML property node {0}", LocalName)
                        AttachedProperty = LocalName.Substring(Node.Parent.Name.LocalName.Length + 1)
                        TypeFullName = ParentTypeFullName
                        XPathNode = String.Format( _
                             "{0}/{1}:{2}", _
                             XPathNode, _
                             XpPrefix, _
                             LocalName _
                        )
                        ' A Resources section adds its keys to FileResourcesMap for Binding
                        ' lookups, and everything below it is flagged as a XAML resource.
                        If AttachedProperty = "Resources" Then
                            Call Me.GetDeclaredResources(CurrentNode, FileResourcesMap)
                            IsXamlResource = True
                        End If

                    ElseIf LocalName.Contains(".") Then

                        ' Attached property node


                        Dim s() As String = LocalName.Split(mDelimiterDot, 2)
                        ' Any other dotted name is an attached property element, such as
                        ' <Grid.Row> under a parent other than Grid: the type comes from the part
                        ' before the dot and the property from the part after it. An unknown type
                        ' leaves TypeFullName empty, so text below yields no rows.
                        TypeFullName = mMLProject.MetaData.GetTypeFullNameForPrefixAndTypeName(TypePrefix, s(0))
                        If TypeFullName.Length = 0 Then
                            Log("Could not find type information for attached property {0}{1}{2}", TypePrefix, If(HasContent(TypePrefix), ":", ""), LocalName)
                        End If
                        AttachedProperty = s(1)
                        XPathNode = String.Format("{0}/{1}:{2}", XPathNode, XpPrefix, LocalName)

                    Else
                        ' An object element: text directly inside it sets the type's default
                        ' property, as given by the metadata.
                        TypeFullName = mMLProject.MetaData.GetTypeFullNameForPrefixAndTypeName(TypePrefix, LocalName)
                        If HasContent(TypeFullName) Then

                            ' XAML property Node
                            Log("XAML node {0} type {1}", LocalName, TypeFullName)
                            AttachedProperty = mMLProject.MetaData.DefaultPropertyName(TypeFullName)

                            Dim XNameAttr As XAttribute = CurrentNode.Attribute("Name")
                            Dim XUidAttr As XAttribute = CurrentNode.Attribute(xx + "Uid")
                            Dim XName_Uses_x_Prefix As Boolean = False
                            If XNameAttr Is Nothing AndAlso xx IsNot Nothing Then
                                XNameAttr = CurrentNode.Attribute(xx + "Name")
                                XName_Uses_x_Prefix = True
                            End If
                            ' x:Uid identifies the element; when there is no Name or x:Name, the
                            ' Uid also serves as the control name.
                            If XUidAttr IsNot Nothing Then
                                If XNameAttr IsNot Nothing Then
                                    UidName = XUidAttr.Value
                                    ControlName = XNameAttr.Value
                                Else
                                    UidName = XUidAttr.Value
                                    ControlName = UidName
                                End If
                                ' Example: a Button with x:Uid="ML_0003" under "/def:Window[1]"
                                ' gives "/def:Window[1]/def:Button[@x:Uid="ML_0003"]".
                                XPathNode = String.Format( _
                                    "{0}/{1}:{2}[@{3}:Uid=""{4}""]", _
                                    XPathNode, _
                                    XpPrefix, _
                                    LocalName, _
                                    Xaml_x_Prefix, _
                                    UidName _
                                )
                            Else
                                ' Without x:Uid, a Uid is generated from the project counter; a
                                ' value of 12 gives "ML_0012", the form that GetMaxMLID reads
                                ' back.
                                UidName = String.Format("ML_{0:0000}", mMLProject.NextMLIdForXaml)
                                If XNameAttr IsNot Nothing Then
                                    ControlName = XNameAttr.Value
                                    ' The predicate uses @Name or @x:Name, matching how the name
                                    ' was written; for example, ".../def:TextBox[@x:Name="txt"]".
                                    XPathNode = String.Format( _
                                        "{0}/{1}:{2}[@{3}Name=""{4}""]", _
                                        XPathNode, _
                                        XpPrefix, _
                                        LocalName, _
                                        If(XName_Uses_x_Prefix, Xaml_x_Prefix + ":", ""), _
                                        ControlName _
                                    )
                                Else
                                    ControlName = UidName
                                    ' An element with no name is addressed by its position among
                                    ' same-named siblings, and the generated Uid doubles as its
                                    ' control name.
                                    XPathNode = ExtendXPathWithIndexedElement(CurrentNode, XpPrefix, LocalName, XPathNode)
                                End If
                            End If
                            ' Attribute rows are made only when the built XPath selects this very
                            ' element again; for example, no rows are made when an earlier sibling
                            ' carries the same Name. This keeps later edits through
                            ' XPathInXDocument on the right element. Children are walked either
                            ' way.
                            If xd.XPathSelectElement(XPathNode, xn) IsNot Node Then
                                Log("Skipping node which does not match XPath {0}", XPathNode)
                            Else
                                AddAttributeNodes(CurrentNode, ParentNode, TypeFullName, XPathNode, ControlName, UidName, IsXamlResource)
                            End If
                        End If
                    End If
                Else
                    Log("No entries in Prefix to CLR-Namespace map for {0}", If(HasContent(TypePrefix), TypePrefix, "<empty>"))
                    ' Elements with an unmapped prefix get a positional XPath but no type, so text
                    ' directly under them yields no rows.
                    XPathNode = ExtendXPathWithIndexedElement(CurrentNode, XpPrefix, LocalName, XPathNode)
                End If
            End If

            If AttachedProperty = "Inlines" Then
                ' Only handle singleton inline elements for now
                If CurrentNode.Nodes.Count = 1 Then
                    ' We have no metadata for individual inline elements. We just assume that
                    ' anything with "Text" property can be localized.
                    Dim IsPropertyFound As Boolean = False, CanWrite As Boolean = False, IsObject As Boolean = False, Bindable As Boolean = False
                    ' Example: a TextBlock.Inlines property element holding one text child is
                    ' treated as the TextBlock's Text property, when the metadata lists Text for
                    ' that type.
                    mMLProject.MetaData.PropertyInfo(TypeFullName, "Text", IsPropertyFound, CanWrite, IsObject, Bindable)
                    If IsPropertyFound Then
                        AttachedProperty = "Text"
                    End If
                End If
            End If

            ' Children receive this element's type and property, the same component row and the
            ' extended XPath; for object elements, rows for the element's own attributes are added
            ' before those of its children.
            For Each subnode As XNode In CurrentNode.Nodes
                ProcessNode(subnode, TypeFullName, AttachedProperty, ParentNode, ControlName, UidName, XPathNode, IsXamlResource, FormOrControl)
            Next
            ' Windows Store inferred rows are added after the children, so rows already found in
            ' the subtree take part in the duplicate check.
            GetInferredAttributes(CurrentNode, ParentNode, TypeFullName, XPathNode, ControlName, UidName, IsXamlResource)

        ElseIf CurrentText IsNot Nothing Then

            ' Text
            Log("XAML text node {0}", CurrentText.Value)

            ' Text is considered only when an ancestor type is known and the property it sets is
            ' writable, object-typed or bindable.
            If ParentTypeFullName.Length > 0 Then
                Dim IsPropertyFound As Boolean = False, CanWrite As Boolean = False, IsObject As Boolean = False, Bindable As Boolean = False
                mMLProject.MetaData.PropertyInfo(ParentTypeFullName, ParentElementName, IsPropertyFound, CanWrite, IsObject, Bindable)
                Log("Property {0} Type {1}", ParentElementName, ParentTypeFullName)
                If IsPropertyFound Then
                    If CanWrite OrElse IsObject OrElse Bindable Then
                        ' node() counts children of every kind, so the index is the number of
                        ' preceding sibling nodes plus one; for example, text after one child
                        ' element gives "/node()[2]".
                        Dim XPathFull As String = String.Format( _
                        "{0}/node()[{1}]", _
                        XPathNode, _
                        CurrentText.NodesBeforeSelf.Count + 1 _
                        )
                        Dim PropertyText As String = CurrentText.Value
                        PropertyText = PropertyText.Trim()
                        ' Whitespace is normalized, so "  Hello\n   world " becomes "Hello world";
                        ' text made only of whitespace produces no row.
                        PropertyText = Regex.Replace(PropertyText, "\s+", " ")
                        If HasContent(PropertyText) Then
                            ' Bindable text becomes an inline-element row named Text with a
                            ' freshly generated control name; other text keeps the property name
                            ' and the inherited names.
                            If Bindable Then
                                ' Simple Text element (Ex. crSpErrors.Entries
                                ControlName = String.Format("ML_{0:0000}", mMLProject.NextMLIdForXaml)

                                Dim SimpleName As String = "Text"
                                Dim NewNode As New clsXamlNode( _
                                    enumNodeType.ntSimplePropertyDisabled, _
                                    mFoc.MLProject, _
                                    SimpleName, _
                                    mCompName, _
                                    FormOrControl.MainFile _
                                )

                                NewNode.AddTextNodeInlineElement( _
                                    ParentTypeFullName, _
                                    ControlName, _
                                    ParentElementName, _
                                    PropertyText, _
                                    XPathFull, _
                                    LineInfo, _
                                    PropertyText.Length, _
                                    IsXamlResource _
                                )
                                ' Rows are added directly under the component row, not under a row
                                ' for their element.
                                ParentNode.Nodes.Add(NewNode)
                            Else

                                ' Simple Text element (Ex. clsMLProject.NameSpaceForActiveForms
                                Dim NewNode As New clsXamlNode( _
                                    enumNodeType.ntSimplePropertyDisabled, _
                                    mFoc.MLProject, _
                                    ParentElementName, _
                                    mCompName, _
                                    FormOrControl.MainFile _
                                )

                                NewNode.AddTextNodeWithText( _
                                    ResourcesForWindowsStoreScan, _
                                    ParentTypeFullName, _
                                    ControlName, _
                                    UidName, _
                                    ParentElementName, _
                                    PropertyText, _
                                    XPathFull, _
                                    LineInfo, _
                                    PropertyText.Length, _
                                    IsXamlResource _
                                )
                                ParentNode.Nodes.Add(NewNode)
                            End If
                        End If
                    End If
                End If
            End If
            Log("XAML text node done")
        End If

    End Function  ' From ProcessNode()

    ''' <summary>
    ''' Adds one row per attribute that the metadata knows as a property of TypeFullName, skipping
    ''' Name and Uid in any namespace. Values in markup-extension form are recognised as x:Static,
    ''' Binding or m:Lang references, and plain values give disabled rows holding the literal text.
    ''' </summary>
    Private Sub AddAttributeNodes( _
            ByVal Node As XElement, _
            ByVal ComponentNode As clsXamlNode, _
            ByVal TypeFullName As String, _
            ByVal XPathNode As String, _
            ByVal ControlName As String, _
            ByVal UidName As String, _
            ByVal IsXamlResource As Boolean)
        For Each attr As XAttribute In Node.Attributes
            Dim SimpleName As String = attr.Name.LocalName
            Dim AttributeValue As String = attr.Value
            Dim IsProperty As Boolean = False, CanWrite As Boolean = False, IsObject As Boolean = False, Bindable As Boolean = False
            Dim LineInfo As IXmlLineInfo = attr
            mMLProject.MetaData.PropertyInfo(TypeFullName, SimpleName, IsProperty, CanWrite, IsObject, Bindable)
            If String.Compare(SimpleName, "Name", True) = 0 OrElse String.Compare(SimpleName, "Uid", True) = 0 Then
                Continue For
            End If
            If IsProperty Then
                Log("Property {0}", SimpleName)
                ' The attribute step uses only the local name, for example
                ' ".../def:Button[@Name="ok"]/@Content".
                Dim PropertyXPath As String = XPathNode + "/@" + SimpleName
                ' Only values wrapped in braces count as markup extensions; one that names nothing
                ' known adds no row.
                If AttributeValue.StartsWith("{") AndAlso AttributeValue.EndsWith("}") Then

                    ' Markup extension
                    Log("Detected markup extension {0}", AttributeValue)
                    Dim matchStatic As Match = RegExMarkupExtensionStatic.Match(AttributeValue)
                    If matchStatic.Success Then

                        ' {x:Static mlns:MultiLang._1234}
                        Dim Trimmed As String = matchStatic.Groups("value").Value
                        ' Example: "mlns:MultiLang._1234" splits into "mlns" and
                        ' "MultiLang._1234"; a value without a prefix adds no row.
                        Dim Parts() As String = Trimmed.Split(mDelimiterColon, 2)
                        Log("Matched to static reference {0}", Trimmed)

                        If Parts.Length > 1 Then
                            Dim StringID As Integer = -1, IdMatch As Boolean
                            Dim matchResource As Match = RegExMultiLangResource.Match(Parts(1))
                            If matchResource.Success Then
                                ' {x:Static mlns:MultiLang._1234}
                                IdMatch = Integer.TryParse(matchResource.Groups("id").Value, StringID)
                                If Not IdMatch Then
                                    StringID = -1
                                End If
                                Log("Matched to multilanguage with StringID = {0}", StringID)
                            End If
                            If StringID <> -1 Then
                                Dim NewNode As New clsXamlNode( _
                                    enumNodeType.ntSimpleProperty, _
                                    mFoc.MLProject, _
                                    SimpleName, _
                                    mCompName, _
                                    ComponentNode.File _
                                )
                                NewNode.AddTextNodeWithStringID( _
                                    TypeFullName, _
                                    ControlName, _
                                    UidName, _
                                    SimpleName, _
                                    PropertyXPath, _
                                    StringID, _
                                    LineInfo, _
                                    attr.ToString().Length, _
                                    IsXamlResource, _
                                    clsXamlNode.XamlLocalizationMethod.XStatic _
                                )
                                ComponentNode.Nodes.Add(NewNode)
                                ' x:Static and Binding references mark the project as using the
                                ' older localization style; m:Lang references do not.
                                mMLProject.OldStyleXamlLocalization = True
                            Else
                                ' The prefix is resolved in scope at this element, and the part of
                                ' its namespace name after the first colon, plus the member, names
                                ' the property. For example, "clr-namespace:MyApp.Properties" and
                                ' "Resources.Title" give "MyApp.Properties.Resources.Title".
                                Dim ns As XNamespace = Node.GetNamespaceOfPrefix(Parts(0))
                                If ns Is Nothing Then
                                    Log("Node.GetNamespaceOfPrefix(""{0}"") returned null", Parts(0))
                                Else
                                    Dim PropertyName As String = Nothing
                                    Dim [Default] As String = ns.NamespaceName
                                    Log("Namespace {0} translated to {1}", Parts(0), [Default])
                                    Dim pos As Integer = [Default].IndexOf(":"c)
                                    If pos >= 0 Then
                                        PropertyName = [Default].Substring(pos + 1) + "." + Parts(1)
                                    End If

                                    If PropertyName IsNot Nothing Then
                                        Dim ResourceFile As String = Nothing
                                        Dim ResourceName As String = Nothing
                                        Dim ResourceText As String = Nothing
                                        Dim PropertyFound As Boolean = False

                                        FindStaticProperty2(PropertyName, ResourceFile, ResourceName, ResourceText, PropertyFound)
                                        If PropertyFound Then
                                            Log("Static property {0} translated to text {1}", PropertyName, ResourceText)
                                            Dim NewNode As New clsXamlNode( _
                                                enumNodeType.ntSimpleProperty, _
                                                mFoc.MLProject, _
                                                SimpleName, _
                                                mCompName, _
                                                ComponentNode.File _
                                            )
                                            NewNode.AddTextNodeWithResourceName( _
                                                TypeFullName, _
                                                ControlName, _
                                                UidName, _
                                                ResourceFile, _
                                                ResourceName, _
                                                SimpleName, _
                                                ResourceText, _
                                                PropertyXPath, _
                                                LineInfo, _
                                                attr.ToString().Length, _
                                                IsXamlResource, _
                                                clsXamlNode.XamlLocalizationMethod.XStatic _
                                                )
                                            ComponentNode.Nodes.Add(NewNode)
                                            mMLProject.OldStyleXamlLocalization = True
                                        Else
                                            Log("Static property {0} not found", PropertyName)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Else
                        ' Trans ExGridRss.ColumnHeaders Using="{Binding Path=_75722, Source={StaticResource ml}}"

                        Dim matchBinding As Match = RegExMarkupExtensionBinding.Match(AttributeValue)
                        ' Example from the comment above: Path "_75722" with Source key "ml"
                        ' yields string ID 75722.
                        If matchBinding.Success Then
                            Dim PropertyName As String = matchBinding.Groups("prop").Value ' _75722
                            Dim ResourceKey As String = matchBinding.Groups("key").Value ' ml
                            Log("Matched to binding Property={0}, Key={1}", PropertyName, ResourceKey)
                            Dim StringID As Integer = -1, IdMatch As Boolean
                            ' Only the key ml combined with a path starting with an underscore is
                            ' read as a string ID; a path whose remainder is not numeric falls
                            ' through to the resource-map lookup.
                            If ResourceKey = "ml" AndAlso PropertyName.StartsWith("_") Then
                                IdMatch = Integer.TryParse(PropertyName.Substring(1), StringID)
                                If Not IdMatch Then
                                    StringID = -1
                                End If
                                Log("Matched to multilanguage with StringID = {0}", StringID)
                            End If
                            If StringID <> -1 Then
                                Dim NewNode As New clsXamlNode( _
                                        enumNodeType.ntSimpleProperty, _
                                        mFoc.MLProject, _
                                        SimpleName, _
                                        mCompName, _
                                        ComponentNode.File _
                                        )
                                NewNode.AddTextNodeWithStringID( _
                                    TypeFullName, _
                                    ControlName, _
                                    UidName, _
                                    SimpleName, _
                                    PropertyXPath, _
                                    StringID, _
                                    LineInfo, _
                                    attr.ToString().Length, _
                                    IsXamlResource, _
                                    clsXamlNode.XamlLocalizationMethod.Binding _
                                )
                                ComponentNode.Nodes.Add(NewNode)
                                mMLProject.OldStyleXamlLocalization = True
                            ElseIf FileResourcesMap.ContainsKey(ResourceKey) Then

                                ' A key declared in this file's or the application's resources
                                ' resolves to a type; for example, key "res" mapped to
                                ' "MyApp.Properties.Resources" with path "Title" gives
                                ' "MyApp.Properties.Resources.Title".
                                Dim FullPropertyName As String = FileResourcesMap(ResourceKey) + "." + PropertyName
                                Dim ResourceFile As String = Nothing
                                Dim ResourceName As String = Nothing
                                Dim ResourceText As String = Nothing
                                Dim PropertyFound As Boolean = False

                                Log("Looking for property={0}", FullPropertyName)
                                FindStaticProperty2(FullPropertyName, ResourceFile, ResourceName, ResourceText, PropertyFound)
                                If PropertyFound Then
                                    Log("property={0} translated to {1}", FullPropertyName, ResourceText)
                                    Dim NewNode As New clsXamlNode( _
                                            enumNodeType.ntSimpleProperty, _
                                            mFoc.MLProject, _
                                            SimpleName, _
                                            mCompName, _
                                            ComponentNode.File _
                                            )

                                    NewNode.AddTextNodeWithResourceName( _
                                            TypeFullName, _
                                            ControlName, _
                                            UidName, _
                                            ResourceFile, _
                                            ResourceName, _
                                            SimpleName, _
                                            ResourceText, _
                                            PropertyXPath, _
                                            LineInfo, _
                                            attr.ToString().Length, _
                                            IsXamlResource, _
                                            clsXamlNode.XamlLocalizationMethod.Binding _
                                        )
                                    ComponentNode.Nodes.Add(NewNode)
                                    mMLProject.OldStyleXamlLocalization = True
                                End If
                            End If
                        Else
                            ' Trans fsm.Transactions Using="{m:Lang trTestMatrix}"
                            Dim matchLang As Match = RegExMarkupExtensionLang.Match(AttributeValue)
                            If matchLang.Success Then
                                ' trTestMatrix
                                Dim ResourceKey As String = matchLang.Groups("res").Value
                                Log("Matched to m:Lang resource={0}", ResourceKey)
                                Dim ResourceMap As Dictionary(Of String, clsResourceString) = Nothing
                                Dim ResourceString As clsResourceString = Nothing
                                ' m:Lang keys are looked up only among the project's named
                                ' resources; an unknown key adds no row.
                                If mMLProject.NamespaceResourceMap.TryGetValue(mMLProject.NamespaceForNamedResources, ResourceMap) Then
                                    If ResourceMap.TryGetValue(ResourceKey, ResourceString) Then
                                        Log("Resource {0} translated to text {1}", ResourceKey, ResourceString.Text)
                                        Dim NewNode As New clsXamlNode( _
                                                enumNodeType.ntSimpleProperty, _
                                                mFoc.MLProject, _
                                                SimpleName, _
                                                mCompName, _
                                                ComponentNode.File _
                                            )

                                        NewNode.AddTextNodeWithResourceName( _
                                            TypeFullName, _
                                            ControlName, _
                                            UidName, _
                                            ResourceString.ResourceFile.FileName, _
                                            ResourceKey, _
                                            SimpleName, _
                                            ResourceString.Text, _
                                            PropertyXPath, _
                                            LineInfo, _
                                            attr.ToString().Length, _
                                            IsXamlResource, _
                                            clsXamlNode.XamlLocalizationMethod.MarkupExtension _
                                        )
                                        ComponentNode.Nodes.Add(NewNode)
                                    End If
                                End If

                            End If

                        End If
                    End If
                ElseIf CanWrite OrElse IsObject Then
                    ' Plain values of writable or object properties give disabled rows carrying
                    ' the literal attribute text; properties that are only bindable give no row
                    ' here.
                    If CanWrite Then
                        Log("String property={0} with text {1}", SimpleName, AttributeValue)
                    ElseIf IsObject Then
                        Log("Object property={0} with text {1}", SimpleName, AttributeValue)
                    End If
                    ' Simple Text attribute (Ex. clsMLProject.NameSpaceForActiveForms
                    Dim NewNode As New clsXamlNode( _
                        enumNodeType.ntSimplePropertyDisabled, _
                        mFoc.MLProject, _
                        SimpleName, _
                        mCompName, _
                        ComponentNode.File _
                    )
                    ' ResourcesForWindowsStoreScan is passed on unchanged; it is Nothing unless
                    ' GetResourcesForWindowsStoreScan prepared it for a Windows Store project.
                    NewNode.AddTextNodeWithText( _
                        ResourcesForWindowsStoreScan, _
                        TypeFullName, _
                        ControlName, _
                        UidName, _
                        SimpleName, _
                        AttributeValue, _
                        PropertyXPath, _
                        LineInfo, _
                        attr.ToString().Length, _
                        IsXamlResource _
                    )
                    ComponentNode.Nodes.Add(NewNode)
                End If
            End If
        Next

    End Sub  ' From AddAttributeNodes()

    ''' <summary>
    ''' Windows Store apps only: adds disabled rows for properties that the named resource file
    ''' assigns to the element's Uid (keys such as "ML_0003.Text"), unless an existing row of the
    ''' component already has the same SimpleName.
    ''' </summary>
    Private Sub GetInferredAttributes( _
            ByVal Node As XElement, _
            ByVal ComponentNode As clsLanguageGridRow, _
            ByVal TypeFullName As String, _
            ByVal XPathNode As String, _
            ByVal ControlName As String, _
            ByVal UidName As String, _
            ByVal IsXamlResource As Boolean)

        If mMLProject.WindowsStoreApp Then
            ' Inferred attributes are from WindowsStoreScan.ResourceFiles
            If HasContent(UidName) AndAlso ResourcesForWindowsStoreScan.ContainsKey(UidName) Then
                ' We found inferred attributes.  See if we already have these attributes
                ' added directly with x:Uid.PropertyName in the XAML file.
                For Each t As Tuple(Of String, String) In ResourcesForWindowsStoreScan(UidName)
                    ' Each pair holds the property name and its text from the resource file.
                    Dim SimpleName As String = t.Item1
                    Dim NewText As String = t.Item2
                    Dim FoundDirectInferredAttribute As Boolean = False
                    ' The check compares only SimpleName, across every row already under the
                    ' component row.
                    For Each n As clsLanguageGridRow In ComponentNode.Nodes
                        Dim ChildNode As clsXamlNode = TryCast(n, clsXamlNode)
                        If ChildNode IsNot Nothing AndAlso ChildNode.SimpleName = SimpleName Then
                            FoundDirectInferredAttribute = True
                            Exit For
                        End If
                    Next
                    If Not FoundDirectInferredAttribute Then
                        ' We need to add an inferred attribute with the "Inferred" XamlLocalizationMethod.
                        Dim LineInfo As IXmlLineInfo = Node, Length As Integer = Node.ToString().Length
                        ' Length covers the element's serialized text by default; when the next
                        ' sibling starts on the same line, it is the column distance instead, so
                        ' columns 5 and 40 give 35.
                        If Node.NextNode IsNot Nothing Then
                            Dim NextLineInfo As IXmlLineInfo = Node.NextNode
                            If LineInfo IsNot Nothing AndAlso NextLineInfo IsNot Nothing AndAlso LineInfo.LineNumber = NextLineInfo.LineNumber Then
                                Length = NextLineInfo.LinePosition - LineInfo.LinePosition
                            End If
                        End If
                        Dim NewNode As New clsXamlNode( _
                            enumNodeType.ntSimplePropertyDisabled, _
                            mFoc.MLProject, _
                            SimpleName, _
                            mCompName, _
                            ComponentNode.File _
                        )
                        ' The resource name is the Uid plus the property, for example
                        ' "ML_0003.Text", and the XPath is the element's own path without an
                        ' attribute step.
                        NewNode.AddTextNodeWithResourceName( _
                            TypeFullName, _
                            ControlName, _
                            UidName, _
                            mMLProject.FileForNamedResources, _
                            UidName & "." & SimpleName, _
                            SimpleName, _
                            NewText, _
                            XPathNode, _
                            LineInfo, _
                            Length, _
                            IsXamlResource, _
                            clsXamlNode.XamlLocalizationMethod.Inferred _
                        )
                        ComponentNode.Nodes.Add(NewNode)
                    End If
                Next
            End If

        End If
    End Sub

    ''' <summary>
    ''' Appends "/prefix:Name[i]", where i is the element's 1-based position among same-named
    ''' children of its parent; for example, the third Button gives ".../def:Button[3]". The root is
    ''' looked up from the document and gets [1]. When the element is not found, the path is
    ''' returned unchanged.
    ''' </summary>
    Private Function ExtendXPathWithIndexedElement(ByVal Node As XElement, ByVal XpPrefix As String, ByVal LocalName As String, ByVal XPathNode As String) As String
        Dim parent As XElement = Node.Parent
        If parent IsNot Nothing Then
            Dim [Partial] As String = String.Format("{0}:{1}", XpPrefix, LocalName)
            ' A relative XPath from the parent selects direct children only, in document order; it
            ' needs the prefix registered in xn.
            Dim Elements As IEnumerable(Of XElement) = parent.XPathSelectElements([Partial], xn)
            Dim Count As Integer = Elements.Count
            For i As Integer = 1 To Count
                If Elements(i - 1) Is Node Then
                    XPathNode = String.Format("{0}/{1}:{2}[{3}]", XPathNode, XpPrefix, LocalName, i.ToString)
                    Exit For
                End If
            Next
        Else
            Dim doc As XDocument = Node.Document
            If doc IsNot Nothing Then
                Dim [Partial] As String = String.Format("{0}:{1}", XpPrefix, LocalName)
                Dim Elements As IEnumerable(Of XElement) = doc.XPathSelectElements([Partial], xn)
                Dim Count As Integer = Elements.Count
                For i As Integer = 1 To Count
                    If Elements(i - 1) Is Node Then
                        XPathNode = String.Format("{0}/{1}:{2}[{3}]", XPathNode, XpPrefix, LocalName, i.ToString)
                        Exit For
                    End If
                Next
            End If
        End If
        Return XPathNode
    End Function

    ''' <summary>
    ''' Appends "/text()[i]", where i counts only the text children of the parent; for example, the
    ''' second text node gives ".../text()[2]", the form that XPathInXDocument resolves through
    ''' RegExXPathText.
    ''' </summary>
    Private Function ExtendXPathWithIndexedText(ByVal Text As XText, ByVal XPathNode As String) As String
        Dim parent As XElement = Text.Parent
        If parent IsNot Nothing Then
            Dim pos As Integer = 0
            For Each n As XNode In parent.Nodes
                If TypeOf n Is XText Then
                    pos += 1
                    If n Is Text Then
                        XPathNode = String.Format("{0}/text()[{1}]", XPathNode, pos)
                        Exit For
                    End If
                End If
            Next
        Else
            Dim doc As XDocument = Text.Document
            If doc IsNot Nothing Then
                Dim pos As Integer = 0
                For Each n As XNode In doc.Nodes
                    If TypeOf n Is XText Then
                        pos += 1
                        If n Is Text Then
                            XPathNode = String.Format("{0}/text()[{1}]", XPathNode, pos)
                            Exit For
                        End If
                    End If
                Next
            End If
        End If
        Return XPathNode
    End Function

    ''' <summary>
    ''' Finds the code property named by a full dotted name in the project's code model, derives the
    ''' resx file next to its source file, and reads the resource text under the property's short
    ''' name. PropertyFound stays False when the property or the resx file is missing, or when the
    ''' resx cannot be read.
    ''' </summary>
    Private Sub FindStaticProperty2(ByVal StaticProperty As String, ByRef ResourceFile As String, ByRef ResourceName As String, ByRef PropertyText As String, ByRef PropertyFound As Boolean)

        ResourceFile = Nothing
        ResourceName = Nothing
        PropertyText = Nothing
        PropertyFound = False

        Dim el As CodeElement = RecursiveFindCodeElement( _
            StaticProperty, vsCMElement.vsCMElementProperty, _
            mFoc.MLProject.Project.CodeModel.CodeElements, enumShared.IsNotShared, enumScanClasses.Yes, True, 0 _
        )
        If el IsNot Nothing Then
            Dim FilePath As String = el.ProjectItem.FileNames(0)
            Dim DirectoryName As String = Path.GetDirectoryName(FilePath)
            ' Example: "Resources.Designer.vb" gives "Resources.resx" in the same folder, because
            ' only the part before the first dot is kept.
            Dim FileName As String = Path.GetFileName(FilePath).Split(mDelimiterDot, 2)(0) + ".resx"
            Dim ResxFilePath As String = DirectoryName + "\" + FileName

            If File.Exists(ResxFilePath) Then

                If mResSet IsNot Nothing AndAlso mResxFilePath <> ResxFilePath Then

                    ' Dispose of cached resource set if it is for the wrong resource file 

                    DirectCast(mResSet, IDisposable).Dispose()
                    mResSet = Nothing
                End If

                If mResSet Is Nothing Then
                    Using rr As New ResXResourceReader(ResxFilePath, mFoc.MLProject.TypeResolver)
                        If rr IsNot Nothing Then
                            ' BasePath lets relative file references inside the resx resolve from
                            ' the resx folder.
                            rr.BasePath = DirectoryName
                            ' Read errors are logged and leave mResSet Nothing, so the property is
                            ' reported as not found instead of ending the scan.
                            Try
                                mResSet = New ResourceSet(rr)
                                Log("Resx file opened: {0}", ResxFilePath)
                            Catch ex As Exception
                                mResSet = Nothing
                                Log("Exception reading resx file: {0}", ResxFilePath)
                                Log(ex.GetType().ToString())
                                Log(ex.Message)
                                Log(ex.StackTrace)
                            End Try
                        Else
                            Log("Failed to open resx file: {0}", ResxFilePath)
                        End If
                    End Using
                End If

                If mResSet IsNot Nothing Then

                    ' A defined ResourceSet is an sufficient test to determined PropertyFound = True

                    PropertyFound = True
                    ResourceName = el.Name
                    ResourceFile = FileName
                    ' The property's short name, for example "Title", is the resource key, and the
                    ' result of GetStringFromResourceSet becomes the text.
                    PropertyText = GetStringFromResourceSet(mResSet, el.Name)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the edited document back while keeping the file's original whitespace. It diffs the
    ''' original text against the serialized XDocument, neutralises most whitespace-only deletions,
    ''' and applies the remaining changes as patches to the original text. The result then replaces
    ''' the editor buffer or the file on disk.
    ''' </summary>
    Private Sub SaveXmlDocument(ByVal Pit As ProjectItem)
        ' Tells whether the item is open in an editor view of the given kind; if so, the edit goes
        ' through the editor buffer instead of the file.
        Dim InMemory As Boolean = Pit.IsOpen("{7651A703-06E5-11D1-8EBD-00A0C90F26EA}")
        Dim Enc As Encoding = GetEncoding(Pit.FileNames(0))

        Dim dmp As New DiffMatchPatch.diff_match_patch
        Dim ProjectItemContents As String
        Dim XDocumentContents As String = xd.ToString()
        ' diff_main returns an ordered list of EQUAL, DELETE and INSERT pieces that turns
        ' OriginalText into the serialized document.
        Dim Diffs As List(Of DiffMatchPatch.Diff) = dmp.diff_main(OriginalText, XDocumentContents)
        For i As Integer = 0 To Diffs.Count - 1
            Dim dif As DiffMatchPatch.Diff = Diffs(i)
            ' Whitespace-only deletions become EQUAL, so the original whitespace stays. Two cases
            ' remain deletions: a deletion followed directly by an inserted "_", and a deletion of
            ' exactly one space.
            If dif.operation = DiffMatchPatch.Operation.DELETE AndAlso String.IsNullOrWhiteSpace(dif.text) Then
                If i < Diffs.Count - 1 Then
                    Dim dif2 As DiffMatchPatch.Diff = Diffs(i + 1)
                    If dif2.operation = DiffMatchPatch.Operation.INSERT AndAlso dif2.text = "_" Then
                        Continue For
                    End If
                End If
                If dif.text <> " " Then
                    ' Keep the whitespace of the original document
                    dif.operation = DiffMatchPatch.Operation.EQUAL
                End If
            End If
        Next
        ' Because the EQUAL and DELETE pieces together still spell OriginalText, the patches apply
        ' cleanly to it and carry only the remaining edits.
        Dim patches = dmp.patch_make(Diffs)
        Dim ProjectItemContents2() As Object = dmp.patch_apply(patches, OriginalText)

        ' Element 0 of the patch_apply result is the patched text.
        ProjectItemContents = CStr(ProjectItemContents2(0))

        If InMemory Then
            ' The whole buffer, from start point to end point, is replaced with the new text and
            ' then saved through SaveProjectItem.
            Dim textEdoc As TextDocument = CType(Pit.Document.Object(), TextDocument)
            Dim point As EditPoint = textEdoc.StartPoint.CreateEditPoint()
            point.ReplaceText(textEdoc.EndPoint, ProjectItemContents, Nothing)
            SaveProjectItem(Pit)
        Else
            ' A file that is not open is overwritten directly, using the encoding detected for it.
            System.IO.File.WriteAllText(Pit.FileNames(0), ProjectItemContents, Enc)
        End If
    End Sub

    ''' <summary>
    ''' Sets mMaxMLID to the largest number after "ML_" in Name, x:Name and x:Uid attributes
    ''' anywhere in the document, or to -1 when none exist.
    ''' </summary>
    Private Sub GetMaxMLID()
        Dim Elements As IEnumerable(Of System.Xml.Linq.XElement)

        mMaxMLID = -1

        ' No namespace

        Elements = xd.XPathSelectElements("//*[starts-with(@Name,'ML_')]", xn)
        For Each e As XElement In Elements
            ' Substring(3) drops "ML_", so "ML_0042" gives 42; a suffix that is not a number makes
            ' the conversion throw, which GetMaxMLIdForXamlInFile reports.
            Dim value As Integer = Convert.ToUInt32(e.Attribute("Name").Value.Substring(3))
            If value > mMaxMLID Then
                mMaxMLID = value
            End If
        Next

        ' x:Name and x:Uid are searched only when the x namespace is known.
        If xx IsNot Nothing Then

            ' With x: namespace

            Try
                ' x:Name
                Elements = xd.XPathSelectElements(Path_StartsWith_x_Name_ML, xn)     ' Fails if x: namespace is not defined
            Catch ex As Exception
                Elements = Nothing
            End Try
            If Elements IsNot Nothing Then
                For Each e As XElement In Elements
                    Dim value As Integer = Convert.ToUInt32(e.Attribute(xx + "Name").Value.Substring(3))
                    If value > mMaxMLID Then
                        mMaxMLID = value
                    End If
                Next
            End If
            Try
                ' x:Uid
                Elements = xd.XPathSelectElements(Path_StartsWith_x_Uid_ML, xn)      ' Fails if x: namespace is not defined
            Catch ex As Exception
                Elements = Nothing
            End Try
            If Elements IsNot Nothing Then
                For Each e As XElement In Elements
                    Dim value As Integer = Convert.ToUInt32(e.Attribute(xx + "Uid").Value.Substring(3))
                    If value > mMaxMLID Then
                        mMaxMLID = value
                    End If
                Next
            End If

        End If
    End Sub

    ''' <summary>
    ''' Adds, for each direct child of a resource section that has an x:Key, a mapping from the key
    ''' to the child's CLR type full name. Children without x:Key, with an already present key, or
    ''' with an unresolvable prefix are skipped; nothing happens when the file has no x namespace.
    ''' </summary>
    Public Sub GetDeclaredResources(ByVal ResNode As XElement, _
                                    ByVal ResMap As Dictionary(Of String, String))
        If xx IsNot Nothing Then
            For Each r As XElement In ResNode.Elements
                Dim a As XAttribute = r.Attribute(xx + "Key")
                If a IsNot Nothing Then
                    Dim ResourceKey As String = a.Value
                    ' The first key wins, so entries copied from the application map take
                    ' precedence over file entries with the same key.
                    If Not ResMap.ContainsKey(ResourceKey) Then
                        Dim TypePrefix As String = r.GetPrefixOfNamespace(r.Name.NamespaceName)

                        If IsNullOrEmpty(TypePrefix) Then
                            TypePrefix = ""
                        End If
                        Dim TypeName As String = r.Name.LocalName
                        ' Resource elements may declare their own prefix, as the res declaration
                        ' written by CheckAndAddMlResources does, so an unknown prefix is read
                        ' from the element itself.
                        If Not mMLProject.MetaData.PrefixClrMapContainsKey(TypePrefix) Then
                            Log("Calling AddNamespaces() for node {0}", r.Name.LocalName)
                            AddNamespaces(r)
                        End If
                        If mMLProject.MetaData.PrefixClrMapContainsKey(TypePrefix) Then
                            ' Example: prefix "res" bound to "clr-namespace:MyApp.ml_resources"
                            ' and element Strings give "MyApp.ml_resources.Strings".
                            Dim TypeFullName As String = mMLProject.MetaData.GetFirstClrNamespace(TypePrefix) + "." + TypeName
                            ResMap.Add(ResourceKey, TypeFullName)
                        End If
                    End If
                End If
            Next
        End If
    End Sub

    ' Assume directory is checked out
    Private Sub LoadXDocmuent(ByVal Pit As ProjectItem)
        ' Loads the item's file into OriginalText, xd and RootNode; an open, unsaved editor
        ' document is saved first, so the file on disk holds the current text.
        Dim Document As EnvDTE.Document = Pit.Document

        If Document IsNot Nothing Then
            If Not Document.Saved Then
                Document.Save("")
            End If
        End If

        ' ISO-8859-1 maps each byte to one character, so any file decodes without error, and the
        ' same text is later diffed in SaveXmlDocument.
        OriginalText = System.IO.File.ReadAllText(Pit.FileNames(0), System.Text.Encoding.GetEncoding("ISO-8859-1"))
        ' PreserveWhitespace keeps whitespace nodes, so node() indexes and the save diff match the
        ' file; SetLineInfo supplies the line and column stored in rows.
        xd = XDocument.Parse(OriginalText, LoadOptions.PreserveWhitespace Or LoadOptions.SetLineInfo)

        Dim tr As XmlReader = xd.CreateReader()
        ' The manager starts empty on the reader's name table; AddNamespaces adds the prefixes.
        xn = New XmlNamespaceManager(tr.NameTable)

        RootNode = xd.Root
    End Sub

    ''' <summary>
    ''' Clears the per-document state after a file has been handled; the file-level public methods
    ''' call it at the end of their path without exceptions.
    ''' </summary>
    Private Sub FreeSomeStuff()
        RootNode = Nothing
        xn = Nothing
        xd = Nothing
        xx = Nothing
        Xaml_def_Prefix = Nothing
        Xaml_x_Prefix = Nothing
        RegExMarkupExtensionStatic = Nothing
        KeyMlPath = Nothing
        KeyRsPath = Nothing
        KeyEndsWithMlPath = Nothing
        Path_StartsWith_x_Name_ML = Nothing
        OriginalText = Nothing
    End Sub  ' From FreeSomeStuff()

    Private Sub XPathInXDocument(ByVal xp As String, ByVal xd As XDocument, ByVal xn As XmlNamespaceManager, ByRef element As XElement, ByRef attribute As XAttribute, ByRef text As XText)
        element = Nothing
        attribute = Nothing
        text = Nothing
        Log("Evaluating XPath {0}", xp)
        Dim pos As Integer = xp.LastIndexOf("/@")
        Dim matchText As Match = RegExXPathText.Match(xp)
        Dim matchNode As Match = RegExXPathNode.Match(xp)
        ' Attribute paths are tried first; the paths built here use "[@" inside predicates, so
        ' "/@" marks the final attribute step.
        If pos >= 0 Then
            ' xp = "/ProjectSteps:ProjectStepsTimeline/@Name"
            Dim base As String = xp.Substring(0, pos)
            Dim apt As String = xp.Substring(pos + 2)
            Log("Evaluating XPath {0}", base)
            element = xd.XPathSelectElement(base, xn)
            If element IsNot Nothing Then
                ' A prefixed attribute is resolved against the root's declarations, so "@x:Uid"
                ' becomes the x namespace plus "Uid".
                Dim apx As Integer = apt.IndexOf(":")
                If apx >= 0 Then
                    ' xp = "/ProjectSteps:ProjectStepsTimeline[@name:Name=""name""]/@m:Name"
                    Dim apn As String = apt.Substring(0, apx)
                    Dim atn As String = apt.Substring(apx + 1)
                    attribute = element.Attribute(xd.Root.GetNamespaceOfPrefix(apn) + atn)
                Else
                    attribute = element.Attribute(apt)
                End If
            End If
        ElseIf xp.EndsWith("/text()") Then
            ' A plain /text() selects the element's first text child; 7 is the length of
            ' "/text()".
            Dim base As String = xp.Substring(0, xp.Length - 7)
            Log("Evaluating XPath {0}", base)
            element = xd.XPathSelectElement(base, xn)
            If element IsNot Nothing Then
                For Each nd As XNode In element.Nodes
                    text = TryCast(nd, XText)
                    If text IsNot Nothing Then
                        Exit For
                    End If
                Next
            End If
        ElseIf matchText.Success Then
            Dim base As String = matchText.Groups("base").Value
            ' For "/text()[n]" the n-th text child is returned, counting text nodes only.
            Dim index As Integer = Integer.Parse(matchText.Groups("index").Value)
            Dim CurrentIndex As Integer = 0
            Log("Evaluating XPath {0}", base)
            element = xd.XPathSelectElement(base, xn)
            If element IsNot Nothing Then
                For Each nd As XNode In element.Nodes
                    text = TryCast(nd, XText)
                    If text IsNot Nothing Then
                        CurrentIndex += 1
                        If CurrentIndex = index Then
                            Exit For
                        End If
                    End If
                Next
            End If
        ElseIf matchNode.Success Then
            Dim base As String = matchNode.Groups("base").Value
            Dim index As Integer = Integer.Parse(matchNode.Groups("index").Value)
            Log("Evaluating XPath {0}", base)
            element = xd.XPathSelectElement(base, xn)
            ' For "/node()[n]" the n-th child of any kind is taken: a text child sets text, an
            ' element child replaces element, and an index outside 1 to the child count leaves
            ' text Nothing.
            If element IsNot Nothing AndAlso index > 0 AndAlso index <= element.Nodes.Count Then
                Dim nd As XNode = element.Nodes(index - 1)
                text = TryCast(nd, XText)
                If text Is Nothing Then
                    element = TryCast(nd, XElement)
                End If
            End If
        Else
            ' Any other path is taken as selecting an element.
            element = xd.XPathSelectElement(xp, xn)
        End If
    End Sub  ' From XPathInXDocument()

    ''' <summary>
    ''' Declares xmlns:x on the root and sets xx when no XAML language namespace has been recorded,
    ''' so x:Name, x:Uid and x:Key can be written; once one has been recorded, under any prefix,
    ''' nothing changes.
    ''' </summary>
    Private Sub Check_x_Namespace()
        If Xaml_x_Prefix Is Nothing Then
            Xaml_x_Prefix = "x"
            RootNode.SetAttributeValue(xd.Root.GetNamespaceOfPrefix("xmlns") + Xaml_x_Prefix, "http://schemas.microsoft.com/winfx/2006/xaml")
            xx = RootNode.GetNamespaceOfPrefix(Xaml_x_Prefix)
        End If
    End Sub  ' From Check_x_Namespace()

    ''' <summary>
    ''' Adds x:Uid (UID mode) or x:Name (Name mode) from the row when the element has none, and
    ''' returns True when it wrote one. In Name mode an existing Name or x:Name counts. The root
    ''' element has no parent, so it is never changed.
    ''' </summary>
    Private Function MakeSureElementHasName(ByVal ElementNode As XElement, ByVal XamlNode As clsXamlNode, ByVal Mode As NameOrUID) As Boolean
        MakeSureElementHasName = False
        If ElementNode Is Nothing _
        OrElse ElementNode.Parent Is Nothing _
        OrElse ElementNode.Parent.NodeType = XmlNodeType.Document Then
            ' Rule out these phantom elements with a parent node.

            Exit Function
        End If

        Select Case Mode
            Case NameOrUID.UID
                If ElementNode.Attribute(xx + "Uid") Is Nothing Then
                    ElementNode.SetAttributeValue(xx + "Uid", XamlNode.Uid)
                    MakeSureElementHasName = True
                End If
            Case NameOrUID.Name
                Dim Att As XAttribute = ElementNode.Attribute("Name")
                If Att Is Nothing Then
                    Att = ElementNode.Attribute(xx + "Name")
                End If
                If Att Is Nothing Then
                    ElementNode.SetAttributeValue(xx + "Name", XamlNode.ControlName)
                    MakeSureElementHasName = True
                End If
        End Select

    End Function

    ''' <summary>
    ''' For a text row of an Inlines property, replaces the text with a Run element in the
    ''' presentation namespace. The Run holds the row's original text and carries x:Uid (Windows
    ''' Store) or x:Name, and the method returns True when it did this. Through the ByRef arguments
    ''' the caller continues with the Run's text and the Run itself.
    ''' </summary>
    Private Function TransformInlineElement(ByVal XamlNode As clsXamlNode, ByRef PropertyText As XText, ByRef ParentElement As XElement) As Boolean
        Dim XPathNode As String
        TransformInlineElement = False
        If XamlNode.SimpleName = "Inlines" AndAlso PropertyText IsNot Nothing Then
            XPathNode = Nothing
            ParentElement = New XElement(xdef + "Run")
            If mMLProject.WindowsStoreApp Then
                ParentElement.SetAttributeValue(xx + "Uid", XamlNode.Uid)
                ' Example: Uid "ML_0005" gives "/def:Run[@x:Uid="ML_0005"]/node()[1]", written
                ' with the file's own prefixes.
                XPathNode = String.Format("/{0}:Run[@{1}:Uid=""{2}""]/node()[1]", Xaml_def_Prefix, Xaml_x_Prefix, XamlNode.Uid)
            Else
                ParentElement.SetAttributeValue(xx + "Name", XamlNode.ControlName)
                XPathNode = String.Format("/{0}:Run[@{1}:Name=""{2}""]/node()[1]", Xaml_def_Prefix, Xaml_x_Prefix, XamlNode.ControlName)

            End If
            ParentElement.Value = XamlNode.OriginalText
            PropertyText.AddAfterSelf(ParentElement)
            PropertyText.Remove()
            PropertyText = DirectCast(ParentElement.Nodes(0), XText)
            ' The row's trailing "/node()[n]" is replaced by that fragment, so
            ' ".../def:TextBlock[1]/node()[1]" becomes
            ' ".../def:TextBlock[1]/def:Run[@x:Name="ML_0005"]/node()[1]", and the row now stands
            ' for the Run's Text property.
            XamlNode.XPath = RegExXPathNodeReplace.Replace(XamlNode.XPath, XPathNode)
            XamlNode.SimpleName = "Text"
            TransformInlineElement = True
        End If
    End Function  ' From TransformInlineElement()

End Class
