' Models one node of a parsed ASP.NET page as a tree: the page root, server tags, their attributes
' and child tags, templates, literal text and inline script blocks, each with its text and its
' line/column spans in the source. Nodes are made only by the shared factory functions and linked
' by AddChild. Tag-level nodes own the resource key, ID and control name, and lower nodes read
' these through their parent chain, which is also walked to build dotted resource and database
' names. Editing follows a fixed order: LoadEditPositions turns stored spans into EnvDTE edit
' points, the insert and remove methods change the buffer through those points, and
' SaveEditPositions reads the moved points back into spans and text and drops them.
Option Explicit On
Option Strict Off

Friend Class HtmlStringInfo
    Private mInnerText As String = ""
    Private mOuterText As String = ""
    Private mOriginalText As String = "" 'Differs from InnerText, as it contains the HTML encoded characters, if any, not the decoded.
    Private mStringType As enumHtmlStringType
    Private mAspNodeType As enumAspNodeType
    Private mTagIdAttribute As String = Nothing
    Private mAttributeName As String = Nothing
    ''' <summary>
    ''' An AbsoluteOffset of zero on the inner or resource key position is treated as "not present"
    ''' by LoadEditPositions and by the comparers.
    ''' </summary>
    Private mOuterPos As PosLineCol      'Line and column char offsets
    Private mOuterEnd As PosLineCol
    Private mInnerPos As PosLineCol
    Private mInnerEnd As PosLineCol
    Private mResKeyPos As PosLineCol
    ''' <summary>
    ''' Edit points exist only between LoadEditPositions and SaveEditPositions, which sets them all
    ''' back to Nothing, so methods that use them must run after a load.
    ''' </summary>
    Private mEpOuterPos As EnvDTE.EditPoint
    Private mEpOuterEnd As EnvDTE.EditPoint
    Private mEpInnerPos As EnvDTE.EditPoint
    Private mEpInnerEnd As EnvDTE.EditPoint
    Private mEpResKeyPos As EnvDTE.EditPoint
    ''' <summary>
    ''' Length of the meta:resourcekey attribute text; zero makes RemoveMetaResourceKey do nothing.
    ''' </summary>
    Private mResKeyLen As Integer = 0
    Private mIndex As Integer = -1
    Private mAspTag As String = Nothing
    Private mType As Type = Nothing
    Private mResourceKeyPresent As Boolean = False
    Private mResourceKey As String = Nothing
    Private mDatabaseControlName As String = Nothing
    ''' <summary>
    ''' Never Nothing; filled only through AddChild, which also sets the child's mParentNode.
    ''' </summary>
    Private mChildNodes As New List(Of HtmlStringInfo)
    ''' <summary>
    ''' Stays Nothing until InitScriptNodes is called.
    ''' </summary>
    Private mScriptNodes As List(Of SubStringInfo) = Nothing
    Private mParentNode As HtmlStringInfo = Nothing
    Private mCanBeTranslated As Boolean = False
    Private mNotOurLiteral As Boolean = False
    Private mInferredText As Boolean = False    'True if the Original text was created, and does not exist in the file.

    ''' <summary>
    ''' Private, so nodes come only from the shared factory functions, which fix the node type and
    ''' the default fields.
    ''' </summary>
    Private Sub New(ByVal AspNodeType As enumAspNodeType)
        mAspNodeType = AspNodeType
    End Sub

    ''' <summary>
    ''' Builds the tree root: a Component node tagged "Page" with all four spans at offset, line and
    ''' column zero and no translatable text; ConvertToMaster can later retag it.
    ''' </summary>
    Public Shared Function NewComponentNode() As HtmlStringInfo
        Return New HtmlStringInfo(enumAspNodeType.Component) With {.mStringType = enumHtmlStringType.NotString, _
                .mInnerText = "", .mOuterText = "", _
                .mAspTag = "Page", _
                .mOuterPos = New PosLineCol(0, 0, 0), .mOuterEnd = New PosLineCol(0, 0, 0), _
                .mInnerPos = New PosLineCol(0, 0, 0), .mInnerEnd = New PosLineCol(0, 0, 0)}
    End Function

    ''' <summary>
    ''' Literal text node whose outer and inner spans are the same range and whose outer text is the
    ''' raw, still encoded text; the attribute name "Text" makes ResourceName end in ".Text".
    ''' </summary>
    Public Shared Function NewBasicText(ByVal InnerText As String, ByVal OriginalText As String, ByVal StartPos As PosLineCol, ByVal EndPos As PosLineCol) As HtmlStringInfo
        Return New HtmlStringInfo(enumAspNodeType.Text) With {.mStringType = enumHtmlStringType.Basic, _
                .mInnerText = InnerText, .mOuterText = OriginalText, _
                .mOriginalText = OriginalText, _
                .mAttributeName = "Text", _
                .mOuterPos = StartPos, .mOuterEnd = EndPos, _
                .mInnerPos = StartPos, .mInnerEnd = EndPos}
    End Function

    ''' <summary>
    ''' Decides translatability from the control type by reflection, then derives StringType from
    ''' it: Basic if translatable, otherwise NotString.
    ''' </summary>
    Public Shared Function NewAspTag(ByVal ASPTag As String, ByVal TagType As Type) As HtmlStringInfo
        Dim TagInfo As New HtmlStringInfo(enumAspNodeType.AspTag) With {.mStringType = enumHtmlStringType.NotString, .mAspTag = ASPTag, .mType = TagType, _
                                .mAttributeName = "Text", _
                                .mCanBeTranslated = False}
        ' With no type, or with a type that has neither a Text property nor the UserControl full
        ' name, the tag stays untranslatable.
        If TagType IsNot Nothing Then
            Dim TextProp As System.Reflection.PropertyInfo = TagType.GetProperty("Text")
            If TextProp IsNot Nothing Then
                ' With WebShowAllProperties set, any String-typed Text property qualifies;
                ' otherwise the decision for that property is passed to IsLocalizableEx.
                If AddInSettings.WebShowAllProperties Then
                    If TextProp.PropertyType Is GetType(String) Then TagInfo.mCanBeTranslated = True
                Else
                    TagInfo.mCanBeTranslated = IsLocalizableEx(TextProp, TagType, "Text")
                End If
            ElseIf String.Compare(TagType.FullName, "System.Web.UI.UserControl", True) = 0 Then
                TagInfo.mCanBeTranslated = True
            End If
        End If
        If TagInfo.mCanBeTranslated Then
            TagInfo.mStringType = enumHtmlStringType.Basic
        Else
            TagInfo.mStringType = enumHtmlStringType.NotString
        End If
        Return TagInfo
    End Function

    ''' <summary>
    ''' Attribute nodes are always Basic and translatable; their positions stay at default until
    ''' SetInnerPositionAndText or SetTagPositionAndText fills them.
    ''' </summary>
    Public Shared Function NewAttributeNode(ByVal AspNodeType As enumAspNodeType, ByVal ASPAttribute As String, ByVal AttributeValue As String) As HtmlStringInfo
        Return New HtmlStringInfo(AspNodeType) With {.mStringType = enumHtmlStringType.Basic, _
                                      .mAttributeName = ASPAttribute, _
                                      .mInnerText = AttributeValue, _
                                      .mCanBeTranslated = True}
    End Function

    ''' <summary>
    ''' Child tags carry the property name in mAttributeName, where TagIs and the name-building
    ''' walks read it.
    ''' </summary>
    Public Shared Function NewChildTagNode(ByVal ASPAttribute As String, ByVal TagType As Type) As HtmlStringInfo
        Return New HtmlStringInfo(enumAspNodeType.AspChildTag) With {.mType = TagType, _
                                          .mStringType = enumHtmlStringType.NotString, _
                                          .mAttributeName = ASPAttribute}
    End Function

    Public Shared Function NewTemplateTag(ByVal TemplateTag As String, ByVal OuterStartPos As PosLineCol, ByVal OuterEndPos As PosLineCol) As HtmlStringInfo
        Return New HtmlStringInfo(enumAspNodeType.Template) With {.mStringType = enumHtmlStringType.NotString, _
                                            .mAspTag = TemplateTag, _
                                            .mOuterPos = OuterStartPos, _
                                            .mOuterEnd = OuterEndPos}
    End Function

    ''' <summary>
    ''' Takes outer and inner spans and texts as given; only FirstChar is interpreted.
    ''' </summary>
    Public Shared Function NewScriptNode(ByVal OuterPos As PosLineCol, ByVal OuterEnd As PosLineCol, _
                                         ByVal InnerPos As PosLineCol, ByVal InnerEnd As PosLineCol, ByVal OuterText As String, ByVal InnerText As String, ByVal FirstChar As Char) As HtmlStringInfo

        Dim ScriptType As enumAspNodeType = enumAspNodeType.Script
        ' "#" gives ScriptHash, "=" gives ScriptEquals, and every other character gives plain
        ' Script; StringType is left at its default value.
        Select Case FirstChar
            Case "#"c
                ScriptType = enumAspNodeType.ScriptHash
            Case "="c
                ScriptType = enumAspNodeType.ScriptEquals
            Case Else   'Includes '-'.
                ScriptType = enumAspNodeType.Script
        End Select
        Return New HtmlStringInfo(ScriptType) With {.mOuterPos = OuterPos, .mOuterEnd = OuterEnd, .mInnerPos = InnerPos, .mInnerEnd = InnerEnd, _
                .mOuterText = OuterText, .mInnerText = InnerText}
    End Function

    ''' <summary>
    ''' Decoded, trimmed form of the inner text, set by the factories, OriginalText,
    ''' SetInnerPositionAndText, SaveEditPositions, InsertTextAttribute or SetInferredText.
    ''' </summary>
    Public ReadOnly Property Text() As String
        Get
            Return mInnerText
        End Get
    End Property

    Public Property OuterText() As String
        Get
            Return mOuterText
        End Get
        Set(ByVal value As String)
            mOuterText = value
        End Set
    End Property

    Public Property OriginalText() As String
        Get
            Return mOriginalText
        End Get
        Set(ByVal Value As String)
            ' Setting the raw text also refreshes Text with the HTML-decoded, trimmed value, e.g.
            ' " Save &amp; Close " becomes "Save & Close"; unlike SetInnerPositionAndText, inner
            ' whitespace is not collapsed.
            mOriginalText = Value
            mInnerText = System.Web.HttpUtility.HtmlDecode(mOriginalText).Trim
        End Set
    End Property
    Public Property StringType() As enumHtmlStringType
        Get
            Return mStringType
        End Get
        Set(ByVal Value As enumHtmlStringType)
            mStringType = Value
        End Set
    End Property

    Public Property TagIdAttribute() As String
        Get
            ' Node types up to AspTag in the enum keep their own ID; any other node asks its
            ' parent, recursively, and gets an empty string when no parent exists. The setter
            ' always writes this node's field, which the getter ignores for lower node types.
            Select Case mAspNodeType
                Case Is <= enumAspNodeType.AspTag
                    Return mTagIdAttribute
                Case Else
                    If mParentNode IsNot Nothing Then
                        Return mParentNode.TagIdAttribute
                    End If
                    Return ""
            End Select
        End Get
        Set(ByVal Value As String)
            mTagIdAttribute = Value
        End Set
    End Property

    Public ReadOnly Property AttributeName() As String
        Get
            Return mAttributeName
        End Get
    End Property

    Public Property LineNumber() As Integer
        Get
            ' Line and column read and write the outer start position only.
            Return mOuterPos.Line
        End Get
        Set(ByVal Value As Integer)
            mOuterPos.Line = Value
        End Set
    End Property

    Public Property ColumnNumber() As Integer
        Get
            Return mOuterPos.Column
        End Get
        Set(ByVal Value As Integer)
            mOuterPos.Column = Value
        End Set
    End Property

    Public Property CanBeTranslated() As Boolean
        Get
            Return mCanBeTranslated
        End Get
        Set(ByVal Value As Boolean)
            mCanBeTranslated = Value
        End Set
    End Property

    Public ReadOnly Property OuterPos() As PosLineCol
        Get
            Return mOuterPos
        End Get
    End Property

    Public ReadOnly Property OuterEnd() As PosLineCol
        Get
            Return mOuterEnd
        End Get
    End Property

    Public ReadOnly Property ResKeyPos() As PosLineCol
        Get
            Return mResKeyPos
        End Get
    End Property

    Public ReadOnly Property ResKeyLen() As Integer
        Get
            Return mResKeyLen
        End Get
    End Property

    Public ReadOnly Property InnerPos() As PosLineCol
        Get
            Return mInnerPos
        End Get
    End Property

    Public ReadOnly Property InnerEnd() As PosLineCol
        Get
            Return mInnerEnd
        End Get
    End Property

    Public ReadOnly Property InnerPosOffset() As Integer
        Get
            Return mInnerPos.AbsoluteOffset
        End Get
    End Property

    Public ReadOnly Property InnerEndOffset() As Integer
        Get
            Return mInnerEnd.AbsoluteOffset
        End Get
    End Property

    Public ReadOnly Property InnerLen() As Integer
        Get
            ' Length in characters of the inner span, e.g. inner start 120 and inner end 125 give
            ' 5.
            Return mInnerEnd.AbsoluteOffset - mInnerPos.AbsoluteOffset
        End Get
    End Property

    Public Property Index() As Integer
        Get
            Return mIndex
        End Get
        Set(ByVal Value As Integer)
            mIndex = Value
        End Set
    End Property

    Public ReadOnly Property Tag() As String
        Get
            ' Same inheritance as TagIdAttribute, but a parentless lower node yields Nothing
            ' rather than an empty string.
            Select Case mAspNodeType
                Case Is <= enumAspNodeType.AspTag
                    Return mAspTag
                Case Else
                    If mParentNode IsNot Nothing Then
                        Return mParentNode.Tag
                    End If
                    Return Nothing
            End Select
        End Get
    End Property

    Public ReadOnly Property Type() As Type
        Get
            Return mType
        End Get
    End Property

    Public Property ResourceKeyPresent() As Boolean
        Get
            ' Inherited from the nearest tag-level ancestor like TagIdAttribute; a parentless
            ' lower node reports False.
            Select Case mAspNodeType
                Case Is <= enumAspNodeType.AspTag
                    Return mResourceKeyPresent
                Case Else
                    If mParentNode IsNot Nothing Then
                        Return mParentNode.ResourceKeyPresent
                    End If
                    Return False
            End Select
        End Get
        Set(ByVal Value As Boolean)
            mResourceKeyPresent = Value
        End Set
    End Property

    Public Property ResourceKey() As String
        Get
            ' Inherited like TagIdAttribute; a parentless lower node gets an empty string.
            Select Case mAspNodeType
                Case Is <= enumAspNodeType.AspTag
                    Return mResourceKey
                Case Else
                    If mParentNode IsNot Nothing Then
                        Return mParentNode.ResourceKey
                    End If
                    Return ""
            End Select
        End Get
        Set(ByVal value As String)
            mResourceKey = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike ResourceKey, reads only this node's own fields, with no parent lookup, and returns
    ''' Nothing unless the key is flagged present. Assigning Nothing clears the present flag; any
    ''' other value sets key and flag together.
    ''' </summary>
    Public Property RealResourceKey() As String
        Get
            If mResourceKeyPresent Then Return mResourceKey
            Return Nothing
        End Get
        Set(ByVal Value As String)
            ResourceKey = Value
            ResourceKeyPresent = (Value IsNot Nothing)
        End Set
    End Property

    ''' <summary>
    ''' Builds a dotted resource name upward: each child tag name is prefixed until the first
    ''' tag-level node, whose ResourceKey is prefixed if non-empty. Example: attribute ForeColor
    ''' under child tag HeaderStyle under a tag with key GridView1Resource1 gives
    ''' "GridView1Resource1.HeaderStyle.ForeColor"; with an empty key it gives
    ''' "HeaderStyle.ForeColor".
    ''' </summary>
    Public ReadOnly Property ResourceName() As String
        Get
            ResourceName = mAttributeName
            Dim Attribute As HtmlStringInfo = Me
            ' An attribute or child tag starts the walk at its parent, so its own name is not
            ' prefixed a second time.
            Select Case Attribute.AspNodeType
                Case enumAspNodeType.AspAttribute, enumAspNodeType.AspChildTag
                    Attribute = Parent
            End Select
            Do While Attribute IsNot Nothing
                Select Case Attribute.AspNodeType
                    Case Is <= enumAspNodeType.AspTag
                        If Not String.IsNullOrEmpty(Attribute.ResourceKey) Then
                            ResourceName = Attribute.ResourceKey & "." & ResourceName
                        End If
                        ' The walk stops at the first tag-level node even when its key is empty,
                        ' so higher ancestors never contribute.
                        Exit Do
                    Case enumAspNodeType.AspChildTag
                        ResourceName = Attribute.AttributeName & "." & ResourceName
                End Select
                Attribute = Attribute.Parent
            Loop
            Return ResourceName
        End Get
    End Property

    Public ReadOnly Property DatabaseNameValid() As Boolean
        Get
            ' AspTag: a present resource key is enough; under a Template parent the answer is
            ' False; otherwise an ID attribute is needed. Types below AspTag need a key or an ID,
            ' and all other types take their parent's answer, or False with no parent.
            Select Case mAspNodeType
                Case enumAspNodeType.AspTag
                    If mResourceKeyPresent Then
                        Return True
                    ElseIf (mParentNode IsNot Nothing) AndAlso (mParentNode.AspNodeType = enumAspNodeType.Template) Then
                        Return False
                    End If
                    Return Not String.IsNullOrEmpty(mTagIdAttribute)
                Case Is < enumAspNodeType.AspTag
                    Return mResourceKeyPresent OrElse (Not String.IsNullOrEmpty(mTagIdAttribute))
                Case Else
                    If mParentNode IsNot Nothing Then
                        Return mParentNode.DatabaseNameValid
                    End If
                    Return False
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Same upward walk as ResourceName, but the tag-level prefix is its DatabaseControlName, still
    ''' added only when that node's ResourceKey is non-empty. Example: the Text attribute of a tag
    ''' with key Label1Resource1 and control name lblTitle gives "lblTitle.Text".
    ''' </summary>
    Public ReadOnly Property DatabaseName() As String
        Get
            DatabaseName = mAttributeName
            Dim Attribute As HtmlStringInfo = Me
            Select Case Attribute.AspNodeType
                Case enumAspNodeType.AspAttribute, enumAspNodeType.AspChildTag
                    Attribute = Parent
            End Select
            Do While Attribute IsNot Nothing
                Select Case Attribute.AspNodeType
                    Case Is <= enumAspNodeType.AspTag
                        If Not String.IsNullOrEmpty(Attribute.ResourceKey) Then
                            DatabaseName = Attribute.DatabaseControlName & "." & DatabaseName
                        End If
                        Exit Do
                    Case enumAspNodeType.AspChildTag
                        DatabaseName = Attribute.AttributeName & "." & DatabaseName
                End Select
                Attribute = Attribute.Parent
            Loop
            Return DatabaseName
        End Get
    End Property

    Public Property DatabaseControlName() As String
        Get
            ' Inherited from the parent chain like ResourceKey.
            Select Case mAspNodeType
                Case Is <= enumAspNodeType.AspTag
                    Return mDatabaseControlName
                Case Else
                    If mParentNode IsNot Nothing Then
                        Return mParentNode.DatabaseControlName
                    End If
                    Return ""
            End Select
        End Get
        Set(ByVal value As String)
            mDatabaseControlName = value
        End Set
    End Property

    Public ReadOnly Property AspNodeType() As enumAspNodeType
        Get
            Return mAspNodeType
        End Get
    End Property

    Public ReadOnly Property ChildNodes() As List(Of HtmlStringInfo)
        Get
            Return mChildNodes
        End Get
    End Property

    ''' <summary>
    ''' True as soon as any child is not a plain AspAttribute, so an InferredAttribute child counts
    ''' too.
    ''' </summary>
    Public ReadOnly Property AnyChildTags() As Boolean
        Get
            Dim Child As HtmlStringInfo
            For Each Child In mChildNodes
                If Child.AspNodeType <> enumAspNodeType.AspAttribute Then Return True
            Next
            Return False
        End Get
    End Property

    Public ReadOnly Property Parent() As HtmlStringInfo
        Get
            Return mParentNode
        End Get
    End Property
    
    Public Property NotOurLiteral() As Boolean
        Get
            Return mNotOurLiteral
        End Get
        Set(ByVal value As Boolean)
            mNotOurLiteral = value
        End Set
    End Property


    Public ReadOnly Property ScriptNodes() As List(Of SubStringInfo)
        Get
            Return mScriptNodes
        End Get
    End Property
    Public ReadOnly Property InferredText() As Boolean
        Get
            Return mInferredText
        End Get
    End Property
    ''' <summary>
    ''' Stores the inner span and raw text, then normalizes Text: HTML-decode, trim, and collapse
    ''' each whitespace run to one space. Example: "Save &amp;amp;" CR LF "   Close" gives "Save
    ''' &amp; Close". A Nothing text leaves both texts empty.
    ''' </summary>
    Public Sub SetInnerPositionAndText(ByVal StartPos As PosLineCol, ByVal EndPos As PosLineCol, ByVal Text As String)
        mInnerPos = StartPos
        mInnerEnd = EndPos
        If Text Is Nothing Then
            mOriginalText = ""
            mInnerText = ""
        Else
            mOriginalText = Text
            mInnerText = System.Web.HttpUtility.HtmlDecode(mOriginalText).Trim
            mInnerText = mInnerText.Trim()
            mInnerText = System.Text.RegularExpressions.Regex.Replace(mInnerText, "\s+", " ")
        End If
    End Sub

    ''' <summary>
    ''' Counts the outer text's characters, skipping line feeds, e.g. "a" CR LF "b" gives 3.
    ''' </summary>
    Public Function OuterTextCharacterCount() As Integer
        Dim Count As Integer = 0
        Dim c As Char
        For Each c In mOuterText
            If c <> ControlChars.Lf Then Count += 1
        Next
        Return Count
    End Function

    Public Function TagIs(ByVal TagName As String) As Boolean
        ' Case-insensitive; a child tag is matched on its attribute name, every other node type on
        ' mAspTag.
        Select Case mAspNodeType
            Case enumAspNodeType.Component, enumAspNodeType.AspTag, enumAspNodeType.Template
                Return String.Compare(mAspTag, TagName, True) = 0
            Case enumAspNodeType.AspChildTag    'Assume that the child tag name equals the attribute name.
                Return String.Compare(mAttributeName, TagName, True) = 0
            Case Else
                Return String.Compare(mAspTag, TagName, True) = 0
        End Select
    End Function

    ''' <summary>
    ''' IsInferred selects InferredAttribute instead of AspAttribute for the new child, which is
    ''' linked to this node before being returned.
    ''' </summary>
    Public Function AddAttribute(ByVal AttributeName As String, ByVal AttributeValue As String, Optional ByVal IsInferred As Boolean = False) As HtmlStringInfo
        Dim NodeType As enumAspNodeType = enumAspNodeType.AspAttribute
        If IsInferred Then NodeType = enumAspNodeType.InferredAttribute
        Dim AttributeInfo As HtmlStringInfo = HtmlStringInfo.NewAttributeNode(NodeType, AttributeName, AttributeValue)
        Me.AddChild(AttributeInfo)
        Return AttributeInfo
    End Function

    ''' <summary>
    ''' Sets the key span directly; InsertMetaResourceKey calls it after SaveEditPositions.
    ''' </summary>
    Public Sub SetResourceKeyPosition(ByVal Pos As PosLineCol, ByVal Length As Integer)
        mResKeyPos = Pos
        mResKeyLen = Length
    End Sub

    ''' <summary>
    ''' Sets only the outer span and outer text; inner values are untouched.
    ''' </summary>
    Public Sub SetTagPositionAndText(ByVal StartPos As PosLineCol, ByVal EndPos As PosLineCol, ByVal Text As String)
        mOuterPos = StartPos
        mOuterEnd = EndPos
        mOuterText = Text
    End Sub

    ''' <summary>
    ''' The only place a parent link is made; adding the same node twice lists it twice.
    ''' </summary>
    Public Sub AddChild(ByVal Child As HtmlStringInfo)
        mChildNodes.Add(Child)
        Child.mParentNode = Me
    End Sub

    ''' <summary>
    ''' Only the tag name changes; node type, spans and children stay.
    ''' </summary>
    Public Sub ConvertToMaster()
        mAspTag = "Master"
    End Sub

    ''' <summary>
    ''' Turns the node into an untranslatable Literal tag with no reflected type; children and spans
    ''' are kept.
    ''' </summary>
    Public Sub ConvertToAspLiteral()
        mStringType = enumHtmlStringType.NotString
        mAspNodeType = enumAspNodeType.AspTag
        mAspTag = "Literal"
        mType = Nothing
    End Sub

    ''' <summary>
    ''' Changes node type and string kind only; tag name and texts stay.
    ''' </summary>
    Public Sub ConvertToHtmlText()
        mStringType = enumHtmlStringType.Basic
        mAspNodeType = enumAspNodeType.Text
    End Sub
    Public Sub ConvertToHtmlResource()
        mStringType = enumHtmlStringType.NotString
        mAspNodeType = enumAspNodeType.ScriptEquals
    End Sub
    ''' <summary>
    ''' Converts stored line/column spans into edit points. The outer pair is always created; the
    ''' inner pair and the key point are created only when their absolute offset is non-zero,
    ''' otherwise set to Nothing.
    ''' </summary>
    Public Sub LoadEditPositions(ByVal ViewWrapper As TextViewWrapper)
        mEpOuterPos = ViewWrapper.EditPointAtLineAndOffset(mOuterPos.Line, mOuterPos.Column)
        mEpOuterEnd = ViewWrapper.EditPointAtLineAndOffset(mOuterEnd.Line, mOuterEnd.Column)
        If mInnerPos.AbsoluteOffset = 0 Then
            mEpInnerPos = Nothing
            mEpInnerEnd = Nothing
        Else
            mEpInnerPos = ViewWrapper.EditPointAtLineAndOffset(mInnerPos.Line, mInnerPos.Column)
            mEpInnerEnd = ViewWrapper.EditPointAtLineAndOffset(mInnerEnd.Line, mInnerEnd.Column)
        End If
        If mResKeyPos.AbsoluteOffset = 0 Then
            mEpResKeyPos = Nothing
        Else
            mEpResKeyPos = ViewWrapper.EditPointAtLineAndOffset(mResKeyPos.Line, mResKeyPos.Column)
        End If
    End Sub

    ''' <summary>
    ''' Requires a prior LoadEditPositions, since the outer points are read unconditionally. The
    ''' edit points follow the text as it is edited, so this rereads their offsets, the outer text
    ''' and, when an inner pair exists, the raw and decoded inner text, then drops every edit point.
    ''' </summary>
    Public Sub SaveEditPositions()
        mOuterPos = New PosLineCol(mEpOuterPos.AbsoluteCharOffset, mEpOuterPos.Line, mEpOuterPos.LineCharOffset)
        mOuterEnd = New PosLineCol(mEpOuterEnd.AbsoluteCharOffset, mEpOuterEnd.Line, mEpOuterEnd.LineCharOffset)
        mOuterText = mEpOuterPos.GetText(mEpOuterEnd)
        If mEpInnerPos IsNot Nothing Then
            mInnerPos = New PosLineCol(mEpInnerPos.AbsoluteCharOffset, mEpInnerPos.Line, mEpInnerPos.LineCharOffset)
            mInnerEnd = New PosLineCol(mEpInnerEnd.AbsoluteCharOffset, mEpInnerEnd.Line, mEpInnerEnd.LineCharOffset)
            mOriginalText = mEpInnerPos.GetText(mEpInnerEnd)
            ' Decoded and trimmed only; inner whitespace is not collapsed here.
            mInnerText = System.Web.HttpUtility.HtmlDecode(mOriginalText).Trim
        End If
        If mEpResKeyPos IsNot Nothing Then
            mResKeyPos = New PosLineCol(mEpResKeyPos.AbsoluteCharOffset, mEpResKeyPos.Line, mEpResKeyPos.LineCharOffset)
        End If
        mEpOuterPos = Nothing
        mEpOuterEnd = Nothing
        mEpInnerPos = Nothing
        mEpInnerEnd = Nothing
        mEpResKeyPos = Nothing
    End Sub

    ''' <summary>
    ''' Marks the key present, then inserts meta:resourcekey="&lt;ResourceKey&gt;" just before the
    ''' tag's closing "/&gt;", "%&gt;" or final single character, with a space before it.
    ''' </summary>
    Public Sub InsertMetaResourceKey(ByVal ViewWrapper As TextViewWrapper, Optional ByVal SelectString As Boolean = True)
        ResourceKeyPresent = True
        LoadEditPositions(ViewWrapper)
        Dim ep As EnvDTE.EditPoint = ViewWrapper.EditPointAtLineAndOffset(mOuterEnd.Line, mOuterEnd.Column)
        ' Steps back over a two-character closing sequence, or over one character for any other
        ' ending.
        If ep.GetText(-2) = "/>" Then
            ep.CharLeft(2)
        ElseIf ep.GetText(-2) = "%>" Then
            ep.CharLeft(2)
        Else
            ep.CharLeft()
        End If
        If ep.GetText(-1) <> " " Then ViewWrapper.Insert(ep, " ")
        ' Captured after the optional space so the recorded span starts at the attribute itself.
        Dim ResKeyOffset As New PosLineCol(ep.AbsoluteCharOffset, ep.Line, ep.LineCharOffset)
        ' Example: key Label1Resource1 gives the 34-character text
        ' meta:resourcekey="Label1Resource1".
        Dim TextToInsert As String = "meta:resourcekey=""" & ResourceKey & """"
        ViewWrapper.Insert(ep, TextToInsert)
        SaveEditPositions()
        ' Set after SaveEditPositions so the new key position and length are not replaced by a
        ' value read back from an older key edit point.
        SetResourceKeyPosition(ResKeyOffset, TextToInsert.Length)
        ' Moves the caret to ep, then extends the selection to where the inserted attribute
        ' starts, before showing the tool window.
        If SelectString Then
            Dim Selection As EnvDTE.TextSelection = ViewWrapper.TextDoc.Selection
            Selection.MoveToLineAndOffset(ep.Line, ep.LineCharOffset)
            Selection.MoveToAbsoluteOffset(ResKeyOffset.AbsoluteOffset, True)
            controlToolWindow.ShowToolWindow()
        End If
    End Sub

    ''' <summary>
    ''' Does nothing when no key length is recorded. Otherwise deletes that many characters at the
    ''' key position, then one preceding space if present, saves positions, and clears the length
    ''' and the present flag.
    ''' </summary>
    Public Sub RemoveMetaResourceKey(ByVal ViewWrapper As TextViewWrapper)
        If mResKeyLen > 0 Then
            LoadEditPositions(ViewWrapper)
            ViewWrapper.Delete(mEpResKeyPos, mResKeyLen)
            If mEpResKeyPos.GetText(-1) = " " Then ViewWrapper.Delete(mEpResKeyPos, -1)
            SaveEditPositions()
            mResKeyLen = 0
            mResourceKeyPresent = False
        End If
    End Sub
    ''' <summary>
    ''' Requires loaded edit positions. Encodes the text, e.g. "Save &amp; Close" becomes "Save
    ''' &amp;amp; Close", writes it into the Text attribute, creating the attribute when the node
    ''' has none, and finally stores both the encoded and the plain text.
    ''' </summary>
    Public Sub InsertTextAttribute(ByVal ViewWrapper As TextViewWrapper, ByVal UnpaddedText As String)
        Dim OriginalText As String = System.Web.HttpUtility.HtmlEncode(UnpaddedText)
        ' No inner edit point means no existing value span, so a new Text="" attribute is built at
        ' the end of the tag.
        If mEpInnerPos Is Nothing Then
            mEpInnerPos = mEpOuterEnd.CreateEditPoint
            ' When "/>" follows the point it is left there; otherwise the point steps back over a
            ' preceding "/>" or over one closing character.
            If mEpInnerPos.GetText(2) <> "/>" Then
                If mEpInnerPos.GetText(-2) = "/>" Then
                    mEpInnerPos.CharLeft(2)
                Else
                    mEpInnerPos.CharLeft()
                End If
            End If
            If mEpInnerPos.GetText(-1) <> " " Then ViewWrapper.Insert(mEpInnerPos, " ")
            ViewWrapper.Insert(mEpInnerPos, "Text=""""")
            ' One step left puts the point between the two quotes, where the inner end point
            ' starts and the value goes.
            mEpInnerPos.CharLeft()
            mEpInnerEnd = mEpInnerPos.CreateEditPoint
            ViewWrapper.Insert(mEpInnerEnd, OriginalText)
        ElseIf mInnerPos.AbsoluteOffset = mInnerEnd.AbsoluteOffset Then
            ViewWrapper.Insert(mEpInnerEnd, OriginalText)
        Else
            ViewWrapper.ReplaceText(mEpInnerPos, mEpInnerEnd, OriginalText, 0)
        End If
        mOriginalText = OriginalText
        mInnerText = UnpaddedText
    End Sub

    ''' <summary>
    ''' Writes the encoded text into the existing inner span, inserting for an empty span and
    ''' replacing otherwise; Text and OriginalText are left as they were until a later
    ''' SaveEditPositions rereads them.
    ''' </summary>
    Public Sub InsertText(ByVal UnpaddedText As String, ByVal ViewWrapper As TextViewWrapper)
        Dim OriginalText As String = System.Web.HttpUtility.HtmlEncode(UnpaddedText)
        If mInnerPos.AbsoluteOffset = mInnerEnd.AbsoluteOffset Then
            ViewWrapper.Insert(mEpInnerEnd, OriginalText)
        Else
            ViewWrapper.ReplaceText(mEpInnerPos, mEpInnerEnd, OriginalText, 0)
        End If
    End Sub

    ''' <summary>
    ''' Requires loaded edit positions; inserts at the outer end when there is no outer text,
    ''' otherwise replaces the whole outer span.
    ''' </summary>
    Public Sub InsertOuterText(ByVal NewText As String, ByVal ViewWrapper As TextViewWrapper)
        If mOuterText.Length = 0 Then
            ViewWrapper.Insert(mEpOuterEnd, NewText)
        Else
            ViewWrapper.ReplaceText(mEpOuterPos, mEpOuterEnd, NewText, 0)
        End If
    End Sub

    ''' <summary>
    ''' Copies the given sub-nodes and stamps each with this node's outer span as its ScriptPos and
    ''' ScriptEnd.
    ''' </summary>
    Public Sub InitScriptNodes(ByVal ParserNodes As IEnumerable(Of SubStringInfo))
        mScriptNodes = New List(Of SubStringInfo)(ParserNodes)
        Dim ssi As SubStringInfo
        For Each ssi In mScriptNodes
            ssi.ScriptPos = mOuterPos
            ssi.ScriptEnd = mOuterEnd
        Next
    End Sub

    ''' <summary>
    ''' True when the string kind is Translate, or Hidden with CheckHidden set. Otherwise, for
    ''' Component, AspTag and AspChildTag nodes, recurses into AspAttribute and AspChildTag children
    ''' and stops at the first that returns True; other children, inferred attributes included, are
    ''' skipped.
    ''' </summary>
    Public Function ResourceTagRequired(ByVal CheckHidden As Boolean) As Boolean
        Dim Required As Boolean = False

        If mStringType = enumHtmlStringType.Translate Then
            Required = True
        ElseIf CheckHidden AndAlso (mStringType = enumHtmlStringType.Hidden) Then
            Required = True
        Else
            Select Case mAspNodeType
                Case enumAspNodeType.Component, enumAspNodeType.AspTag, enumAspNodeType.AspChildTag
                    For Each NextNode As HtmlStringInfo In mChildNodes
                        Select Case NextNode.AspNodeType
                            Case enumAspNodeType.AspAttribute, enumAspNodeType.AspChildTag
                                Required = NextNode.ResourceTagRequired(CheckHidden)
                                If Required Then Exit For
                        End Select
                    Next
            End Select
        End If
        Return Required
    End Function

    ''' <summary>
    ''' For text that does not exist in the file: Text keeps it as given, OriginalText holds its
    ''' HTML-encoded form, and positions are not changed.
    ''' </summary>
    Public Sub SetInferredText(ByVal InferredText As String)
        mInferredText = True
        mOriginalText = System.Web.HttpUtility.HtmlEncode(InferredText)
        mInnerText = InferredText
    End Sub

    ''' <summary>
    ''' Comparison for sorting by inner start offset; if either node has a zero inner offset, both
    ''' are compared by outer offset. Example: r1 inner 0 outer 40, r2 inner 55 outer 50 gives 40 -
    ''' 50 = -10, so r1 sorts first.
    ''' </summary>
    Public Shared Function CompareInnerPosAscending(ByVal r1 As HtmlStringInfo, ByVal r2 As HtmlStringInfo) As Integer
        If (r1.InnerPos.AbsoluteOffset = 0) OrElse (r2.InnerPos.AbsoluteOffset = 0) Then
            Return r1.OuterPos.AbsoluteOffset - r2.OuterPos.AbsoluteOffset
        End If
        Return r1.InnerPos.AbsoluteOffset - r2.InnerPos.AbsoluteOffset
    End Function

    ''' <summary>
    ''' Mirror of CompareInnerPosAscending with the operands swapped; the same example gives 10, so
    ''' r2 sorts first.
    ''' </summary>
    Public Shared Function CompareInnerPosDescending(ByVal r1 As HtmlStringInfo, ByVal r2 As HtmlStringInfo) As Integer
        If (r1.InnerPos.AbsoluteOffset = 0) OrElse (r2.InnerPos.AbsoluteOffset = 0) Then
            Return r2.OuterPos.AbsoluteOffset - r1.OuterPos.AbsoluteOffset
        End If
        Return r2.InnerPos.AbsoluteOffset - r1.InnerPos.AbsoluteOffset
    End Function
End Class
