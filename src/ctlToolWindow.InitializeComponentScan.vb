' Scans the designer-generated InitializeComponent method of one form or control for localizable
' strings and adds them as property rows under that component's node in the language grid.
' ScanInitializeComponentsSingleComponent saves all documents, finds the class and its
' InitializeComponent body through the code model, and opens the .resx file that sits beside the
' main file. It then strips comments and joins split string literals in a copy of the code, and
' runs four regex passes over it: simple property assignments, extender Set calls, AddRange object
' arrays and resources.ApplyResources calls. Every string found goes through
' InsertPropertyFromInitCompScan, which checks the project database, skips duplicates, may create
' a string id, and adds a typed child node. The last three methods switch the window's header area
' between the progress bar, the project list and a tip label, leaving exactly one of them visible.
Option Explicit On
Option Strict On

Imports EnvDTE
Imports System.Text
Imports System.Text.RegularExpressions
Imports TreeGridViewVirtual
Imports MultiLangUtil

Partial Public Class ctlToolWindow
    Inherits System.Windows.Forms.UserControl

#Region " Scan of InitializeComponent"

    ''' <summary>
    ''' Handles one form or control. The .resx must be loaded before the passes, because every pass
    ''' looks up resources.GetString and ApplyResources keys in ResX. Every exit leads to SkipClass,
    ''' including an unrecognised class or a missing InitializeComponent, so Class_ is always
    ''' disposed and the progress bar always advances once per call.
    ''' </summary>
    Private Sub ScanInitializeComponentsSingleComponent(foc As clsFormOrControl)
        ' Assigned before the first GoTo SkipClass, so the Dispose call at the end always has an
        ' object.
        Dim Class_ As clsClassArray = Nothing

        Dim ccFunction As CodeElement
        Dim ccClass As CodeElement
        Dim EditPointStart As EditPoint
        Dim iStart As Integer
        Dim iEnd As Integer
        Dim strFunctionCode As String
        Dim RegularExpressionMatch As System.Text.RegularExpressions.Match
        Dim SimplePropertyColl As MatchCollection
        Dim strPropName As String
        Dim strText As String
        Dim strResource As String
        Dim strComplete As String
        Dim FullName As String
        Dim ComponentNodeX As clsControlsNode
        Dim InternalName As String
        Dim MLProject As clsProject
        Dim LineInfo As MatchCollection
        Dim IndexInfo As Integer
        ' Starts as Nothing and is handed ByRef to every InsertPropertyFromInitCompScan call.
        Dim CtrlNode_X As clsLanguageGridRow = Nothing
        Dim ResX As System.Resources.ResourceSet
        Dim ComponentPit As ProjectItem
        Dim RootName As String
        Dim FormOrControl As enumFormOrControl
        Dim strCtrlName As String
        Dim strPropNameRaw As String
        Dim strResName2 As String
        Dim strFullName As String
        Dim strCplrName As String
        Dim SplitBuffer() As String
        Dim UpperBound As Integer
        Dim DetectedControlName As String
        Dim DetectedProperty As String
        Dim DesiredControlName As String
        Dim DesiredPropName As String
        Dim DottedProperties As MatchCollection
        Dim ExtendedProperties As MatchCollection
        Dim ResourceApplications As MatchCollection
        Dim strExtendendName As String
        Dim ctrlRA As String
        Dim strExtenderName As String
        Dim RegularExpressionMatch_Extended As System.Text.RegularExpressions.Match
        Dim strDescription As String
        Dim ClassStringProperties As MatchCollection
        Dim RegularExpressionMatch_Dotted As System.Text.RegularExpressions.Match
        Dim strItemName As String

        ComponentPit = foc.DesignerPit
        InternalName = foc.InternalName
        ' FullName holds the same value as InternalName and is used here only for logging.
        FullName = foc.InternalName
        MLProject = foc.MLProject

        Log("ScanInitializeComponentsSingleComponent() for " & FullName)

        ' Matches assignments such as Me.Button1.Text = "OK" or this.Text =
        ' resources.GetString("$this.Text"). prop takes the dotted name without the Me./this.
        ' prefix, and either text or res is filled. The text group is greedy up to the last quote
        ' on the line, so joined literal pieces can end up in it; the merge loops further down
        ' collapse them.
        Dim PropertyExpression As New System.Text.RegularExpressions.Regex("(?:(?:Me|this)\.)?                                         (?# Matches optional prefix of Me. or this. )(?<prop>[^\s=]*)                                           (?# Matches the property name)\s*=\s*                                                    (?# Matches whitespace=whitespace)(?:""(?<text>.*)""|resources.getstring\(""(?<res>.*)""\))  (?# Captures literal string or call to resource.getstring)", _
            RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.IgnorePatternWhitespace)
        Dim NewObjectExpression As New System.Text.RegularExpressions.Regex("(?:Me|this)\.                                              (?# Matches  prefix of Me. or this. )(?<name>[^ =.]*)                                           (?# Matches the control name)\s*=\s*                                                    (?# Matches whitespace=whitespace).*?                                                        (?# Non greedy anything, e.g. type cast in VB or C#" & _
                                                                "New\s*                                                     (?# Matches New + whitespace)(?<class>[^\(\s]*)                                         (?# Matches the class name)", _
            RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.IgnorePatternWhitespace)
        ' Matches extender provider calls such as Me.ToolTip1.SetToolTip(Me.Button1, "Hint").
        ' extender is ToolTip1, prop is the part after Set (ToolTip), and ctrl is Button1. When
        ' the first argument is just Me, ctrl stays empty and the form itself is the target.
        Dim CallSetMethodExpression As New System.Text.RegularExpressions.Regex("(?:(?:Me|this)\.)                                          (?# Matches prefix of Me. or this. )(?<extender>[^""\(\)=]*)\.Set(?<prop>[^ \(]*)              (?# Matches <extender>.Set<property> )\s*\(\s*                                                   (?# Matches opening bracket )(?:Me|this)(\.(?<ctrl>[^\s,]*))?                " & _
                                                        "           (?# Matches first parameter )\s*,\s*                                                    (?# Matches comma )(?:""(?<text>.*)""|resources.getstring\(""(?<res>.*)""\))  (?# Captures literal string or call to resource.getstring )\)                                                         (?# Matches closing bracket )", _
            RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.IgnorePatternWhitespace)
        ' Matches resources.ApplyResources(Me.Button1, "Button1"). name is the key prefix that is
        ' searched for in the .resx, and ctrl is empty when the first argument is Me alone.
        Dim ApplyResourcesExpression As New System.Text.RegularExpressions.Regex("resources\.ApplyResources          (?# Matches the function call )\s*\(\s*                           (?# Matches opening bracket )(?:Me|this)(\.(?<ctrl>[^ ,]*))?    (?# Matches the first parameter )\s*,\s*                            (?# Matches comma )""(?<name>.*)""                    (?# Matches the resource name )\s*\)                              (?# Matches the closing bracket )", _
            RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.IgnorePatternWhitespace)
        ' Matches calls such as Me.ComboBox1.Items.AddRange(New Object() {"a", "b"}) or the C#
        ' form new object[] {...}. prop becomes ComboBox1.Items and params takes the brace
        ' contents; the alternation lets quoted strings contain a closing brace.
        Dim AddRangeExpression As New System.Text.RegularExpressions.Regex("(?:(?:Me|this)\.)                                          (?# Matches prefix of Me. or this. )(?<prop>[^\s=]*)                                           (?# Matches the property name)\.AddRange                                                 (?# Matches the function AddRange)\s*\(\s*                                                   (?# Matches opening bracket )(?:new\s+object(?:\[\]|\(\)))        " & _
                                                        "                      (?# Matches new object with square or curved brackets)\s*\{\s*                                                   (?# Matches opening bracket )(?<params>(?:"".*""|[^\}""])*)                             (?# Matches everything up to the closing bracket )\s*\}\s*                                                   (?# Matches closing bracket )", _
            RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.IgnorePatternWhitespace)
        ' Splits an AddRange parameter list into separate literals or resources.GetString calls.
        ' Doubled quotes stay inside text and are unescaped later.
        Dim QuotedStringExpression As New System.Text.RegularExpressions.Regex("(?:""(?<text>(?:[^""]|"""")*)""|resources.getstring\(""(?<res>[^""]*)""\))  (?# Captures literal string or call to resource.getstring)", _
            RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.IgnorePatternWhitespace)
        ' Matches either a complete quoted string or an apostrophe comment running to the end of
        ' the line. Matching strings as well keeps an apostrophe inside a literal from being taken
        ' as the start of a comment; the removal loop discards only the matches that do not start
        ' with a quote.
        Dim vbComments As New System.Text.RegularExpressions.Regex("(?:""(?:[^""]|"""")*"")           (?# A quoted string, containing non quotes or double quotes)|                                 (?# or )(?:'.*$)                          (?# a comment to the end a line )", _
          RegexOptions.Multiline Or RegexOptions.IgnorePatternWhitespace)
        ' Same idea for C-style code: a string, which may contain escaped \" sequences, or a //
        ' comment running to the end of the line.
        Dim CComments As New System.Text.RegularExpressions.Regex("(?:""(?:[^""]|\\"")*"")           (?# A quoted string, containing non quotes or double quotes)|                                 (?# or )(?:\/\/.*$)                       (?# a comment to the end a line )", _
                     RegexOptions.Multiline Or RegexOptions.IgnorePatternWhitespace)
        ' Matches a line-continuation underscore together with the single whitespace character
        ' that follows it at the end of a line.
        Dim vbTrailingComments As New System.Text.RegularExpressions.Regex("_\s$", _
          RegexOptions.Multiline Or RegexOptions.IgnorePatternWhitespace)
        ' Matches a "&" joint between two literals, such as "Hello" & " world". The lookbehind,
        ' anchored at the start of the line, walks the quoted runs so that only a joint that
        ' closes one literal and opens the next is taken. Removing the joint leaves the single
        ' literal "Hello world".
        Dim vbPlusses As New System.Text.RegularExpressions.Regex("(?<concat>""\s*&\s*"")            (?# End of string, concatenation character, start of next string )(?<=                              (?# Start of positive lookbehind )^[^""$]*                          (?# Start of line plus n non quote characters and no EOL )(?:""(?:[^""]|"""")*""[^""$]*)*   (?# Any number of quoted strings, containing " & _
                                    "non quotes or double quotes)""                                (?# Start of a string )(?:[^""]|"""")*                   (?# Any number of non quotes or double quotes ))                                 (?# End of positive lookbehind. )", _
          RegexOptions.Multiline Or RegexOptions.IgnorePatternWhitespace)
        ' Same as vbPlusses, but for the + operator used in C-style code.
        Dim CPlusses As New System.Text.RegularExpressions.Regex("(?<concat>""\s*\+\s*"")           (?# End of string, concatenation character, start of next string )(?<=                              (?# Start of positive lookbehind )^[^""$]*                          (?# Start of line plus n non quote characters and no EOL)(?:""(?:[^""]|"""")*""[^""$]*)*   (?# Any number of quoted strings, containing non quotes or double quotes)""                                (?# Start of a " & _
                            "string )(?:[^""]|"""")*                   (?# Any number of non quotes or double quotes ))                                 (?# End of positive lookbehind. )", _
          RegexOptions.Multiline Or RegexOptions.IgnorePatternWhitespace)

        ' Writes all open documents to disk, so the .resx file read below reflects edits that have
        ' not been saved yet.
        oDte.ExecuteCommand("File.SaveAll", "")

        Class_ = New clsClassArray(foc.DesignerPit)
        ccClass = Class_.FormControlPageClass
        RootName = Nothing
        ' Only the kinds listed below are scanned. Anything else jumps to SkipClass, which still
        ' disposes Class_, marks resources and advances progress. RootName is reset first and
        ' later chooses the component node's image.
        FormOrControl = CodeElementFormOrControl(ccClass, RootName)
        Log("RootName " & RootName)
        Select Case FormOrControl
            Case enumFormOrControl.Form, enumFormOrControl.DerivedForm, enumFormOrControl.Control, enumFormOrControl.DerivedControl, enumFormOrControl.ProdigeDrawingPicture
                ' ok continue
            Case Else
                ' No form or control was identified
                GoTo SkipClass
        End Select

        ' DirectCast throws if the element is not a CodeClass. Clss.Name serves as the control
        ' name for properties set on the form itself.
        Dim Clss As CodeClass = DirectCast(ccClass, CodeClass)
        ResX = Nothing
        ' The .resx path combines the main file's folder with InternalName stripped of its
        ' extension. For example, an InternalName of Form1.vb gives folder\Form1.resx.
        Dim strFolder As String = System.IO.Path.GetDirectoryName(foc.MainPit.FileNames(0))
        Dim strResxFile As String = System.IO.Path.GetFileNameWithoutExtension(foc.InternalName) & ".resx"
        Dim strResX As String = strFolder & "\" & strResxFile
        ' When the file is missing or unreadable, ResX stays Nothing. Any pass that then meets a
        ' resource reference shows a warning and leaves its loop.
        If System.IO.File.Exists(strResX) Then
            Log("Opening resource file " & strResX)
            ' The project's type resolver lets the reader resolve types named in the .resx
            ' entries.
            Using rdr As New System.Resources.ResXResourceReader(strResX, MLProject.TypeResolver)
                If rdr IsNot Nothing Then
                    ' Relative file references inside the .resx resolve against the form's folder.
                    rdr.BasePath = strFolder
                    Try
                        ' The ResourceSet constructor reads every entry into memory, so the set
                        ' stays usable after Using disposes the reader.
                        ResX = New System.Resources.ResourceSet(rdr)
                    Catch ex As Exception
                        ResX = Nothing
                        Log("Exception reading resource file {0}", strResX)
                        Log(ex.GetType.ToString)
                        Log(ex.Message)
                        Log(ex.StackTrace)
                    End Try
                End If
            End Using
        End If


        ' Find InitializeComponent
        ccFunction = FindMemberFunction(ccClass, "InitializeComponent")

        ' A class without InitializeComponent has nothing to scan.
        If ccFunction Is Nothing Then
            GoTo SkipClass
        End If

        ' Get the code of the function
        iStart = ccFunction.StartPoint.Line
        ' EditPoint.GetLines treats its end line as exclusive, so iEnd + 1 includes the line that
        ' closes the function.
        iEnd = ccFunction.EndPoint.Line
        EditPointStart = ccFunction.StartPoint.CreateEditPoint
        strFunctionCode = EditPointStart.GetLines(iStart, iEnd + 1)
        ' All cleanup edits this copy in place. Every later pass reads FunctionCodeSB.ToString, so
        ' the editor's document itself is never changed.
        Dim FunctionCodeSB As New StringBuilder(strFunctionCode)

        ' The component node under the project's RootNodeControls is keyed by InternalName; the
        ' property rows found below become its children.
        ComponentNodeX = CType(FindOrCreateEmptyComponentNode(MLProject.RootNodeControls.Nodes, InternalName, foc.MainFile, AddressOf CreateComponentNode), clsControlsNode)
        ComponentNodeX.SimpleName = InternalName
        ComponentNodeX.ArrayIndexOrCount = -1 ' All non-arrays have index -1
        SetComponentNodeImageControls(ComponentNodeX, RootName)
        ComponentNodeX.Collapse()
        ' Property rows get keys starting with "A" in InsertPropertyFromInitCompScan, so they sort
        ' apart from this class-name key.
        ComponentNodeX.SortKey = Clss.Name

        ' Cleanup depends on the code-model language of the designer file. Any other language
        ' skips cleanup and is scanned as written.
        Select Case ComponentPit.FileCodeModel.Language
            Case "{B5E9BD33-6D3E-4B5D-925E-8A43B79820B4}" ' Visual Basic
                LineInfo = vbComments.Matches(FunctionCodeSB.ToString)
                ' Walks the matches backwards, because removing text shifts every later offset.
                ' Going from the end keeps the indexes of the matches still to be handled valid.
                For IndexInfo = LineInfo.Count - 1 To 0 Step -1
                    Dim cmtRegularExpressionMatch As Match = LineInfo.Item(IndexInfo)
                    ' Every match is at least one character long (a quote or an apostrophe). A
                    ' leading quote means a string literal, which is kept.
                    Select Case CStr(cmtRegularExpressionMatch.ToString.Chars(0))
                        Case """"
                        Case Else
                            FunctionCodeSB.Remove(cmtRegularExpressionMatch.Index, cmtRegularExpressionMatch.Length)
                    End Select
                Next
                ' Runs after comment removal, so an underscore that was followed by a comment now
                ' sits at the end of its line and is caught.
                LineInfo = vbTrailingComments.Matches(FunctionCodeSB.ToString)
                For IndexInfo = LineInfo.Count - 1 To 0 Step -1
                    Dim TrlCmtRegularExpressionMatch As Match = LineInfo.Item(IndexInfo)
                    FunctionCodeSB.Remove(TrlCmtRegularExpressionMatch.Index, TrlCmtRegularExpressionMatch.Length)
                Next
                LineInfo = vbPlusses.Matches(FunctionCodeSB.ToString)
                For IndexInfo = LineInfo.Count - 1 To 0 Step -1
                    Dim plusRegularExpressionMatch As Match = LineInfo.Item(IndexInfo)
                    FunctionCodeSB.Remove(plusRegularExpressionMatch.Index, plusRegularExpressionMatch.Length)
                Next
            ' C# and C++ get comment stripping and + joining; they have no continuation step.
            Case "{B5E9BD34-6D3E-4B5D-925E-8A43B79820B4}", "{B5E9BD32-6D3E-4B5D-925E-8A43B79820B4}" ' C#, C++
                LineInfo = CComments.Matches(FunctionCodeSB.ToString)
                For IndexInfo = LineInfo.Count - 1 To 0 Step -1
                    Dim cmtRegularExpressionMatch As Match = LineInfo.Item(IndexInfo)
                    Select Case CStr(cmtRegularExpressionMatch.ToString.Chars(0))
                        Case """"
                        Case Else
                            FunctionCodeSB.Remove(cmtRegularExpressionMatch.Index, cmtRegularExpressionMatch.Length)
                    End Select
                Next
                LineInfo = CPlusses.Matches(FunctionCodeSB.ToString)
                For IndexInfo = LineInfo.Count - 1 To 0 Step -1
                    Dim plusRegularExpressionMatch As Match = LineInfo.Item(IndexInfo)
                    FunctionCodeSB.Remove(plusRegularExpressionMatch.Index, plusRegularExpressionMatch.Length)
                Next
        End Select

        ' Pass 1: simple string assignments to the form or to one of its fields.
        SimplePropertyColl = PropertyExpression.Matches(FunctionCodeSB.ToString)
        For Each RegularExpressionMatch In SimplePropertyColl
            strPropName = Nothing
            strText = Nothing
            strResource = Nothing
            DetectedControlName = Nothing
            strPropNameRaw = Nothing
            DetectedProperty = Nothing
            DesiredControlName = Nothing
            DesiredPropName = Nothing
            Dim propGroup As Group = RegularExpressionMatch.Groups("prop")
            Dim textGroup As Group = RegularExpressionMatch.Groups("text")
            Dim resGroup As Group = RegularExpressionMatch.Groups("res")
            strPropNameRaw = propGroup.Value
            strText = textGroup.Value
            strResource = resGroup.Value
            ' Splits into at most two parts. Button1.Text gives Button1 and Text; Text alone gives
            ' one part; Panel1.Font.Name gives Panel1 and Font.Name. strPropName is always the
            ' last part.
            SplitBuffer = strPropNameRaw.Split(DelimiterDot, 2)
            UpperBound = SplitBuffer.GetUpperBound(0)
            strPropName = SplitBuffer(UpperBound)
            ' Name assignments are identifiers rather than display text, so they are never added.
            If StrComp(strPropName, "Name", CompareMethod.Text) <> 0 Then
                Dim Found As Boolean = False
                ' A single part means a property of the form itself. For class Form1 and Text, the
                ' control is Form1, the resource name is $this.Text and the desired name is
                ' Form1.Text.
                If SplitBuffer.Length = 1 Then
                    DetectedControlName = Clss.Name
                    DetectedProperty = "$this" & "." & strPropName '  Text is a property of the form itself
                    DesiredControlName = Clss.Name & "." & strPropName
                    DesiredPropName = DetectedProperty
                    Found = True
                Else
                    ' Otherwise the first segment must be a field the class declares.
                    ' Me.Button1.Text is taken only if a variable Button1 exists in Clss.Children.
                    ' If enumerating the children throws, the property is taken anyway.
                    DetectedControlName = SplitBuffer(0)
                    DetectedProperty = strPropNameRaw ' without Me.
                    DesiredControlName = strPropNameRaw
                    DesiredPropName = strPropNameRaw
                    Found = False
                    Try
                        For Each ccCodeElementChild As CodeElement In Clss.Children
                            If ccCodeElementChild.Kind = vsCMElement.vsCMElementVariable AndAlso ccCodeElementChild.Name = DetectedControlName Then
                                Found = True
                                Exit For
                            End If
                        Next
                    Catch ex As Exception
                        Found = True
                    End Try
                End If

                If Found Then
                    ' A resources.GetString call: its key becomes the resource name and the text
                    ' comes from the .resx. A key that is not found yields an empty string.
                    If strText.Length = 0 AndAlso strResource.Length <> 0 Then
                        If ResX Is Nothing Then
                            clsMessage.ShowMessage(String.Format("Internal error: Resources.ApplyResources() detected in {0}, but we failed to open a resource set", InternalName), MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                            ' Ends pass 1 only; the following passes still run and check ResX
                            ' themselves.
                            Exit For
                        Else
                            DetectedProperty = strResource
                            strText = GetStringFromResourceSet(ResX, strResource)
                            If strText Is Nothing Then
                                strText = ""
                            End If
                        End If
                    Else
                        ' The unescape style follows the project's language setting, not the
                        ' designer file's code-model language.
                        If MLProject.ProgrammingLanguage = enumProgrammingLanguage.clVisualBasic Then
                            ' In vb, unescape double quotes and merge continuation/concat lines with inverse of Add Concatenation Operator. That is,
                            '
                            ' "Some text" & _
                            ' " and some more text" becomes "Some text and some more text"
                            '
                            ' We won't be globally fooled by "empty string & _
                            ' "
                            strText = strText.Replace("""""", """")
                            Dim length As Integer
                            ' Loop to allow for more than one line
                            Do
                                ' Each replacement strictly shortens the text, so the loop stops
                                ' once a round changes nothing. For example, Line1" & vbCr & vbLf
                                ' & "Line2 becomes Line1<CR>" & vbLf & "Line2, then Line1<CR><LF>"
                                ' & "Line2, and finally Line1<CR><LF>Line2.
                                length = strText.Length
                                strText = Regex.Replace(strText, """\s*&\s*Global\.Microsoft\.VisualBasic\.ChrW\(13\)", vbCr & """")
                                strText = Regex.Replace(strText, """\s*&\s*vbCr", vbCr & """")
                                strText = Regex.Replace(strText, """\s*&\s*Global\.Microsoft\.VisualBasic\.ChrW\(10\)", vbLf & """")
                                strText = Regex.Replace(strText, """\s*&\s*vbLf", vbLf & """")
                                strText = Regex.Replace(strText, """\s*&\s*""", "")
                            Loop While strText.Length <> length
                        Else
                            ' Only \" is unescaped; other backslash sequences stay as they were
                            ' written.
                            strText = strText.Replace("\""", """")
                        End If
                    End If
                    ' Simple property at item level 2: DesiredControlName is the lookup name and
                    ' DesiredPropName is the compiler name.
                    InsertPropertyFromInitCompScan(CtrlNode_X, ComponentNodeX, foc, DetectedControlName, strPropName, DetectedProperty, DesiredControlName, DesiredPropName, False, 2, strText)
                End If
            End If
        Next

        ' Get Extended Properties
        ExtendedProperties = CallSetMethodExpression.Matches(FunctionCodeSB.ToString)
        ' Pass 2: extender provider Set calls. Unlike pass 1, the target is not checked against
        ' the class's fields.
        For Each RegularExpressionMatch_Extended In ExtendedProperties
            strPropName = Nothing
            strText = Nothing
            strResource = Nothing
            strCtrlName = Nothing
            strFullName = Nothing
            strResName2 = Nothing
            strCplrName = Nothing
            Dim propGroup As Group = RegularExpressionMatch_Extended.Groups("prop")
            Dim textGroup As Group = RegularExpressionMatch_Extended.Groups("text")
            Dim resGroup As Group = RegularExpressionMatch_Extended.Groups("res")
            Dim extGroup As Group = RegularExpressionMatch_Extended.Groups("extender")
            Dim ctrlGroup As Group = RegularExpressionMatch_Extended.Groups("ctrl")
            strPropName = propGroup.Value
            strText = textGroup.Value
            strResource = resGroup.Value
            strExtenderName = extGroup.Value
            strCtrlName = ctrlGroup.Value
            ' For Me.ToolTip1.SetToolTip(Me.Button1, "Hint") this gives a resource name of
            ' Button1.ToolTip, a compiler name of ToolTip1.SetToolTip(Button1,?) and a full name
            ' of Button1.ToolTip. With Me as the first argument, the resource name is
            ' $this.ToolTip and the control is the class name.
            If strCtrlName.Length = 0 Then
                strResName2 = "$this" & "." & strPropName
                strCtrlName = Clss.Name
                strCplrName = strExtenderName & ".Set" & strPropName & "($this,?)"
            Else
                strResName2 = strCtrlName & "." & strPropName
                strCplrName = strExtenderName & ".Set" & strPropName & "(" & strCtrlName & ",?)"
            End If
            strFullName = strCtrlName & "." & strPropName

            If strText.Length = 0 AndAlso strResource.Length <> 0 Then
                If ResX Is Nothing Then
                    clsMessage.ShowMessage(String.Format("Internal error: Resources.ApplyResources() detected in {0}, but we failed to open a resource set", InternalName), MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                    Exit For
                Else
                    strResName2 = strResource
                    ' A key that is not found leaves strText as Nothing here;
                    ' InsertPropertyFromInitCompScan treats that the same as empty text.
                    strText = GetStringFromResourceSet(ResX, strResource)
                End If
            Else
                If MLProject.ProgrammingLanguage = enumProgrammingLanguage.clVisualBasic Then
                    ' In vb, unescape double quotes and merge continuation/concat lines with inverse of Add Concatenation Operator. That is,
                    '
                    ' "Some text" & _
                    ' " and some more text" becomes "Some text and some more text"
                    '
                    ' We won't be globally fooled by "empty string & _
                    ' "
                    strText = strText.Replace("""""", """")
                    Dim length As Integer
                    ' Loop to allow for more than one line
                    Do
                        length = strText.Length
                        strText = Regex.Replace(strText, """\s*&\s*Global\.Microsoft\.VisualBasic\.ChrW\(13\)", vbCr & """")
                        strText = Regex.Replace(strText, """\s*&\s*vbCr", vbCr & """")
                        strText = Regex.Replace(strText, """\s*&\s*Global\.Microsoft\.VisualBasic\.ChrW\(10\)", vbLf & """")
                        strText = Regex.Replace(strText, """\s*&\s*vbLf", vbLf & """")
                        strText = Regex.Replace(strText, """\s*&\s*""", "")
                    Loop While strText.Length <> length
                Else
                    strText = strText.Replace("\""", """")
                End If
            End If

            ' ExtendedProp True selects the extended-property node types.
            InsertPropertyFromInitCompScan(CtrlNode_X, ComponentNodeX, foc, strCtrlName, strPropName, strResName2, strFullName, strCplrName, True, 2, strText)
        Next

        ' Get Dotted Child Properties
        DottedProperties = AddRangeExpression.Matches(FunctionCodeSB.ToString)
        ' Pass 3: string items passed to AddRange, each stored as an indexed property.
        For Each RegularExpressionMatch_Dotted In DottedProperties
            strPropName = Nothing
            strItemName = Nothing
            strDescription = Nothing
            Dim propGroup As Group = RegularExpressionMatch_Dotted.Groups("prop")
            Dim paramsGroup As Group = RegularExpressionMatch_Dotted.Groups("params")


            Dim prefix2 As String
            Dim prefix3 As String
            Dim prefix4 As String
            Dim prefix5 As String
            DetectedControlName = Nothing
            DetectedProperty = Nothing
            DesiredControlName = Nothing
            DesiredPropName = Nothing
            Dim Counter As Integer = 0
            strPropName = propGroup.Value
            strDescription = paramsGroup.Value
            ' ComboBox1.Items gives the control ComboBox1 and the item name Items; a bare Items
            ' means a collection on the form itself.
            SplitBuffer = strPropName.Split(DelimiterDot, 2)
            UpperBound = SplitBuffer.GetUpperBound(0)
            strItemName = SplitBuffer(UpperBound)
            If SplitBuffer.Length = 1 Then
                DetectedControlName = Clss.Name
                DetectedProperty = "$this" & "." & strItemName '  Text is a property of the form itself
                DesiredControlName = Clss.Name & "." & strItemName '  Text is a property of the form itself
                DesiredPropName = DetectedProperty
            Else
                DetectedControlName = SplitBuffer(0)
                DetectedProperty = strPropName ' without Me.
                DesiredControlName = strPropName
                DesiredPropName = DetectedProperty
            End If
            ClassStringProperties = QuotedStringExpression.Matches(strDescription)
            For Each RegularExpressionMatch_Array As Match In ClassStringProperties
                strText = Nothing
                strResource = Nothing
                Dim textGroup As Group = RegularExpressionMatch_Array.Groups("text")
                Dim resGroup As Group = RegularExpressionMatch_Array.Groups("res")
                ' The index syntax follows the designer file's language. For the second literal of
                ' ComboBox1.Items in VB this gives ComboBox1.Items(1) as the compiler and full
                ' name and Items(1) as the simple name; C-style code uses [1].
                If ComponentPit.FileCodeModel.Language = "{B5E9BD33-6D3E-4B5D-925E-8A43B79820B4}" Then ' Visual Basic
                    prefix2 = String.Format("{0}({1})", DesiredPropName, Counter)
                    prefix4 = String.Format("{0}({1})", DesiredControlName, Counter)
                    prefix5 = String.Format("{0}({1})", strItemName, Counter)
                Else
                    prefix2 = String.Format("{0}[{1}]", DesiredPropName, Counter)
                    prefix4 = String.Format("{0}[{1}]", DesiredControlName, Counter)
                    prefix5 = String.Format("{0}[{1}]", strItemName, Counter)
                End If
                ' Resource names follow the designer's numbering: the first item is
                ' ComboBox1.Items, the second ComboBox1.Items1, and so on.
                If Counter = 0 Then
                    prefix3 = DetectedProperty
                Else
                    prefix3 = String.Format("{0}{1}", DetectedProperty, Counter)
                End If
                ' Incremented before the text is examined, so every literal takes an index whether
                ' or not it ends up inserted.
                Counter += 1
                strText = textGroup.Value
                strResource = resGroup.Value

                If strText.Length = 0 AndAlso strResource.Length <> 0 Then
                    If ResX Is Nothing Then
                        clsMessage.ShowMessage(String.Format("Internal error: Resources.ApplyResources() detected in {0}, but we failed to open a resource set", InternalName), MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                        Exit For
                    Else
                        ' A GetString key replaces the numbered resource name.
                        prefix3 = strResource
                        strText = GetStringFromResourceSet(ResX, strResource)
                        If strText Is Nothing Then
                            strText = ""
                        End If
                    End If
                Else
                    If MLProject.ProgrammingLanguage = enumProgrammingLanguage.clVisualBasic Then
                        ' In vb, unescape double quotes and merge continuation/concat lines with inverse of Add Concatenation Operator. That is,
                        '
                        ' "Some text" & _
                        ' " and some more text" becomes "Some text and some more text"
                        '
                        ' We won't be globally fooled by "empty string & _
                        ' "
                        strText = strText.Replace("""""", """")
                        Dim length As Integer
                        ' Loop to allow for more than one line
                        Do
                            length = strText.Length
                            strText = Regex.Replace(strText, """\s*&\s*Global\.Microsoft\.VisualBasic\.ChrW\(13\)", vbCr & """")
                            strText = Regex.Replace(strText, """\s*&\s*vbCr", vbCr & """")
                            strText = Regex.Replace(strText, """\s*&\s*Global\.Microsoft\.VisualBasic\.ChrW\(10\)", vbLf & """")
                            strText = Regex.Replace(strText, """\s*&\s*vbLf", vbLf & """")
                            strText = Regex.Replace(strText, """\s*&\s*""", "")
                        Loop While strText.Length <> length
                    Else
                        strText = strText.Replace("\""", """")
                    End If
                End If

                ' Simple name prefix5, resource name prefix3, full name prefix4 and compiler name
                ' prefix2.
                InsertPropertyFromInitCompScan(CtrlNode_X, ComponentNodeX, foc, DetectedControlName, prefix5, prefix3, prefix4, prefix2, False, 2, strText)
            Next
        Next

        ' Get properties applied by Resources.ApplyResources()
        ResourceApplications = ApplyResourcesExpression.Matches(FunctionCodeSB.ToString)
        ' Pass 4: ApplyResources calls. Their strings exist only in the .resx, so every string
        ' entry whose key starts with the given name is added.
        For Each RegularExpressionMatch_Dotted In ResourceApplications
            strComplete = Nothing
            strResource = Nothing
            strPropName = Nothing
            ctrlRA = Nothing
            DesiredPropName = Nothing

            Dim ctrlGroup As Group = RegularExpressionMatch_Dotted.Groups("ctrl")
            Dim resGroup As Group = RegularExpressionMatch_Dotted.Groups("name")
            ctrlRA = ctrlGroup.Value
            ' The trailing dot keeps Button1 from also matching keys such as Button10.Text.
            strExtendendName = resGroup.Value & "."
            ' Captured before the loop, because ctrlRA is overwritten with the class name on the
            ' first match.
            Dim CheckThisName As Boolean = (ctrlRA.Length = 0)

            If ResX Is Nothing Then
                clsMessage.ShowMessage(String.Format("Internal error: Resources.ApplyResources() detected in {0}, but we failed to open a resource set", InternalName), MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                Exit For
            Else
                ' The whole resource set is scanned once for each ApplyResources call.
                Dim itr As IDictionaryEnumerator = ResX.GetEnumerator
                Dim de As DictionaryEntry
                While itr.MoveNext
                    de = CType(itr.Current, DictionaryEntry)
                    ' The values need not be strings, but to to keep ML.net as
                    ' VB6 compatible (and any even remotely like it) as possible,
                    ' the resource keys must be string property keys
                    If TypeOf (de.Value) Is String Then
                        strComplete = CStr(de.Key)
                        If strComplete.StartsWith(strExtendendName) Then
                            ' $this.Text and Button1.Text both give Text, while Button1.Font.Name
                            ' gives Font.Name.
                            SplitBuffer = strComplete.Split(DelimiterDot, 2)
                            UpperBound = SplitBuffer.GetUpperBound(0)
                            strPropName = SplitBuffer(UpperBound)
                            strResource = CStr(de.Value)

                            If StrComp(strPropName, "Name", CompareMethod.Text) <> 0 Then
                                ' For the form itself the control becomes the class name and the
                                ' desired name becomes Form1.Text, while the resource name stays
                                ' $this.Text.
                                If CheckThisName Then
                                    ctrlRA = Clss.Name
                                    DesiredPropName = Clss.Name & "." & strPropName
                                Else
                                    DesiredPropName = strComplete
                                End If
                                ' The .resx key serves as both the resource name and the compiler
                                ' name, and the stored string value is the text.
                                InsertPropertyFromInitCompScan(CtrlNode_X, ComponentNodeX, foc, ctrlRA, strPropName, strComplete, DesiredPropName, strComplete, False, 2, strResource)

                            End If

                        End If
                    End If
                End While

            End If


        Next

' Common exit reached by every path, both the early skips and normal completion.
SkipClass:

        Class_.Dispose()

        ' Runs after every scan, including classes that were skipped.
        MarkRequiredResourcesLocal(MLProject, foc, False)

        ' Advances exactly once per component, whatever the outcome.
        IncrementProgressBar()
    End Sub

    ''' <summary>
    ''' Adds one property row under CompNode. It first looks up the string id and the Selected,
    ''' Hidden and InProjectDB flags by FullName. It adds nothing when there is neither an id nor
    ''' text, or when CompNode already has a matching child. When the property is new to the
    ''' database and there is text, it creates an id and marks languages dirty. The node type
    ''' combines ExtendedProp with Selected.
    ''' </summary>
    Private Sub InsertPropertyFromInitCompScan(ByRef CtrlNode_X As clsLanguageGridRow, ByVal CompNode As clsLanguageGridRow, ByVal foc As clsFormOrControl, ByVal CtrlName As String, ByVal PropName As String, ByVal ResName2 As String,
                                                    ByVal FullName As String, ByVal CplrName As String, ByVal ExtendedProp As Boolean, ByVal ItemLevel As Integer, ByVal Text As String)


        Dim Hidden As Boolean = False
        Dim Selected As Boolean = False
        Dim InProjectDB As Boolean = False
        ' -1 means no string id; it stays that way when the lookup finds nothing.
        Dim StringIdX As Integer = -1

        Dim InternalName As String = foc.InternalName
        StringIdX = modDbUtil.GetStringIDForProperty(foc.MLProject, InternalName, FullName, Selected, Hidden, InProjectDB)

        ' A property with no database entry and empty text is dropped. A known id keeps even an
        ' empty-text property.
        If StringIdX <> -1 OrElse Not String.IsNullOrEmpty(Text) Then
            ' Make sure we don't duplicate
            For Each ExistingNode As clsControlsNode In CompNode.Nodes
                ' A child whose Name equals PropName only has its compiler name refreshed, and
                ' nothing new is added.
                If ExistingNode.Name = PropName Then
                    ExistingNode.CompilerName = CplrName
                    Return
                End If
                ' A child with the same resource name also stops the insert, so the same resource
                ' is never listed twice.
                If ResName2 = ExistingNode.ResourceName Then
                    Return
                End If
            Next

            ' The database is written only when the property is not yet in the project database, an
            ' original language is defined and the text is not empty. Otherwise Selected keeps the lookup
            ' result and picks the node type.
            If Not InProjectDB AndAlso foc.MLProject.OriginalLanguageDefined AndAlso Not String.IsNullOrEmpty(Text) Then
                StringIdX = modDbUtil.GetOrCreateStringIdForProperty(foc.MLProject, InternalName, FullName, ResName2, Text)
                ' The new id marks languages as needing work for this component.
                modDbUtil.MarkDirtyLanguages(foc.MLProject, foc, StringIdX)
                ' A property that was just registered is shown as enabled.
                Selected = True
            End If

            Dim PropertyNodeType As enumNodeType
            ' Extended versus simple comes from the caller; Selected decides whether the disabled
            ' variant is used.
            If ExtendedProp Then
                If Selected Then
                    PropertyNodeType = enumNodeType.ntExtendedProperty
                Else
                    PropertyNodeType = enumNodeType.ntExtendedPropertyDisabled
                End If
            Else
                If Selected Then
                    PropertyNodeType = enumNodeType.ntSimpleProperty
                Else
                    PropertyNodeType = enumNodeType.ntSimplePropertyDisabled
                End If
            End If

            ' The node is created with FullName and added to the tree before its remaining fields
            ' are filled in.
            Dim PropertyNode As New clsControlsNode(PropertyNodeType, foc.MLProject, FullName, InternalName, foc.MainFile)
            ' Property nodes should sort at top in alphabetical order, above child components
            PropertyNode.SortKey = "A" & FullName
            CompNode.Nodes.Add(PropertyNode)

            PropertyNode.OriginalText = Text
            ' A property hidden in the database shows as a hidden node.
            PropertyNode.IsHidden = Hidden
            PropertyNode.FullName = FullName
            ' The id from the lookup, the newly created id, or -1.
            PropertyNode.StringId = StringIdX
            PropertyNode.SimpleName = PropName
            PropertyNode.ArrayIndexOrCount = -1 ' All non-arrays have index -1
            ' ResourceName is what later inserts compare against to detect duplicates.
            PropertyNode.ResourceName = ResName2
            PropertyNode.CompilerName = CplrName
        End If
    End Sub


#End Region


#Region " Show Progress "

    ''' <summary>
    ''' Hides the other two header views and resets the bar to the 0 to 100 range at zero. Refresh
    ''' forces an immediate repaint.
    ''' </summary>
    Private Sub ShowProgressBar()
        lblTip.Visible = False
        cboProjects.Visible = False ' This will not or should not trigger SelectedProjectChanged in Design Mode
        spProgress.Visible = True
        With spProgress
            .Text = ""
            .Value = 0
            .Maximum = 100
            .Minimum = 0
            .Refresh()
        End With
    End Sub

    ''' <summary>
    ''' Shows the project combo box and hides the tip and progress views.
    ''' </summary>
    Private Sub ShowProjectsList()
        lblTip.Visible = False
        spProgress.Visible = False
        cboProjects.Visible = True ' This will not or should not trigger SelectedProjectChanged in Design Mode
    End Sub

    ''' <summary>
    ''' Sets the tip text before showing the label, with the other two header views hidden.
    ''' </summary>
    Private Sub ShowTip(ByVal Tip As String)
        lblTip.Text = Tip
        spProgress.Visible = False
        cboProjects.Visible = False
        lblTip.Visible = True  'Shows a tip for the user's selected project
    End Sub

#End Region

End Class
