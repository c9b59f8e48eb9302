' Defines the row types of the language grid, each a clsLanguageGridRow specialised for one kind
' of source: whole components, form controls, HTML strings, Razor strings, program-source strings
' and XAML properties. Most subclasses put a node-info object into the base row's
' mAssociatedObject and expose its fields through pass-through properties. clsXamlNode builds on
' clsControlsNodeBase. Every XAML entry point derives names, sort key and position through
' AddTextNodeBase_Ex. Most of them then decide the node type and string ID by consulting the
' project's ProjectInfo and TranslationStore, adding or updating entries there.
Imports System.Xml
Imports Wintellect.PowerCollections

''' <summary>
''' Row for a whole component; it passes Nothing as the associated object to the base row and adds
''' no data of its own.
''' </summary>
Friend Class clsComponentNode
    Inherits clsLanguageGridRow

    Sub New(ByVal NType As enumNodeType, _
            ByVal Project As clsProject, _
            ByVal Name As String, _
            ByVal ComponentName As String, _
            ByVal FileObject As clsFile)
        MyBase.New(NType, Project, Name, ComponentName, FileObject, Nothing)
    End Sub

End Class

''' <summary>
''' Control row with no members of its own; all its control data comes from clsControlsNodeBase.
''' </summary>
Friend Class clsControlsNode
    Inherits clsControlsNodeBase

    Sub New(ByVal NType As enumNodeType, _
            ByVal Project As clsProject, _
            ByVal Name As String, _
            ByVal ComponentName As String, _
            ByVal FileObject As clsFile)
        MyBase.New(NType, Project, Name, ComponentName, FileObject)
    End Sub

End Class

''' <summary>
''' Base for control-property rows; the properties below read and write a ControlsNodeInfo held in
''' mAssociatedObject, and the CType in NodeInfo throws if that field is ever set to another type.
''' </summary>
Friend Class clsControlsNodeBase
    Inherits clsLanguageGridRow

    Sub New(ByVal NType As enumNodeType, _
            ByVal Project As clsProject, _
            ByVal Name As String, _
            ByVal ComponentName As String, _
            ByVal FileObject As clsFile)
        MyBase.New(NType, Project, Name, ComponentName, FileObject, Nothing)
        ' Done after the base constructor, which received Nothing; the pass-through properties
        ' below depend on this object being present.
        mAssociatedObject = New ControlsNodeInfo
    End Sub

    Public ReadOnly Property NodeInfo() As ControlsNodeInfo
        Get
            Return CType(mAssociatedObject, ControlsNodeInfo)
        End Get
    End Property

    Public Property SimpleName() As String
        Get
            Return NodeInfo.SimpleName
        End Get
        Set(ByVal value As String)
            NodeInfo.SimpleName = value
        End Set
    End Property

    Public Property ArrayIndexOrCount() As Integer
        Get
            Return NodeInfo.ArrayIndexOrCount
        End Get
        Set(ByVal value As Integer)
            NodeInfo.ArrayIndexOrCount = value
        End Set
    End Property


    ''' <summary>
    ''' Resource Name
    ''' </summary>
    ''' <remarks>
    ''' This is the result of a component scan that detects how the present value of the
    ''' control property is actually taken from a resource. This information comes on 
    ''' in replacement of the information of the ControlPropertyInfo. If for a certain
    ''' control the present value was taken from a named resource, we do not have the
    ''' ControlPropertyInfo; in this case return a value from _ResourceNameFromScan. 
    ''' The scan does not Detect the StringIDs, therefore we do not expect to find the
    ''' string IDs anywhere in the code, and no detected string ID should be stored in the 
    ''' ControlPropertyInfo. 
    ''' </remarks>
    Public Property ResourceName As String
        Get
            Dim s As String
            ' A property stored in ProjectInfo under ComponentName and FullName takes precedence,
            ' and the scanned name is only a fallback. So the getter may not return what the
            ' setter stored: after setting "btnOk_Content" while ProjectInfo holds an entry with
            ' resource name "X", the getter returns "X".
            Dim pi As IControlProperty = mProject.ProjectInfo.FindProperty(ComponentName, FullName)
            If Not pi Is Nothing Then
                s = pi.ResourceName
            Else
                s = _ResourceNameFromScan
            End If
            Return s
        End Get
        Set(ByVal value As String)
            ' The setter only records the scan result; it does not touch the property stored in
            ' ProjectInfo.
            _ResourceNameFromScan = value
        End Set
    End Property

    ''' <summary>
    ''' Stays Nothing until the ResourceName setter runs; ResourceNameFromScan returns it without
    ''' the ProjectInfo lookup.
    ''' </summary>
    Private _ResourceNameFromScan As String = Nothing
    Friend ReadOnly Property ResourceNameFromScan() As String
        Get
            Return _ResourceNameFromScan
        End Get
    End Property

    Public Property ControlsScanID() As Integer
        Get
            Return NodeInfo.ControlsScanID
        End Get
        Set(ByVal value As Integer)
            NodeInfo.ControlsScanID = value
        End Set
    End Property

    Public Property ProgID() As String
        Get
            Return NodeInfo.ProgID
        End Get
        Set(ByVal value As String)
            NodeInfo.ProgID = value
        End Set
    End Property

    Public Property CompilerName() As String
        Get
            Return NodeInfo.CompilerName
        End Get
        Set(ByVal value As String)
            NodeInfo.CompilerName = value
        End Set
    End Property


End Class

''' <summary>
''' HTML string row whose associated object is the HtmlStringInfo handed to the constructor;
''' DatabaseName and ResourceName read from it, so they throw NullReferenceException if hni was
''' Nothing.
''' </summary>
Friend Class clsHtmlNode
    Inherits clsLanguageGridRow

    Sub New(ByVal NType As enumNodeType, _
            ByVal Project As clsProject, _
            ByVal Name As String, _
            ByVal ComponentName As String, _
            ByVal FileObject As clsFile, _
            ByVal hni As HtmlStringInfo)

        MyBase.New(NType, Project, Name, ComponentName, FileObject, hni)
    End Sub

    Public ReadOnly Property NodeInfo() As HtmlStringInfo
        Get
            Return CType(mAssociatedObject, HtmlStringInfo)
        End Get
    End Property

    Public ReadOnly Property DatabaseName() As String
        Get
            Return NodeInfo.DatabaseName
        End Get
    End Property

    Public ReadOnly Property ResourceName() As String
        Get
            Return NodeInfo.ResourceName
        End Get
    End Property
End Class

''' <summary>
''' Razor string row that stores the outer start and end locations of the string and derives the
''' inner locations from them by node type; it keeps no node-info object.
''' </summary>
Friend Class clsRazorNode
    Inherits clsLanguageGridRow
    'NOTE: it is required to store this info temporarily to assist in accessing 
    ' later on the Parser info in  ProjectInfo
    Dim mOuterPos As Web.Razor.Text.SourceLocation
    Dim mOuterEnd As Web.Razor.Text.SourceLocation

    ''' <summary>
    ''' -1 means no scan ID has been assigned; unlike in clsSourceNode, this value lives on the row
    ''' and not in a node-info object.
    ''' </summary>
    Public Property SourceScanID() As Integer = -1

    Sub New(ByVal NType As enumNodeType, _
            ByVal Project As clsProject, _
            ByVal Name As String, _
            ByVal ComponentName As String, _
            ByVal FileObject As clsFile)
        MyBase.New(NType, Project, Name, ComponentName, FileObject, Nothing)
        ' Razor rows carry no associated object; their data lives in the fields and properties of
        ' this class.
        mAssociatedObject = Nothing
    End Sub
    Sub New(ByVal NType As enumNodeType, _
            ByVal Project As clsProject, _
            ByVal Name As String, _
            ByVal ComponentName As String, _
            ByVal Text As String, _
            ByVal OuterPos As System.Web.Razor.Text.SourceLocation, _
            ByVal OuterEnd As System.Web.Razor.Text.SourceLocation, _
            ByVal FileObject As clsFile)
        ' Chains to the short constructor first, so mAssociatedObject is cleared before the
        ' positions and original text are stored.
        Me.New(NType, Project, Name, ComponentName, FileObject)
        mOuterPos = OuterPos
        mOuterEnd = OuterEnd
        OriginalText = Text
    End Sub

    Public ReadOnly Property OuterPos As Web.Razor.Text.SourceLocation
        Get
            Return mOuterPos
        End Get
    End Property

    Public ReadOnly Property OuterEnd As Web.Razor.Text.SourceLocation
        Get
            Return mOuterEnd
        End Get
    End Property

    Public ReadOnly Property InnerPos As Web.Razor.Text.SourceLocation
        Get
            Dim ip As Web.Razor.Text.SourceLocation
            Select Case NodeType
                Case enumNodeType.ntRazorCodeStringDisabled
                    If IsHiddenString Then
                        ip = New Web.Razor.Text.SourceLocation( _
                        mOuterPos.AbsoluteIndex + 3, _
                        mOuterPos.LineIndex, _
                        mOuterPos.CharacterIndex + 3)
                    Else
                        ip = New Web.Razor.Text.SourceLocation( _
                        mOuterPos.AbsoluteIndex + 1, _
                        mOuterPos.LineIndex, _
                        mOuterPos.CharacterIndex + 1)
                    End If
                Case enumNodeType.ntRazorCodeStringEnabled
                    ip = mOuterPos
                Case enumNodeType.ntRazorHtmlStringDisabled
                    ip = mOuterPos
                Case enumNodeType.ntRazorHtmlStringEnabled
                    ip = New Web.Razor.Text.SourceLocation( _
                    mOuterPos.AbsoluteIndex + 1, _
                    mOuterPos.LineIndex, _
                    mOuterPos.CharacterIndex + 1)
                Case Else
                    ip = mOuterPos
            End Select
            Return ip
        End Get
    End Property


    ''' <summary>
    ''' Counterpart of InnerPos for the end. Disabled code strings move back 3 or 1 characters
    ''' depending on IsHiddenString. Every other node type, enabled HTML strings included, ends at
    ''' the outer end. Example: an outer end of (120, 4, 30) for a non-hidden disabled code string
    ''' gives (119, 4, 29).
    ''' </summary>
    Public ReadOnly Property InnerEnd As Web.Razor.Text.SourceLocation
        Get
            Dim ie As Web.Razor.Text.SourceLocation
            Select Case NodeType
                Case enumNodeType.ntRazorCodeStringDisabled
                    If IsHiddenString Then
                        ie = New Web.Razor.Text.SourceLocation( _
                            mOuterEnd.AbsoluteIndex - 3, _
                            mOuterEnd.LineIndex, _
                            mOuterEnd.CharacterIndex - 3)
                    Else
                        ie = New Web.Razor.Text.SourceLocation( _
                         mOuterEnd.AbsoluteIndex - 1, _
                            mOuterEnd.LineIndex, _
                            mOuterEnd.CharacterIndex - 1)
                    End If
                Case enumNodeType.ntRazorCodeStringEnabled
                    ie = mOuterEnd
                Case enumNodeType.ntRazorHtmlStringDisabled
                    ie = mOuterEnd
                Case enumNodeType.ntRazorHtmlStringEnabled
                    ie = mOuterEnd
                Case Else
                    ie = mOuterEnd
            End Select
            Return ie
        End Get
    End Property

    ''' <summary>
    ''' Replaces both outer locations; InnerPos and InnerEnd follow automatically because they are
    ''' computed on each read, while OriginalText is left unchanged.
    ''' </summary>
    Public Sub SetPositions(OuterPos As Web.Razor.Text.SourceLocation, OuterEnd As Web.Razor.Text.SourceLocation)
        Me.mOuterPos = OuterPos
        Me.mOuterEnd = OuterEnd
    End Sub
End Class

''' <summary>
''' Row for a string found in program source; line, scan and function data are kept in a
''' SourceNodeInfo created by the constructor, while IsInterpolatedString, IsController and
''' ParserInfo are stored on the row itself.
''' </summary>
Friend Class clsSourceNode
    Inherits clsLanguageGridRow

        Public Property IsInterpolatedString() As Boolean = False
        Public Property IsController() As Boolean = False
        Public Property ParserInfo() As SubStringInfo = Nothing

    Sub New(ByVal NType As enumNodeType, _
            ByVal Project As clsProject, _
            ByVal Name As String, _
            ByVal ComponentName As String, _
            ByVal FileObject As clsFile)
        MyBase.New(NType, Project, Name, ComponentName, FileObject, Nothing)
        mAssociatedObject = New SourceNodeInfo
    End Sub

    Public ReadOnly Property NodeInfo() As SourceNodeInfo
        Get
            Return CType(mAssociatedObject, SourceNodeInfo)
        End Get
    End Property
    Public Property LineNumber() As Integer
        Get
            Return NodeInfo.LineNumber
        End Get
        Set(ByVal value As Integer)
            NodeInfo.LineNumber = value
        End Set
    End Property

    Public Property IndexOnLine() As Integer
        Get
            Return NodeInfo.IndexOnLine
        End Get
        Set(ByVal value As Integer)
            NodeInfo.IndexOnLine = value
        End Set
    End Property

    Public Property SourceScanID() As Integer
        Get
            Return NodeInfo.SourceScanID
        End Get
        Set(ByVal value As Integer)
            NodeInfo.SourceScanID = value
        End Set
    End Property

    Public Property FunctionName() As String
        Get
            Return NodeInfo.FunctionName
        End Get
        Set(ByVal value As String)
            NodeInfo.FunctionName = value
        End Set
    End Property

    ''' <summary>
    ''' Stored separately from LineNumber; nothing in this class keeps the two consistent.
    ''' </summary>
    Public Property RelativeLineNumber() As Integer
        Get
            Return NodeInfo.RelativeLineNumber
        End Get
        Set(ByVal value As Integer)
            NodeInfo.RelativeLineNumber = value
        End Set
    End Property

End Class

''' <summary>
''' Row for one localizable XAML property. Control-level data (SimpleName, ProgID, CompilerName,
''' resource name) goes through clsControlsNodeBase. XAML position and identity data sit in the
''' auto-properties below, where -1, an empty XPath and Nothing mark values not yet filled by
''' AddTextNodeBase_Ex.
''' </summary>
Friend Class clsXamlNode
    Inherits clsControlsNodeBase

    ''' <summary>
    ''' Records how a property was found to be localized. AddTextNodeWithResourceName and
    ''' AddTextNodeWithStringID store the caller's value, and AddTextNodeWithText passes Inferred
    ''' when it finds a Windows Store resource. The other paths do not change it.
    ''' </summary>
    Public Enum XamlLocalizationMethod
        None = 0
        XStatic = 1
        Binding = 2
        MarkupExtension = 3
        Inferred = 4
    End Enum

    Public Property LineNumber() As Integer = -1
    Public Property LinePosition() As Integer = -1
    Public Property Length() As Integer = -1
    Public Property IsXamlResource() As Boolean = False
    Public Property XPath() As String = ""
    Public Property Uid As String = Nothing
    Public Property ControlName As String = Nothing
    Public Property LocalizationMethod() As XamlLocalizationMethod = XamlLocalizationMethod.None

    Sub New(ByVal NType As enumNodeType, _
            ByVal Project As clsProject, _
            ByVal Name As String, _
            ByVal ComponentName As String, _
            ByVal FileObject As clsFile)
        MyBase.New(NType, Project, Name, ComponentName, FileObject)
    End Sub

    ''' <summary>
    ''' Entry point for a property that carries a literal value. For Windows Store apps it first
    ''' looks in ResourcesForWindowsStoreScan under UidName for a tuple whose first item equals
    ''' PropertyName. If one is found, its second item replaces the value and the node is built as a
    ''' named resource in FileForNamedResources named Uid.Property, e.g. "okBtn.Content". Otherwise
    ''' the node is built as an unselected, disabled simple property.
    ''' </summary>
    Public Sub AddTextNodeWithText( _
            ByVal ResourcesForWindowsStoreScan As MultiDictionary(Of String, Tuple(Of String, String)), _
            ByVal NodeTypeName As String, _
            ByVal ControlName As String, _
            ByVal UidName As String, _
            ByVal PropertyName As String, _
            ByVal PropertyValue As String, _
            ByVal xp As String, _
            ByVal LineInfo As IXmlLineInfo, _
            ByVal OuterLength As Integer, _
            ByVal IsXamlResource As Boolean)

        Dim StringIsDefined As Boolean = False

        Log("AddTextNodeWithText: XAML Object property {0}={1}", PropertyName, PropertyValue)

        Dim Resource As Tuple(Of String, String)
        If Not StringIsDefined AndAlso _
        MLProject.WindowsStoreApp AndAlso _
        ResourcesForWindowsStoreScan IsNot Nothing AndAlso _
        ResourcesForWindowsStoreScan.ContainsKey(UidName) Then
            ' FirstOrDefault gives Nothing when the Uid has entries but none for this property,
            ' which leaves the literal path in use.
            Resource = ResourcesForWindowsStoreScan(UidName).FirstOrDefault(Function(x) x.Item1 = PropertyName)
            If Resource IsNot Nothing Then
                PropertyValue = Resource.Item2
                StringIsDefined = True
            End If
        End If

        If StringIsDefined Then
            AddTextNodeWithResourceName( _
                    NodeTypeName, _
                    ControlName, _
                    UidName, _
                    MLProject.FileForNamedResources, _
                    UidName & "." & PropertyName, _
                    PropertyName, _
                    PropertyValue, _
                    xp, _
                    LineInfo, _
                    OuterLength, _
                    IsXamlResource, _
                    XamlLocalizationMethod.Inferred)
            ' Returning here keeps the literal-property settings below from overwriting the
            ' named-resource state just set.
            Return
        End If

        AddTextNodeBase( _
                    NodeTypeName, _
                    ControlName, _
                    UidName, _
                    PropertyName, _
                    PropertyValue, _
                    xp, _
                    LineInfo, _
                    OuterLength, _
                    IsXamlResource)

        ' Literal values start unselected and disabled whatever the stored property says.
        Selected = False
        NodeType = enumNodeType.ntSimplePropertyDisabled

        ' FullName was set by AddTextNodeBase above. An existing entry under ComponentName and
        ' FullName supplies the string ID and hidden flag and is itself marked unselected to match
        ' this node; without one the node gets -1 and is not hidden.
        Dim pi As IControlProperty = mProject.ProjectInfo.FindProperty(ComponentName, FullName)
        If Not pi Is Nothing Then
            StringId = pi.StringID
            IsHidden = pi.Hidden
            mProject.ProjectInfo.SetSelected(pi, False)
        Else
            StringId = -1
            IsHidden = False
        End If
    End Sub
    ''' <summary>
    ''' Builds the node for a property whose value comes from a named resource. It links two
    ''' ProjectInfo entries, one under the component and FullName and one under DetectedResourceFile
    ''' and the resource name, to one string ID. The ID comes from the resource-file entry if
    ''' present, else from the component entry, else from a new TranslationStore ID. Missing entries
    ''' are added, and existing ones are updated, unhidden and selected.
    ''' </summary>
    Public Sub AddTextNodeWithResourceName( _
            ByVal NodeTypeName As String, _
            ByVal ControlName As String, _
            ByVal UidName As String, _
            ByVal DetectedResourceFile As String, _
            ByVal DetectedResourceName As String, _
            ByVal PropertyName As String, _
            ByVal PropertyValue As String, _
            ByVal xp As String, _
            ByVal LineInfo As IXmlLineInfo, _
            ByVal OuterLength As Integer, _
            ByVal IsXamlResource As Boolean, _
            ByVal Method As XamlLocalizationMethod)

        Log("AddTextNodeWithResourceName: XAML Object property {0}={1}", PropertyName, PropertyValue)

        AddTextNodeBase( _
                NodeTypeName, _
                ControlName, _
                UidName, _
                PropertyName, _
                PropertyValue, _
                xp, _
                LineInfo, _
                OuterLength, _
                IsXamlResource)

        LocalizationMethod = Method
        Selected = True
        IsHidden = False
        ' Overwrites the name AddTextNodeBase derived. The getter may still return the resource
        ' name of an existing ProjectInfo entry for this FullName, and the lookups and AddProperty
        ' calls below use whatever it returns.
        ResourceName = DetectedResourceName

        NodeType = enumNodeType.ntNamedResourceProperty

        Dim pi1 As IControlProperty = mProject.ProjectInfo.FindProperty(ComponentName, FullName)
        Dim pi2 As IControlProperty = mProject.ProjectInfo.FindProperty(DetectedResourceFile, ResourceName)

        If Not pi2 Is Nothing Then
            StringId = pi2.StringID
        ElseIf Not pi1 Is Nothing Then
            StringId = pi1.StringID
        Else
            StringId = mProject.TranslationStore.NewStringID(String.Empty)
        End If

        ' After these two blocks both entries hold the same StringId; those that already existed
        ' are also unhidden and selected.
        If pi1 Is Nothing Then
            pi1 = mProject.ProjectInfo.AddProperty(ComponentName, FullName, StringId, True, ResourceName, False)
        Else
            mProject.ProjectInfo.SetStringID(pi1, StringId)
            mProject.ProjectInfo.SetHidden(pi1, False)
            mProject.ProjectInfo.SetSelected(pi1, True)
        End If

        If pi2 Is Nothing Then
            pi2 = mProject.ProjectInfo.AddProperty(DetectedResourceFile, ResourceName, StringId, True, ResourceName, False)
        Else
            mProject.ProjectInfo.SetStringID(pi2, StringId)
            mProject.ProjectInfo.SetHidden(pi2, False)
            mProject.ProjectInfo.SetSelected(pi2, True)
        End If
    End Sub

    ''' <summary>
    ''' Builds the node for a property bound to a string ID detected in the XAML. A stored entry
    ''' with the same ID is selected and unhidden. A stored entry with another ID is repointed to
    ''' the detected one if TranslationStore knows it, and otherwise keeps its own ID. With no
    ''' stored entry, a known ID creates one and an unknown ID leaves the node disabled with -1.
    ''' Example: stored 12, detected 40 known to the store gives StringId 40 and ntSimpleProperty.
    ''' </summary>
    Public Sub AddTextNodeWithStringID( _
            ByVal NodeTypeName As String, _
            ByVal ControlName As String, _
            ByVal UidName As String, _
            ByVal PropertyName As String, _
            ByVal xp As String, _
            ByVal DetectedStringID As Integer, _
            ByVal LineInfo As IXmlLineInfo, _
            ByVal OuterLength As Integer, _
            ByVal IsXamlResource As Boolean, _
            ByVal Method As XamlLocalizationMethod)

        Log("AddTextNodeWithStringID: XAML property {0} with detected string ID {1}", PropertyName, DetectedStringID)

        ' An empty value is passed because OriginalText is read from the translation store at the
        ' end instead.
        AddTextNodeBase( _
                NodeTypeName, _
                ControlName, _
                UidName, _
                PropertyName, _
                String.Empty, _
                xp, _
                LineInfo, _
                OuterLength, _
                IsXamlResource)

        LocalizationMethod = Method

        Dim pi As IControlProperty = mProject.ProjectInfo.FindProperty(ComponentName, FullName)
        Dim si As IStringID = mProject.TranslationStore.GetStringID(DetectedStringID)

        If Not pi Is Nothing Then
            If pi.StringID = DetectedStringID Then
                mProject.ProjectInfo.SetSelected(pi, True)
                mProject.ProjectInfo.SetHidden(pi, False)
                NodeType = enumNodeType.ntSimpleProperty
                StringId = DetectedStringID
            ElseIf Not si Is Nothing Then
                mProject.ProjectInfo.SetSelected(pi, True)
                mProject.ProjectInfo.SetHidden(pi, False)
                mProject.ProjectInfo.SetStringID(pi, DetectedStringID)
                NodeType = enumNodeType.ntSimpleProperty
                StringId = DetectedStringID
            Else
                NodeType = enumNodeType.ntSimpleProperty
                StringId = pi.StringID
            End If
        ElseIf Not si Is Nothing Then
            ' pi is Nothing here, so the ResourceName getter falls back to the name
            ' AddTextNodeBase just assigned, such as "btnOk_Content".
            mProject.ProjectInfo.AddProperty(ComponentName, FullName, DetectedStringID, True, ResourceName, False)
            NodeType = enumNodeType.ntSimpleProperty
            StringId = DetectedStringID
        Else
            NodeType = enumNodeType.ntSimplePropertyDisabled
            StringId = -1
        End If

        IsHidden = False
        ' OriginalText becomes the translation in the project's original language for the final
        ' StringId, or empty when there is no ID or no such translation.
        If StringId = -1 Then
            OriginalText = String.Empty
        Else
            Dim tr As ITranslation = mProject.TranslationStore.TranslationForIDAndLang(StringId, MLProject.OriginalIetfTag)
            If Not tr Is Nothing Then
                OriginalText = tr.Text
            Else
                OriginalText = String.Empty
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds a node for an inline XAML element addressed by ControlName, which also serves as its
    ''' Uid. The property name used in a resource CompilerName is fixed to "Text", while FullName
    ''' still uses PropertyName. The node is always left disabled with StringId -1.
    ''' </summary>
    Public Sub AddTextNodeInlineElement( _
        ByVal NodeTypeName As String, _
        ByVal ControlName As String, _
        ByVal PropertyName As String, _
        ByVal PropertyValue As String, _
        ByVal xp As String, _
        ByVal LineInfo As IXmlLineInfo, _
        ByVal OuterLength As Integer, _
        ByVal IsXamlResource As Boolean)

        Dim UidName As String = ControlName

        Log("AddTextNodeInlineElement: XAML Object property {0}={1}", PropertyName, PropertyValue)

        AddTextNodeBase_Ex( _
            NodeTypeName, _
            ControlName, _
            UidName, _
            PropertyName, _
            "Text", _
            PropertyValue, _
            xp, _
            LineInfo, _
            OuterLength, _
            IsXamlResource)

        StringId = -1
        IsHidden = False
        NodeType = enumNodeType.ntSimplePropertyDisabled
    End Sub

    ''' <summary>
    ''' Common case in which the property name used in the compiler expression is PropertyName
    ''' itself.
    ''' </summary>
    Public Sub AddTextNodeBase( _
            ByVal NodeTypeName As String, _
            ByVal ControlName As String, _
            ByVal UidName As String, _
            ByVal PropertyName As String, _
            ByVal PropertyValue As String, _
            ByVal xp As String, _
            ByVal LineInfo As IXmlLineInfo, _
            ByVal OuterLength As Integer, _
            ByVal IsXamlResource As Boolean)

        AddTextNodeBase_Ex( _
            NodeTypeName, _
            ControlName, _
            UidName, _
            PropertyName, _
            PropertyName, _
            PropertyValue, _
            xp, _
            LineInfo, _
            OuterLength, _
            IsXamlResource)
    End Sub

    ''' <summary>
    ''' Fills the name, key and position fields of the node and sets OriginalText to PropertyValue;
    ''' the callers then decide node type, selection and string ID. FullName is set first because
    ''' CompilerName and Name copy it.
    ''' </summary>
    Public Sub AddTextNodeBase_Ex( _
            ByVal NodeTypeName As String, _
            ByVal ControlName As String, _
            ByVal UidName As String, _
            ByVal PropertyName As String, _
            ByVal UsedPropertyName As String, _
            ByVal PropertyValue As String, _
            ByVal xp As String, _
            ByVal LineInfo As IXmlLineInfo, _
            ByVal OuterLength As Integer, _
            ByVal IsXamlResource As Boolean)

        Log("AddTextNodeBase: XAML Object property {0}={1}", PropertyName, PropertyValue)

        If MLProject.WindowsStoreApp Then
            ' We do not want any control names in WindowsStoreApp format which removes the control
            ' name from the ResourceName and FullName
            FullName = UidName & "." & PropertyName
            ResourceName = UidName & "." & PropertyName
        Else
            ' Create the whole FullName and ResourceName
            If ControlName.Length = 0 Then
                ' An empty ControlName means the property belongs to the root object, giving
                ' "Title" and "_this_Title"; otherwise the result is like "btnOk.Content" and
                ' "btnOk_Content". ControlName must not be Nothing, since reading Length would
                ' throw.
                FullName = PropertyName
                ResourceName = "_this_" & PropertyName
            Else
                FullName = ControlName & "." & PropertyName
                ResourceName = ControlName & "_" & PropertyName
            End If
        End If

        ' Finally, we set the Sortkey as the key value used to order the nodes
        If Not LineInfo Is Nothing Then
            If LineInfo.HasLineInfo Then
                SortKey = String.Format("L{0:00000}C{1:0000}", LineInfo.LineNumber, LineInfo.LinePosition)
            End If
        End If

        ' The plain FullName is the default; named resources replace it below for C# and Visual
        ' Basic only, and other languages keep FullName.
        CompilerName = FullName

        ' In case of named resources set the CompilerName
        If IsXamlResource Then
            If MLProject.ProgrammingLanguage = enumProgrammingLanguage.clCSharp Then
                ' e.g. NodeTypeName "Button", Uid "okBtn" and property "Content" give
                ' ((Button)this.FindResourceByName("okBtn")).Content.
                CompilerName = String.Format("(({0})this.FindResourceByName(""{1}"")).{2}", _
                                                  NodeTypeName, _
                                                  UidName, _
                                                  UsedPropertyName)
            ElseIf MLProject.ProgrammingLanguage = enumProgrammingLanguage.clVisualBasic Then
                ' Same expression in VB form:
                ' DirectCast(Me.FindResourceByName("okBtn"),Button).Content.
                CompilerName = String.Format("DirectCast(Me.FindResourceByName(""{1}""),{0}).{2}", _
                                                  NodeTypeName, _
                                                  UidName, _
                                                  UsedPropertyName)
            End If
        End If


        ' Provide the components of the FullName and the ResourceName that will be used in ControlsScan
        SimpleName = PropertyName
        ' Me is required because the parameter of the same name hides the property.
        Me.ControlName = ControlName
        Uid = UidName
        ' -1 because no array index or count applies to these nodes.
        ArrayIndexOrCount = -1
        ProgID = NodeTypeName
        XPath = xp

        ' Finally set also the line info
        If Not LineInfo Is Nothing Then
            If LineInfo.HasLineInfo Then
                LineNumber = LineInfo.LineNumber
                LinePosition = LineInfo.LinePosition
            End If
        End If

        Length = OuterLength
        Me.IsXamlResource = IsXamlResource

        ' Attention now to the Status of the other control property data
        OriginalText = PropertyValue
        ' Reads Selected as it stands before the caller's own assignment; the named-resource path
        ' sets Selected to True only after this method returns.
        If Selected Then
            If IsXamlResource Then MLProject.WPFLocalizedResources = True
        End If
        ' Name mirrors FullName, so it follows the same WindowsStoreApp naming rule.
        Name = FullName
    End Sub

End Class
