' Tracks one string literal found in an editor document and rewrites it in place through EnvDTE
' edit points and TextViewWrapper. The constructor records the literal's text with an inner span
' (between the quotes) and an outer span (quotes plus any prefix). FabricateOuterString turns the
' current flags, StringID and text into replacement source. QuickInsertOuterString, which the
' ml-string, update and interpolation paths share, writes that source over the outer span and then
' re-reads the span from the edit points. The attribute methods instead rewrite the attribute
' argument and add or remove an ml_/ma_ prefix or named resource parameters, and ShiftRightOnLine
' keeps stored columns aligned when other edits change a line.
Imports System.Text.RegularExpressions
Imports EnvDTE

Friend Class SubStringInfo
    Private _ProgrammingLanguage As enumProgrammingLanguage
    ''' <summary>
    ''' Held in the form it has between the quotes in source; Text unescapes it on each read, while
    ''' every rebuilt literal embeds it unchanged.
    ''' </summary>
    Private _Text As String
    ''' <summary>
    ''' Source form of the whole literal, including quotes and any prefix; each rewrite replaces it
    ''' with the text it wrote.
    ''' </summary>
    Private _OuterText As String = Nothing
    ''' <summary>
    ''' -1 means no ID, which makes FabricateOuterString emit a plain literal instead of a wrapped
    ''' call.
    ''' </summary>
    Private _StringID As Integer
    Private _IsVerbatim As Boolean
    Private _IsSLiteral As Boolean
    Private _IsLLiteral As Boolean
    Private _IsUnderscoreTMacro As Boolean
    Private _IsInterpolatedString As Boolean
    Private _IsAttribute As Boolean
    ''' <summary>
    ''' Position where the QuickInsertAttribEncoding overloads read three characters to test for,
    ''' insert or delete the ml_ or ma_ prefix.
    ''' </summary>
    Private _AttribPosLine As Integer
    Private _AttribPosChar As Integer
    Private _AttribName As String
    Private _AttribFullName As String
    Private _Attrib As CodeAttribute
    Private _IsDisplayAttribute As Boolean
    Private _IsValidationAttribute As Boolean
    Private _NamedResource As clsResourceString = Nothing
    ''' <summary>
    ''' Inner positions mark the first character after the opening quote and are only moved by
    ''' ShiftRightOnLine; outer positions span the full literal and are rewritten by the Quick
    ''' methods.
    ''' </summary>
    Private _InnerLine As Integer
    Private _InnerChar As Integer
    Private _OuterLine As Integer
    Private _OuterChar As Integer
    Private _OuterEndLine As Integer
    Private _OuterEndChar As Integer

    ''' <summary>
    ''' Only read when building a plain JavaScript literal and when choosing between the j1 and j2
    ''' call forms.
    ''' </summary>
    Private _QuoteCharacter As Char

    Public ReadOnly Property ProgrammingLanguage() As enumProgrammingLanguage
        Get
            Return _ProgrammingLanguage
        End Get
    End Property

    Public ReadOnly Property OuterText() As String
        Get
            Return _OuterText
        End Get
    End Property

    Public Property StringID() As Integer
        Get
            Return _StringID
        End Get
        Set(ByVal Value As Integer)
            _StringID = Value
        End Set
    End Property

    Public Property IsVerbatim() As Boolean
        Get
            Return _IsVerbatim
        End Get
        Set(ByVal value As Boolean)
            _IsVerbatim = value
        End Set
    End Property

    Public Property IsSLiteral() As Boolean
        Get
            Return _IsSLiteral
        End Get
        Set(ByVal value As Boolean)
            _IsSLiteral = value
        End Set
    End Property

    Public Property IsLLiteral() As Boolean
        Get
            Return _IsLLiteral
        End Get
        Set(ByVal value As Boolean)
            _IsLLiteral = value
        End Set
    End Property

    Public Property IsUnderscoreTMacro() As Boolean
        Get
            Return _IsUnderscoreTMacro
        End Get
        Set(ByVal value As Boolean)
            _IsUnderscoreTMacro = value
        End Set
    End Property

    Public Property IsAttribute() As Boolean
        Get
            Return _IsAttribute
        End Get
        Set(ByVal Value As Boolean)
            _IsAttribute = Value
        End Set
    End Property

    Public Property AttribPosLine() As Integer
        Get
            Return _AttribPosLine
        End Get
        Set(ByVal Value As Integer)
            _AttribPosLine = Value
        End Set
    End Property

    Public Property AttribPosChar() As Integer
        Get
            Return _AttribPosChar
        End Get
        Set(ByVal Value As Integer)
            _AttribPosChar = Value
        End Set
    End Property

    Public Property AttribName() As String
        Get
            Return _AttribName
        End Get
        Set(ByVal Value As String)
            _AttribName = Value
        End Set
    End Property

    Public Property AttribFullName() As String
        Get
            Return _AttribFullName
        End Get
        Set(ByVal Value As String)
            _AttribFullName = Value
        End Set
    End Property

    Public Property Attrib() As CodeAttribute
        Get
            Return _Attrib
        End Get
        Set(ByVal Value As CodeAttribute)
            _Attrib = Value
        End Set
    End Property

    Public Property IsDisplayAttribute() As Boolean
        Get
            Return _IsDisplayAttribute
        End Get
        Set(ByVal Value As Boolean)
            _IsDisplayAttribute = Value
        End Set
    End Property

    Public Property IsValidationAttribute() As Boolean
        Get
            Return _IsValidationAttribute
        End Get
        Set(ByVal Value As Boolean)
            _IsValidationAttribute = Value
        End Set
    End Property

    Public Property IsNamedResource() As Boolean = False

    Public Property IsLocalizer() As Boolean = False

    Public Property LocalizerKey() As String = Nothing

    Public ReadOnly Property InnerLine() As Integer
        Get
            Return _InnerLine
        End Get
    End Property

    Public ReadOnly Property InnerChar() As Integer
        Get
            Return _InnerChar
        End Get
    End Property

    Public ReadOnly Property OuterLine() As Integer
        Get
            Return _OuterLine
        End Get
    End Property

    Public ReadOnly Property OuterChar() As Integer
        Get
            Return _OuterChar
        End Get
    End Property

    Public ReadOnly Property OuterEndLine() As Integer
        Get
            Return _OuterEndLine
        End Get
    End Property

    Public ReadOnly Property OuterEndChar() As Integer
        Get
            Return _OuterEndChar
        End Get
    End Property

    Public Property IsHiddenString() As Boolean = False

    Public Property IsHiddenLine() As Boolean = False

    Public Property IsHiddenBlock() As Boolean = False

    ''' <summary>
    ''' These three start at -1 until assigned; QuickInsertOuterString adds any change in line count
    ''' to EndOfStatement, including while it is still -1.
    ''' </summary>
    Public Property IndexOnLine() As Integer = -1

    Public Property StartOfStatement() As Integer = -1

    Public Property EndOfStatement() As Integer = -1

    Public Property ScriptPos() As PosLineCol

    Public Property ScriptEnd() As PosLineCol

    Public Property MlHidePos() As PosLineCol

    Public Property MlHideEnd() As PosLineCol

    Public ReadOnly Property QuoteCharacter() As Char
        Get
            Return _QuoteCharacter
        End Get
    End Property

    ''' <summary>
    ''' StartChar is the first column of the text and EndChar is the column of the closing quote, so
    ''' StartChar 10 and EndChar 15 give an outer span from 9 to 16, one column wider on each side.
    ''' </summary>
    Public Sub New(ByVal Text As String, ByVal StartLine As Integer,
                   ByVal StartChar As Integer, ByVal EndLine As Integer, ByVal EndChar As Integer,
                   ByVal ProgLang As enumProgrammingLanguage, Optional ByVal QuoteChar As Char = """"c)
        _ProgrammingLanguage = ProgLang
        _Text = Text
        _InnerLine = StartLine
        _InnerChar = StartChar
        _OuterLine = StartLine
        _OuterChar = StartChar - 1
        _OuterEndLine = EndLine
        _OuterEndChar = EndChar + 1
        ' Wrapping with QuoteChar rather than a fixed double quote keeps a single-quoted
        ' JavaScript literal's own quotes in OuterText.
        _OuterText = QuoteChar & Text & QuoteChar

        StringID = -1
        IsVerbatim = False
        IsSLiteral = False
        IsLLiteral = False
        IsUnderscoreTMacro = False
        _IsInterpolatedString = False

        IsAttribute = False

        _QuoteCharacter = QuoteChar
    End Sub

    Public ReadOnly Property Text() As String
        Get
            ' Unescaped on every read according to the language and the verbatim flag, so
            ' IsVerbatim must be set before this is read.
            Return modEscape.UnEscape(_Text, _ProgrammingLanguage, IsVerbatim)
        End Get
    End Property

    Public ReadOnly Property UnescapedText() As String
        Get
            ' Returns the stored source form as is, which is the form FabricateOuterString writes
            ' back into the document.
            Return _Text
        End Get
    End Property

    Public Property IsInterpolatedString() As Boolean
        Get
            Return _IsInterpolatedString
        End Get
        Set(ByVal Value As Boolean)
            _IsInterpolatedString = Value
            ' Widens the outer span one column left to cover the $ prefix; the StartsWith test
            ' keeps a second True assignment from shifting twice, since OuterText then starts with
            ' $. Setting False does not undo the shift.
            If _IsInterpolatedString Then
                If _OuterText.StartsWith("""") Then
                    _OuterChar -= 1
                    _OuterText = "$" & _OuterText
                End If
            End If
        End Set
    End Property

    Public Property NamedResource() As clsResourceString
        Get
            Return _NamedResource
        End Get
        Set(ByVal Value As clsResourceString)
            _NamedResource = Value
            ' The value must not be Nothing, because its Text is read at once; the literal's text
            ' becomes the resource's text for later rebuilds.
            _Text = _NamedResource.Text

        End Set
    End Property

    Public Sub SetOuterPosStartEnd2(ByVal OuterPosStartLine As Integer, ByVal OuterPosStartChar As Integer,
                                    ByVal OuterPosEndLine As Integer, ByVal OuterPosEndChar As Integer,
                                    ByVal OuterText As String)
        ' Stored exactly as given, with none of the quote-width adjustment the constructor
        ' applies.
        _OuterLine = OuterPosStartLine
        _OuterChar = OuterPosStartChar
        _OuterEndLine = OuterPosEndLine
        _OuterEndChar = OuterPosEndChar
        _OuterText = OuterText
    End Sub

    Public Function FabricateOuterString(Optional ByVal ProjectProgLang As enumProgrammingLanguage =
        enumProgrammingLanguage.clVisualBasic) As String
        ' Prefix flags are tested in a fixed order, verbatim, S, L, then _T, so only the first one
        ' set is applied; a language outside the four cases below leaves the result Nothing.
        FabricateOuterString = Nothing
        If StringID = -1 Then
            If IsVerbatim Then
                FabricateOuterString = String.Format("@""{0}""", _Text)
            ElseIf IsSLiteral Then
                FabricateOuterString = String.Format("S""{0}""", _Text)
            ElseIf IsLLiteral Then
                FabricateOuterString = String.Format("L""{0}""", _Text)
            ElseIf IsUnderscoreTMacro Then
                FabricateOuterString = String.Format("_T(""{0}"")", _Text)
            Else
                ' Only JavaScript reuses the recorded quote character; every other language gets
                ' double quotes.
                If _ProgrammingLanguage = enumProgrammingLanguage.clJavascript Then
                    FabricateOuterString = String.Format("{1}{0}{1}", _Text, QuoteCharacter)
                Else
                    FabricateOuterString = String.Format("""{0}""", _Text)
                End If
            End If
        Else
            ' With an ID the text is wrapped in a per-language call; for example StringID 5, C#
            ' and verbatim text abc give ml.ml_string(5, @"abc").
            Select Case _ProgrammingLanguage
                Case enumProgrammingLanguage.clVisualBasic
                    FabricateOuterString = String.Format("ml_string({0},""{1}"")", StringID, _Text)
                Case enumProgrammingLanguage.clCSharp
                    If IsVerbatim Then
                        FabricateOuterString = String.Format("ml.ml_string({0}, @""{1}"")", StringID, _Text)
                    Else
                        FabricateOuterString = String.Format("ml.ml_string({0}, ""{1}"")", StringID, _Text)
                    End If
                Case enumProgrammingLanguage.clCpp
                    If IsSLiteral Then
                        FabricateOuterString = String.Format("ML_STRING({0}, S""{1}"")", StringID, _Text)
                    ElseIf IsLLiteral Then
                        FabricateOuterString = String.Format("ML_STRING({0}, L""{1}"")", StringID, _Text)
                    ElseIf IsUnderscoreTMacro Then
                        FabricateOuterString = String.Format("ML_STRING({0}, _T(""{1}""))", StringID, _Text)
                    Else
                        FabricateOuterString = String.Format("ML_STRING({0}, ""{1}"")", StringID, _Text)
                    End If
                Case enumProgrammingLanguage.clJavascript
                    ' The project language picks the qualified MultiLang.ml form for C# projects,
                    ' and a single quote picks j1 over j2; either way the text is emitted inside
                    ' double quotes.
                    If ProjectProgLang = enumProgrammingLanguage.clCSharp Then
                        If QuoteCharacter = "'"c Then
                            FabricateOuterString = String.Format("<%=MultiLang.ml.ml_j1_string({0},""{1}"")%>", StringID,
                                                                 _Text, QuoteCharacter)
                        Else
                            FabricateOuterString = String.Format("<%=MultiLang.ml.ml_j2_string({0},""{1}"")%>", StringID,
                                                                 _Text, QuoteCharacter)
                        End If
                    Else
                        If QuoteCharacter = "'"c Then
                            FabricateOuterString = String.Format("<%=ml_j1_string({0},""{1}"")%>", StringID, _Text,
                                                                 QuoteCharacter)
                        Else
                            FabricateOuterString = String.Format("<%=ml_j2_string({0},""{1}"")%>", StringID, _Text,
                                                                 QuoteCharacter)
                        End If

                    End If
            End Select
        End If
    End Function

    Public Sub QuickInsertOuterString(ByVal OuterString As String, ByVal ViewWrapper As TextViewWrapper)
        ' Both points are built from the stored outer span, so that span must still match the
        ' document when this is called.
        Dim Point As EditPoint = ViewWrapper.EditPointAtLineAndOffset(_OuterLine, _OuterChar)
        Dim EndPoint As EditPoint = ViewWrapper.EditPointAtLineAndOffset(_OuterEndLine, _OuterEndChar)
        ViewWrapper.ReplaceText(Point, EndPoint, OuterString, 0)
        Dim AddedNewLines As Integer = EndPoint.Line - _OuterEndLine
        ' The span is read back from the edit points after ReplaceText, so it follows wherever
        ' that call leaves them.
        _OuterLine = Point.Line
        _OuterChar = Point.LineCharOffset
        _OuterEndLine = EndPoint.Line
        _OuterEndChar = EndPoint.LineCharOffset
        _OuterText = OuterString
        EndOfStatement += AddedNewLines
    End Sub

    Public Sub QuickInsertMlString(ByVal NewStringID As Integer, ByVal ViewWrapper As TextViewWrapper, Optional ByVal ProjectProgLang As enumProgrammingLanguage = enumProgrammingLanguage.clVisualBasic)
        ' Must be assigned before FabricateOuterString, which reads StringID to decide between a
        ' plain literal and a wrapped call.
        StringID = NewStringID
        Dim NewOuter As String = FabricateOuterString(ProjectProgLang)
        QuickInsertOuterString(NewOuter, ViewWrapper)
    End Sub

    Public Sub QuickUpdateString(ByVal NewString As String, ByVal ViewWrapper As TextViewWrapper, Optional ByVal ProjectProgLang As enumProgrammingLanguage = enumProgrammingLanguage.clVisualBasic)
        ' Keeps the current StringID and flags, so an already wrapped string stays wrapped with
        ' its new text.
        _Text = NewString
        Dim NewOuter As String = FabricateOuterString(ProjectProgLang)
        QuickInsertOuterString(NewOuter, ViewWrapper)
    End Sub

    Public Sub QuickInsertAttribEncoding(ByVal NewStringID As Integer, ByVal ViewWrapper As TextViewWrapper)
        Dim Doc As TextDocument = ViewWrapper.TextDoc

        ' Replace "outer" string with new "outer" 
        Dim NewOuterLiteral As String = Nothing
        ' Same prefix order as FabricateOuterString, except that _T is not rebuilt here.
        If IsVerbatim Then
            NewOuterLiteral = String.Format("@""{0}""", _Text)
        ElseIf IsSLiteral Then
            NewOuterLiteral = String.Format("S""{0}""", _Text)
        ElseIf IsLLiteral Then
            NewOuterLiteral = String.Format("L""{0}""", _Text)
        Else
            NewOuterLiteral = String.Format("""{0}""", _Text)
        End If

        ' For example ID 7 and text Name give 7,"Name"; with -1 only the literal is written.
        If NewStringID <> -1 Then
            NewOuterLiteral = String.Format("{0},{1}", NewStringID, NewOuterLiteral)
        End If

        ' The literal is replaced using the stored outer coordinates before the three-character
        ' prefix edit, which could shift later columns on the same line.
        Dim SubPoint As EditPoint = Doc.CreateEditPoint()
        SubPoint.MoveToLineAndOffset(_OuterLine, _OuterChar)
        Dim SubPointEnd As EditPoint = Doc.CreateEditPoint()
        SubPointEnd.MoveToLineAndOffset(_OuterEndLine, _OuterEndChar)
        ViewWrapper.ReplaceText(SubPoint, SubPointEnd, NewOuterLiteral, 0)

        ' Delete ml_ 
        SubPoint.MoveToLineAndOffset(AttribPosLine, AttribPosChar)
        ' Testing first makes the call repeatable: the prefix is never added twice nor removed
        ' when absent.
        Dim HasEncoding As Boolean = SubPoint.GetText(3) = "ml_"
        If NewStringID = -1 Then
            If HasEncoding Then
                ViewWrapper.Delete(SubPoint, 3)
            End If
        Else
            If Not HasEncoding Then
                ViewWrapper.Insert(SubPoint, "ml_")
            End If

        End If
        ' Only the outer text is refreshed; the stored outer positions stay as they were.
        _OuterText = NewOuterLiteral
    End Sub

    Public Sub QuickInsertAttribEncoding(ByVal ResouceName As String, ByVal ViewWrapper As TextViewWrapper)
        Dim Doc As TextDocument = ViewWrapper.TextDoc

        ' Replace "outer" string with new "outer" 
        Dim NewOuterLiteral As String = Nothing
        ' A non-empty resource name replaces the literal with the quoted name; otherwise the
        ' literal is rebuilt from _Text with its prefix.
        If HasContent(ResouceName) Then
            NewOuterLiteral = String.Format("""{0}""", ResouceName)
        ElseIf IsVerbatim Then
            NewOuterLiteral = String.Format("@""{0}""", _Text)
        ElseIf IsSLiteral Then
            NewOuterLiteral = String.Format("S""{0}""", _Text)
        ElseIf IsLLiteral Then
            NewOuterLiteral = String.Format("L""{0}""", _Text)
        Else
            NewOuterLiteral = String.Format("""{0}""", _Text)
        End If

        Dim SubPoint As EditPoint = Doc.CreateEditPoint()
        SubPoint.MoveToLineAndOffset(_OuterLine, _OuterChar)
        Dim SubPointEnd As EditPoint = Doc.CreateEditPoint()
        SubPointEnd.MoveToLineAndOffset(_OuterEndLine, _OuterEndChar)
        ViewWrapper.ReplaceText(SubPoint, SubPointEnd, NewOuterLiteral, 0)

        ' Delete ma_ 
        SubPoint.MoveToLineAndOffset(AttribPosLine, AttribPosChar)
        Dim HasEncoding As Boolean = SubPoint.GetText(3) = "ma_"
        ' Removal of the ma_ prefix follows IsNullOrEmpty, while the literal choice above follows
        ' HasContent.
        If IsNullOrEmpty(ResouceName) Then
            If HasEncoding Then
                ViewWrapper.Delete(SubPoint, 3)
            End If
        Else
            If Not HasEncoding Then
                ViewWrapper.Insert(SubPoint, "ma_")
            End If

        End If
        ' As in the other overload, the stored outer positions are not updated here.
        _OuterText = NewOuterLiteral
    End Sub

    Public Sub QuickInsertDisplayAttribEncoding(ByVal ResouceName As String, ByVal ViewWrapper As TextViewWrapper, ByVal MLProject As clsProject)
        ' Without a code model attribute there are no children to inspect, so nothing is edited.
        If Attrib Is Nothing Then
            Exit Sub
        End If
        Dim TheDoc As TextDocument = ViewWrapper.TextDoc

        ' Replace "outer" string with new "outer" 
        Dim NewOuterLiteral As String = Nothing
        Dim HasResourceParameter As Boolean = False
        Dim ResourceTypeAttribStartPoint As CodeElement = Nothing

        ' See if the attribute has a ResourceType parameter
        Dim SubPoint As EditPoint = TheDoc.CreateEditPoint()
        SubPoint.MoveToLineAndOffset(_OuterLine, _OuterChar)
        Dim SubPointEnd As EditPoint = TheDoc.CreateEditPoint()
        SubPointEnd.MoveToLineAndOffset(_OuterEndLine, _OuterEndChar)
        Dim ChildElems As CodeElements = Me.Attrib.Children()
        ' Only the first child named ResourceType is kept; it is read before any edit and later
        ' passed to RemoveAttibuteParameter.
        For Each ChildEl As CodeElement In ChildElems
            If ChildEl.Name = "ResourceType" Then
                HasResourceParameter = True
                ResourceTypeAttribStartPoint = ChildEl
                Exit For
            End If
        Next

        ' Replace the Outer String
        If HasContent(ResouceName) Then
            NewOuterLiteral = String.Format("""{0}""", ResouceName)
            ' The literal is replaced first; the new parameter is then inserted at SubPointEnd,
            ' the end point of the replaced span.
            ViewWrapper.ReplaceText(SubPoint, SubPointEnd, NewOuterLiteral, 0)
            If Not HasResourceParameter Then
                ' Insert a 'ResourceType' parameter
                Dim New_ResourceType_Parameter As String = Nothing
                ' Visual Basic gets the := named-argument form with GetType; every other language
                ' gets = with typeof.
                If MLProject.ProgrammingLanguage = enumProgrammingLanguage.clVisualBasic Then
                    New_ResourceType_Parameter = String.Format(", ResourceType := GetType({0})",
                                                           MLProject.NamespaceForNamedResources)
                Else
                    New_ResourceType_Parameter = String.Format(", ResourceType = typeof({0})",
                                                           MLProject.NamespaceForNamedResources)
                End If
                ViewWrapper.Insert(SubPointEnd, New_ResourceType_Parameter)
            End If
        Else
            If IsVerbatim Then
                NewOuterLiteral = String.Format("@""{0}""", _Text)
            ElseIf IsSLiteral Then
                NewOuterLiteral = String.Format("S""{0}""", _Text)
            ElseIf IsLLiteral Then
                NewOuterLiteral = String.Format("L""{0}""", _Text)
            Else
                NewOuterLiteral = String.Format("""{0}""", _Text)
            End If
            ViewWrapper.ReplaceText(SubPoint, SubPointEnd, NewOuterLiteral, 0)
            ' Without a resource name, a ResourceType parameter would have nothing to refer to, so
            ' any existing one is removed.
            If HasResourceParameter Then
                RemoveAttibuteParameter(ResourceTypeAttribStartPoint, ViewWrapper)
            End If
        End If
        _OuterText = NewOuterLiteral
    End Sub

    Public Sub QuickInsertValidationAttribEncoding(ByVal ResouceName As String, ByVal ViewWrapper As TextViewWrapper, ByVal MLProject As clsProject)
        ' Unlike the display variant, the outer literal and _OuterText are never touched; only
        ' named parameters are added or removed.
        If Attrib Is Nothing Then
            Exit Sub
        End If
        Dim TheDoc As TextDocument = ViewWrapper.TextDoc

        ' Replace "outer" string with new "outer" 
        Dim HasErrorMessageResourceType As Boolean = False
        Dim ErrorMessageResourceTypeAttribStartPoint As EnvDTE.TextPoint = Nothing
        Dim ErrorMessageResourceTypeAttribEndtPoint As EnvDTE.TextPoint = Nothing

        Dim HasErrorMessageResourceName As Boolean = False
        Dim ErrorMessageResourceNameAttribStartPoint As EnvDTE.TextPoint = Nothing
        Dim ErrorMessageResourceNameAttribEndtPoint As EnvDTE.TextPoint = Nothing

        ' See if the attribute has a ResourceType parameter
        Dim SubPoint As EditPoint = TheDoc.CreateEditPoint()
        SubPoint.MoveToLineAndOffset(_OuterLine, _OuterChar)
        Dim SubPointEnd As EditPoint = TheDoc.CreateEditPoint()
        SubPointEnd.MoveToLineAndOffset(_OuterEndLine, _OuterEndChar)
        Dim ChildElems As CodeElements = Me.Attrib.Children()
        For Each ChildEl As CodeElement In ChildElems
            ' Names are compared ignoring case, and the start and end points are taken from the
            ' code model before any edit.
            If String.Equals(ChildEl.Name, "ErrorMessageResourceName", System.StringComparison.OrdinalIgnoreCase) Then
                HasErrorMessageResourceName = True
                ErrorMessageResourceNameAttribStartPoint = ChildEl.GetStartPoint()
                ErrorMessageResourceNameAttribEndtPoint = ChildEl.GetEndPoint()
            ElseIf String.Equals(ChildEl.Name, "ErrorMessageResourceType", System.StringComparison.OrdinalIgnoreCase) Then
                HasErrorMessageResourceType = True
                ErrorMessageResourceTypeAttribStartPoint = ChildEl.GetStartPoint()
                ErrorMessageResourceTypeAttribEndtPoint = ChildEl.GetEndPoint()
            End If
        Next

        ' Replace the Outer String
        If HasContent(ResouceName) Then
            ' Each parameter is inserted only if missing, so an existing type or name argument is
            ' left as it stands.
            If Not HasErrorMessageResourceType Then
                ' Insert a 'ErrorMessageResourceType' parameter
                Dim New_ErrorMessageResourceType_Parameter As String = Nothing
                If MLProject.ProgrammingLanguage = enumProgrammingLanguage.clVisualBasic Then
                    New_ErrorMessageResourceType_Parameter = String.Format(", ErrorMessageResourceType := GetType({0})",
                                                            MLProject.NamespaceForNamedResources)
                Else
                    New_ErrorMessageResourceType_Parameter = String.Format(", ErrorMessageResourceType = typeof({0})",
                                                           MLProject.NamespaceForNamedResources)
                End If
                ViewWrapper.Insert(SubPointEnd, New_ErrorMessageResourceType_Parameter)
            End If
            If Not HasErrorMessageResourceName Then
                ' Insert a 'ErrorMessageResourceName' parameter
                Dim New_ErrorMessageResourceName_Parameter As String = Nothing
                If MLProject.ProgrammingLanguage = enumProgrammingLanguage.clVisualBasic Then
                    New_ErrorMessageResourceName_Parameter = String.Format(", ErrorMessageResourceName := ""{0}""",
                                                           ResouceName)
                Else
                    New_ErrorMessageResourceName_Parameter = String.Format(", ErrorMessageResourceName = ""{0}""",
                                                           ResouceName)
                End If
                ViewWrapper.Insert(SubPointEnd, New_ErrorMessageResourceName_Parameter)
            End If
        Else
            ' Each parameter present is removed separately, using the points captured before
            ' either removal.
            If HasErrorMessageResourceType Then
                RemoveAttibuteParameter(ErrorMessageResourceTypeAttribStartPoint, ErrorMessageResourceTypeAttribEndtPoint, ViewWrapper)
            End If
            If HasErrorMessageResourceName Then
                RemoveAttibuteParameter(ErrorMessageResourceNameAttribStartPoint, ErrorMessageResourceNameAttribEndtPoint, ViewWrapper)
            End If
        End If
    End Sub

    Private Sub RemoveAttibuteParameter(ByVal AttribCodeEl As CodeElement, ByVal ViewWrapper As TextViewWrapper)
        ' Points are read from the code element when this runs, that is, after the caller's
        ' literal replacement.
        Dim AttribStart As EnvDTE.TextPoint = AttribCodeEl.GetStartPoint()
        Dim AttribEnd As EnvDTE.TextPoint = AttribCodeEl.GetEndPoint()
        RemoveAttibuteParameter(AttribStart, AttribEnd, ViewWrapper)
    End Sub

    Private Sub RemoveAttibuteParameter(ByVal AttribStart As EnvDTE.TextPoint, ByVal AttribEnd As EnvDTE.TextPoint, ByVal ViewWrapper As TextViewWrapper)
        Dim HasCommaBefore As Boolean = False
        Dim SubPoint As EditPoint = AttribStart.CreateEditPoint()
        Dim SubPointEnd As EditPoint = AttribEnd.CreateEditPoint()

        Dim AttribBegin As EditPoint = Nothing
        ' Walks left over whitespace; a comma means the deletion starts at that comma, while any
        ' other character, such as an opening parenthesis, means the deletion starts at the
        ' parameter itself.
        Do
            SubPoint.CharLeft(1)
            Dim LeftChar As String = SubPoint.GetText(1)
            If LeftChar = "," Then
                HasCommaBefore = True
                AttribBegin = SubPoint
                Exit Do
            ElseIf Not String.IsNullOrWhiteSpace(LeftChar) Then
                AttribBegin = AttribStart.CreateEditPoint()
                Exit Do
            End If
        Loop While Not SubPoint.AtStartOfDocument
        ' The above loop went to the start of the document
        If AttribBegin Is Nothing Then
            ' Only whitespace lay before the parameter, so the deletion starts at its own start.
            AttribBegin = AttribStart.CreateEditPoint()
        End If

        ' A parameter with no preceding comma is first in the list; a following comma, and the
        ' whitespace before it, is swallowed instead so no stray separator remains.
        If Not HasCommaBefore Then
            ' Look for a ',' after the attrib
            Do
                Dim CharAfter As String = SubPointEnd.GetText(1)
                If CharAfter = "," Then
                    ' Found Comma after, include it in the deleted region
                    SubPointEnd.CharRight(1)
                    Exit Do
                ElseIf SubPointEnd.AtEndOfDocument Then
                    ' Did not find a comma after the parameter
                    SubPointEnd = AttribEnd
                    Exit Do
                ElseIf Not String.IsNullOrWhiteSpace(CharAfter) Then
                    ' Did not find a comma after the parameter
                    SubPointEnd = AttribEnd
                    Exit Do
                End If
                SubPointEnd.CharRight(1)
            Loop
        End If
        ' For example in Foo("a", ResourceType = typeof(X)) the text from the comma to the closing
        ' parameter end is deleted; in Foo(ResourceType = typeof(X), "a") the parameter and its
        ' trailing comma go, leaving the space before "a".
        ViewWrapper.Delete(AttribBegin, SubPointEnd)
    End Sub

    Public Function ConvertInterpolatedString(ByVal ViewWrapper As TextViewWrapper) As String
        ' Captures the text after each brace up to the first closing brace, comma or colon, so
        ' alignment and format parts stay in place.
        Dim Rex As Regex = New Regex("\{(?<param>.*?)(\}|,|:)")
        Dim InterpolatedText = New System.Text.StringBuilder(_Text)
        Dim Matches As MatchCollection = Rex.Matches(_Text)
        Dim wParams As String = ""
        ' Runs from the last match backwards so that replacing a capture never moves the indexes
        ' of earlier ones; wParams is prepended so its order matches the numbers.
        For i As Integer = Matches.Count - 1 To 0 Step -1
            Dim match As Group = Matches(i).Groups("param")
            Dim Param = match.Value
            wParams = ", " & Param & wParams
            InterpolatedText.Remove(match.Index, match.Length)
            ' For example Hi {name}, {n:N2} becomes Hi {0}, {1:N2} with wParams ", name, n"; text
            ' without braces gives a call with only the literal.
            InterpolatedText.Insert(match.Index, String.Format("{0}", i))
        Next
        Dim TranslatedText = InterpolatedText.ToString()
        Dim Str As String = """" & TranslatedText & """"
        Dim FormatStart As String = "String.Format ( "
        Dim FormatEnd As String = " )"
        ' The whole call replaces the outer span, including the $ added to it when the
        ' interpolated flag was set.
        Dim NewString As String = FormatStart & Str & wParams & FormatEnd
        QuickInsertOuterString(NewString, ViewWrapper)
        ' Narrows the stored span to just the new quoted literal inside the call, which assumes
        ' the call was written on one line.
        _OuterChar += FormatStart.Length()
        _OuterEndChar = _OuterChar + Str.Length()
        _OuterText = Str
        _Text = TranslatedText
        ' The field is cleared directly; the property setter only acts on True.
        _IsInterpolatedString = False
        Return TranslatedText
    End Function

    ''' <summary>
    ''' Adjusts every stored column on the given line by Increment, which may be negative, so
    ''' positions stay valid after text is inserted or deleted earlier on that line.
    ''' </summary>
    Public Sub ShiftRightOnLine(ByVal Line As Integer, ByVal Increment As Integer)
        If _InnerLine = Line Then
            _InnerChar += Increment
        End If
        If _OuterLine = Line Then
            _OuterChar += Increment
        End If
        If _OuterEndLine = Line Then
            _OuterEndChar += Increment
        End If
        ' ShiftRight's result is assigned back, so the property holds the shifted position.
        If ScriptPos.Line = Line Then
            ScriptPos = ScriptPos.ShiftRight(Increment)
        End If
        If ScriptEnd.Line = Line Then
            ScriptEnd = ScriptEnd.ShiftRight(Increment)
        End If
    End Sub
End Class
