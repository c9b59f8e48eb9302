' Inspects the Visual Studio code model of a source file and rewrites its text to wire in language
' switching. UiType, AnyBasesFormOrControl and CodeElementFormOrControl classify a class by
' walking its base chain. The Add/Remove routines use FindMemberFunction and edit points to
' generate or delete ml_UpdateControls(), the calls to it, and the subscribe and unsubscribe
' statements for the LanguageChanged event. Each outcome is reported through status text and a
' tristate on a list item or ByRef arguments. Most edits go through a TextViewWrapper that the
' caller supplies; some routines save it and others leave saving to the caller. Recursive searches
' over CodeElements guard each code-model read with Try/Catch, and several stop at depth 20;
' further helpers build a line-to-attribute map, list project classes and add ASP.NET Core
' localizer plumbing.
Imports System.Text.RegularExpressions
Imports EnvDTE
Imports System.Text
Imports System.IO
Imports Wintellect.PowerCollections
Imports EnvDTE80

Module modCodeModel

  ''' <summary>
  ''' Separator array for String.Split. It takes the part of a resource name before its first dot,
  ''' for example "button1.Text" gives "button1" and "$this.Text" gives "$this".
  ''' </summary>
  Private ReadOnly DelimiterDot() As Char = New Char() {"."c}

  ''' <summary>
  ''' True only for the Window and WpfUserControl values. UiType also maps the Windows.UI.Xaml page
  ''' and user control to Window, so those count as WPF here too, and
  ''' AddMlUpdateControlsProjectItemEx returns at once for all of them.
  ''' </summary>
  Friend Function IsWPF(FocType As enumFormOrControl) As Boolean
    Return FocType = enumFormOrControl.Window OrElse
           FocType = enumFormOrControl.WpfUserControl
  End Function

  ''' <summary>
  ''' True for plain and derived forms and controls. UiType also returns Control for several base
  ''' classes outside System.Windows.Forms, so those pass this test as well.
  ''' </summary>
  Friend Function IsWinForms(FocType As enumFormOrControl) As Boolean
    Return FocType = enumFormOrControl.Form OrElse
           FocType = enumFormOrControl.DerivedForm OrElse
           FocType = enumFormOrControl.Control OrElse
           FocType = enumFormOrControl.DerivedControl
  End Function

#Region " ComputerLanguage() "

  ''' <summary>
  ''' Maps the extension of a project item to a code-model language GUID string. .vb, .cs and the
  ''' four C/C++ extensions give three different GUIDs. Any other extension, including none, gives
  ''' an empty string, and callers must treat that as "unknown language".
  ''' </summary>
  Friend Function ComputerLanguage(ByVal Pit As ProjectItem) As String
    Dim r As String = ""
    Dim Dot As String = DotExtension(Pit)
    ' String.Compare with True ignores case, so ".VB" and ".Vb" select the same GUID as ".vb".
    If String.Compare(Dot, ".vb", True) = 0 Then
      r = "{B5E9BD33-6D3E-4B5D-925E-8A43B79820B4}"
    ElseIf String.Compare(Dot, ".cs", True) = 0 Then
      r = "{B5E9BD34-6D3E-4B5D-925E-8A43B79820B4}"
    ElseIf (String.Compare(Dot, ".c", True) = 0) OrElse
           (String.Compare(Dot, ".cpp", True) = 0) OrElse
           (String.Compare(Dot, ".h", True) = 0) OrElse
           (String.Compare(Dot, ".hpp", True) = 0) Then
      r = "{B5E9BD32-6D3E-4B5D-925E-8A43B79820B4}"
    End If
    Return r
  End Function 'ComputerLanguage

#End Region ' ComputerLanguage()

#Region " CheckForUsingNamespace() "

  ''' <summary>
  ''' Makes sure the document in ViewWrapper imports NamespaceName and returns how many lines it
  ''' added, 0 or 1, so callers can keep line counts in step. Each of the four languages has its own
  ''' anchored regex; C# and Razor-C# require the trailing semicolon, and VB and Razor-VB do not. A
  ''' language outside the four cases adds nothing and returns 0.
  ''' </summary>
  Friend Function CheckForUsingNamespace(ByVal ViewWrapper As TextViewWrapper,
                                         ByVal NamespaceName As String,
                                         ByVal MLProject As clsProject,
                                         ByVal ProgrammingLanguage As enumProgrammingLanguage) As Integer
    Dim LineCount As Integer = 0
    Const Flags As vsFindOptions = vsFindOptions.vsFindOptionsRegularExpression

    Dim ep As EnvDTE.EditPoint = ViewWrapper.StartEditPoint
    ' The search runs from the top of the document. When FindPattern finds nothing the edit point
    ' stays there, so a missing directive is inserted as the first line of the file.
    ep.StartOfDocument()

    ' Search for the statement "using ThisNamespace"

    Dim Pattern As String
    Select Case ProgrammingLanguage
      Case enumProgrammingLanguage.clCSharp
        ' Regex.Escape makes the dots literal. For "A.B" the pattern is ^[ \t]*using[ \t]+A\.B[
        ' \t]*; and it also accepts blanks before the semicolon, as in "using A.B ;".
        Pattern = String.Format("^[ \t]*using[ \t]+{0}[ \t]*;", System.Text.RegularExpressions.Regex.Escape(NamespaceName))

        If Not ep.FindPattern(Pattern, Flags) Then
          ViewWrapper.InsertLine(ep, String.Format("using {0};", NamespaceName))
          LineCount += 1
        End If

      Case enumProgrammingLanguage.clVisualBasic
        ' The VB pattern has no end anchor, so any Imports line that begins with the name counts
        ' as present; for example "Imports A.B.C" satisfies a check for A.B.
        Pattern = String.Format("^[ \t]*Imports[ \t]+{0}", System.Text.RegularExpressions.Regex.Escape(NamespaceName))

        If Not ep.FindPattern(Pattern, Flags) Then
          ViewWrapper.InsertLine(ep, String.Format("Imports {0}", NamespaceName))
          LineCount += 1
        End If

      Case enumProgrammingLanguage.clCsHtml
        Pattern = String.Format("^[ \t]*@using[ \t]+{0}[ \t]*;", System.Text.RegularExpressions.Regex.Escape(NamespaceName))

        If Not ep.FindPattern(Pattern, Flags) Then
          ViewWrapper.InsertLine(ep, String.Format("@using {0};", NamespaceName))
          LineCount += 1
        End If

      Case enumProgrammingLanguage.clVbHtml
        Pattern = String.Format("^[ \t]*@Imports[ \t]+{0}", System.Text.RegularExpressions.Regex.Escape(NamespaceName))

        If Not ep.FindPattern(Pattern, Flags) Then
          ViewWrapper.InsertLine(ep, String.Format("@Imports {0}", NamespaceName))
          LineCount += 1
        End If

    End Select

    Return LineCount
  End Function

  ''' <summary>
  ''' Adds "using MultiLang;" at the top of the item's document when no such C# directive exists,
  ''' and returns True only if it inserted the line. Only the C# form is searched, so callers use it
  ''' for C# files, as in the C# branch of AddMlUpdateControlsProjectItemEx. SaveConditional runs in
  ''' both cases before the wrapper is disposed.
  ''' </summary>
  Friend Function CheckForUsingMultiLang(ByVal Pit As ProjectItem) As Boolean
    Dim Result As Boolean = False

    ' A private wrapper is opened on the item here, unlike CheckForUsingNamespace, which edits
    ' through the caller's wrapper.
    Using ViewWrapper As New TextViewWrapper(Pit, False)

      Dim ep As EnvDTE.EditPoint = ViewWrapper.StartEditPoint
      ep.StartOfDocument()

      ' Search for the statement "using MultiLang"
      Const Pattern As String = "^[ \t]*using[ \t]+MultiLang[ \t]*;"
      Const Flags As vsFindOptions = vsFindOptions.vsFindOptionsRegularExpression

      If Not ep.FindPattern(Pattern, Flags) Then
        ViewWrapper.InsertLine(ep, "using MultiLang;")
        Result = True
      End If

      ViewWrapper.SaveConditional()

    End Using

    Return Result
  End Function 'CheckForUsingMultiLang

  ''' <summary>
  ''' Deletes the first "using MultiLang;" line of the document together with its line break.
  ''' MatchInHiddenText lets the search reach text inside collapsed regions. When the directive is
  ''' absent nothing changes, but SaveConditional is still called.
  ''' </summary>
  Friend Sub RemoveUsingMultiLang(ByVal Pit As ProjectItem)

    Using ViewWrapper As New TextViewWrapper(Pit, False)
      Dim ep As EnvDTE.EditPoint = ViewWrapper.StartEditPoint
      Dim ep2 As EnvDTE.EditPoint = Nothing

      ' Search for the statement "using MultiLang"
      Const Pattern As String = "^[ \t]*using[ \t]+MultiLang[ \t]*;"
      Const Flags As vsFindOptions = vsFindOptions.vsFindOptionsRegularExpression Or
                                    vsFindOptions.vsFindOptionsMatchInHiddenText

      ' On success ep is at the start of the match and ep2 at its end. Moving both to their line
      ' starts and ep2 one line further makes the delete span exactly the directive line and its
      ' newline.
      If ep.FindPattern(Pattern, Flags, ep2) Then
        ep.StartOfLine()
        ep2.StartOfLine()
        ep2.LineDown()
        ep.Delete(ep2)
      End If

      ViewWrapper.SaveConditional()
    End Using

  End Sub 'RemoveUsingMultiLang

#End Region ' CheckForUsingNamespace()

#Region " Determine which type of form or control "

  ''' <summary>
  ''' Classifies a base-class full name by exact comparison against a fixed list. Several unrelated
  ''' bases collapse onto Control or Window. Any name not listed, including an empty one, gives
  ''' NoneOfThem, which AnyBasesFormOrControl reads as "keep walking up the chain".
  ''' </summary>
  Friend Function UiType(ByVal FullName As String) As enumFormOrControl
    Dim Result As enumFormOrControl

    ' C++/CLI names use "::". For example "System::Windows::Forms::UserControl" becomes
    ' "System.Windows.Forms.UserControl" and then maps to Control.
    FullName = Replace(FullName, "::", ".")

    If FullName = "System.Windows.Forms.Form" Then
      Result = enumFormOrControl.Form
    ElseIf FullName = "System.Windows.Forms.UserControl" Then
      Result = enumFormOrControl.Control
    ElseIf FullName = "Microsoft.Office.Tools.Ribbon.OfficeRibbon" Then
      Result = enumFormOrControl.Control
    ElseIf FullName = "AddinExpress.MSO.ADXAddinModule" Then
      Result = enumFormOrControl.Control
    ElseIf FullName = "System.Web.UI.Page" Then
      Result = enumFormOrControl.WebPage
    ElseIf FullName = "System.Web.UI.UserControl" Then
      Result = enumFormOrControl.WebControl
    ElseIf FullName = "System.Web.UI.MasterPage" Then
      Result = enumFormOrControl.MasterPage
    ElseIf FullName = "Prodige.Drawing.Picture" Then
      Result = enumFormOrControl.ProdigeDrawingPicture
    ElseIf FullName = "DevExpress.XtraReports.UI.XtraReport" Then
      Result = enumFormOrControl.Control
    ElseIf FullName = "System.Windows.Window" Then
      Result = enumFormOrControl.Window
    ElseIf FullName = "System.Windows.Controls.UserControl" Then
      Result = enumFormOrControl.WpfUserControl
    ElseIf FullName = "Windows.UI.Xaml.Controls.Page" Then
      Result = enumFormOrControl.Window
    ElseIf FullName = "Windows.UI.Xaml.Controls.UserControl" Then
      Result = enumFormOrControl.Window
    Else
      Result = enumFormOrControl.NoneOfThem
    End If

    Return Result
  End Function 'UiType

  ''' <summary>
  ''' Walks up the first base of cc, one level per pass, until UiType recognises a base name or the
  ''' chain ends. BaseClassName receives the nearest base's full name, not the recognised ancestor.
  ''' If any visited base is defined in the project, a Form or Control result is upgraded to
  ''' DerivedForm or DerivedControl, which makes the generated ml_UpdateControls() an override.
  ''' </summary>
  Friend Function AnyBasesFormOrControl(ByVal cc As CodeClass, ByRef BaseClassName As String) As enumFormOrControl
    Const OnePass As Integer = 0
    Dim FormOrControl As enumFormOrControl
    Dim Depth As Integer = OnePass
    Dim DerivedClass As Boolean = False
    Dim RawClassName As String = ""

    FormOrControl = enumFormOrControl.NoneOfThem
    BaseClassName = ""

    Do While FormOrControl = enumFormOrControl.NoneOfThem AndAlso cc IsNot Nothing
      ' The walk stops at a class outside the project and at a class with no bases. An external
      ' base such as System.Windows.Forms.Form is still classified by name in the pass that
      ' reached it; this test only prevents looking above it.
      If (cc.InfoLocation = vsCMInfoLocation.vsCMInfoLocationExternal) OrElse (CodeElementsCount(cc.Bases) = 0) Then
        Exit Do
      Else
        ' CodeElements collections are 1-based, so Item(1) is the first listed base. Only that
        ' base is followed.
        Dim BaseOrig As CodeElement = cc.Bases.Item(1)
        If BaseOrig Is Nothing Then Exit Do

        Try
          ' DerivedClass stays True once any visited base lives in the project. For example, with
          ' MyForm : BaseForm : Form and BaseForm in the project, pass 1 sets DerivedClass and
          ' finds no match for BaseForm; pass 2 reads Form and returns Form, which is upgraded to
          ' DerivedForm below.
          If BaseOrig.InfoLocation = vsCMInfoLocation.vsCMInfoLocationProject Then
            DerivedClass = True
          End If
        Catch exc As Exception
          Log("Error reading InfoLocation in modCodeModel.AnyBasesFormOrControl()")
        End Try

        ' If FullName fails, the name stays empty, so this pass skips classification but still
        ' tries to descend by Kind. The log lines record the class and its files.
        Try
          RawClassName = BaseOrig.FullName
        Catch exc As Exception
          RawClassName = ""
          Log("Error reading BaseClassName in modCodeModel.AnyBasesFormOrControl()")
          Log("Class={0}", cc.FullName)
          For i As Integer = 0 To cc.ProjectItem.FileCount - 1
            Log("ProjectItem={0}", cc.ProjectItem.FileNames(i))
          Next i
        End Try

        If RawClassName.Length > 0 Then
          ' Only the first name read is kept. In the example above BaseClassName ends as BaseForm,
          ' even though the match came from Form.
          If BaseClassName.Length = 0 Then
            BaseClassName = RawClassName
          End If
          FormOrControl = UiType(RawClassName)
        End If

        If FormOrControl = enumFormOrControl.NoneOfThem Then
          ' To descend, a managed class element is used as a CodeClass directly. A C++ base
          ' element is a separate kind whose Class property, reached late-bound through CObj,
          ' gives the class. Any other kind, such as an interface, ends the walk with NoneOfThem.
          If BaseOrig.Kind = vsCMElement.vsCMElementClass Then
            cc = DirectCast(BaseOrig, CodeClass)
          ElseIf BaseOrig.Kind = vsCMElement.vsCMElementVCBase Then
            cc = CType(CObj(BaseOrig).Class, CodeClass)
          Else
            Exit Do
          End If
        End If
      End If
      Depth += 1
    Loop

    ' Only Form and Control have derived variants. WPF, web and other results are returned
    ' unchanged even when a project base was seen.
    If FormOrControl <> enumFormOrControl.NoneOfThem AndAlso DerivedClass Then
      Select Case FormOrControl
        Case enumFormOrControl.Form
          FormOrControl = enumFormOrControl.DerivedForm
        Case enumFormOrControl.Control
          FormOrControl = enumFormOrControl.DerivedControl
      End Select
    End If

    Return FormOrControl
  End Function 'AnyBasesFormOrControl

  ''' <summary>
  ''' Classifies any code element. Non-class elements give NoneOfThem and an empty BaseClassName. A
  ''' class element that is not a CodeClass also gives NoneOfThem, but it leaves BaseClassName as
  ''' the caller passed it.
  ''' </summary>
  Friend Function CodeElementFormOrControl(ByVal ce As CodeElement,
                                           ByRef BaseClassName As String) As enumFormOrControl
    Dim FormOrControl As enumFormOrControl
    If ce.Kind = vsCMElement.vsCMElementClass Then
      Dim cc As CodeClass = TryCast(ce, CodeClass)

      If cc Is Nothing Then
        FormOrControl = enumFormOrControl.NoneOfThem
      Else
        FormOrControl = AnyBasesFormOrControl(cc, BaseClassName)
      End If
    Else
      FormOrControl = enumFormOrControl.NoneOfThem
      BaseClassName = ""
    End If

    Return FormOrControl
  End Function 'CodeElementFormOrControl

  ''' <summary>
  ''' Overload for callers that need only the classification; the base name is discarded.
  ''' </summary>
  Friend Function CodeElementFormOrControl(ByVal ce As CodeElement) As enumFormOrControl
    Dim BaseClassName As String = String.Empty
    Return CodeElementFormOrControl(ce, BaseClassName)
  End Function 'CodeElementFormOrControl

#End Region ' Determine which type of form or control

#Region " Add ml_UpdateControls() to project item "

  ''' <summary>
  ''' Tells whether Pattern occurs inside the element cel. FindPattern scans from the element start
  ''' to the end of the document, so a match is accepted only if its end lies strictly before
  ''' cel.EndPoint. A match beyond the element, one ending exactly at its end, or no match at all
  ''' gives False.
  ''' </summary>
  Friend Function FindPattern(ByVal cel As CodeElement,
                              ByVal Pattern As String,
                              ByVal FindOptions As vsFindOptions) As Boolean
    Dim epStart As EnvDTE.EditPoint = cel.StartPoint.CreateEditPoint
    Dim epEnd As EnvDTE.EditPoint = Nothing

    If epStart.FindPattern(Pattern, FindOptions, epEnd) Then
      If epEnd.LessThan(cel.EndPoint) Then
        Return True
      End If
    End If
    Return False
  End Function

  ''' <summary>
  ''' Regenerates ml_UpdateControls() in a non-WPF class. An existing copy is deleted and the new
  ''' one is written at the same place; otherwise the new one goes just before the class's closing
  ''' line. The body is built in a StringBuilder with one line per enabled string row of the
  ''' component's controls tree, in the syntax of the user-code file's language. Its form depends on
  ''' project type (web, store app or other) and on the effective update-controls mode. The document
  ''' is saved at the end.
  ''' </summary>
  Friend Sub AddMlUpdateControlsProjectItemEx(ByVal ViewWrapper As TextViewWrapper,
                                              ByVal foc As clsFormOrControl,
                                              ByVal DesignerClass As CodeElement)

    ' WPF components return at once, leaving MlUpdateControlsDirty and the document untouched.
    If Not IsWPF(foc.UiType) Then
      Dim FunctionEl As CodeElement
      Dim epInsert As EditPoint
      Dim IndentString As String
      ' "^\s*" matches the leading whitespace of a line, possibly empty. For "    End Class" it
      ' gives four spaces; the generated text copies that indentation.
      Dim TrimRegex As New Regex("^\s*")
      Dim LineText As String

      Dim UserCodePit As ProjectItem = foc.UserCodePit
      Dim ClassName As String = foc.InternalName
      Dim MLProject = foc.MLProject
      Dim UpdateControlsMode = foc.EffectiveUpdateControlsMode

      ' The flag is cleared before the sanity check, so it is reset even when the method exits
      ' without writing anything.
      foc.MlUpdateControlsDirty = False

      ' Sanity checks
      If (DesignerClass Is Nothing) OrElse (UserCodePit Is Nothing) Then Exit Sub

      Dim InternalName As String
      Dim ImplementingClass As CodeClass = TryCast(DesignerClass, CodeClass)
      If ImplementingClass IsNot Nothing Then
        InternalName = ImplementingClass.Name
      Else
        Dim vcClass As Microsoft.VisualStudio.VCCodeModel.VCCodeClass = TryCast(DesignerClass, Microsoft.VisualStudio.VCCodeModel.VCCodeClass)
        If vcClass IsNot Nothing Then
          InternalName = vcClass.Name
        End If
      End If

      ' First try to find ml_UpdateControls() using the CodeModel.
      FunctionEl = FindMemberFunction(DesignerClass, "ml_UpdateControls")

      ' An existing function is removed from the start of its first line, and the indentation of
      ' that line is reused. epInsert then marks the gap where the new version is inserted.
      If FunctionEl IsNot Nothing Then

        ' ml_UpdateControls() exists. Delete it.
        epInsert = FunctionEl.StartPoint.CreateEditPoint
        epInsert.StartOfLine()

        ' Store the indent string of ml_UpdateControls() in IndentString
        LineText = epInsert.GetText(epInsert.LineLength)
        IndentString = TrimRegex.Match(LineText).Value

        ' Delete all of ml_UpdateControls()
        Dim epEnd As EditPoint = FunctionEl.EndPoint.CreateEditPoint
        ' EndPoint is just after End Sub or the closing brace. Moving to the start of the next
        ' line makes the delete take the final newline too, so the new text fills the same lines.
        epEnd.StartOfLine()
        epEnd.LineDown()
        ViewWrapper.Delete(epInsert, epEnd)

      Else

        ' ml_UpdateControls() doesn't exist.
        ' Place the insert point before the end of the form or control class
        epInsert = DesignerClass.EndPoint.CreateEditPoint
        epInsert.StartOfLine()

        ' Store the indent string of ml_UpdateControls() in IndentString
        LineText = epInsert.GetText(epInsert.LineLength)
        ' With no existing function, the insert point is the start of the class's closing line.
        ' Its indentation plus two spaces gives the member indent; for example "  End Class"
        ' yields four spaces.
        IndentString = TrimRegex.Match(LineText).Value & "  "

        ' Add "private:"
        Select Case UserCodePit.FileCodeModel.Language
          ' Only C++ gets a "private:" line so the new member has private access; the VB and C#
          ' cases add nothing.
          Case clsSourceCodeLanguage.cmcUidLanguageVbNet
          Case clsSourceCodeLanguage.cmcUidLanguageCsharp
          Case clsSourceCodeLanguage.cmcUidLanguageCpp
            If UserCodePit.FileCodeModel.Language = clsSourceCodeLanguage.cmcUidLanguageCpp Then
              ViewWrapper.InsertLine(epInsert, IndentString & "private:")
            End If
        End Select
      End If

      ' --- Generate the new ml_UpdateControls() function

      Dim UpdateControlsFunc As New StringBuilder

      Select Case UserCodePit.FileCodeModel.Language
        Case clsSourceCodeLanguage.cmcUidLanguageVbNet

          ' Header choice: store apps get a private Sub preceded by a blank line. A derived class
          ' overrides the method and first calls the base version, so inherited controls are
          ' updated too. Any other class declares it Overridable so that derived classes in the
          ' project can extend it.
          If MLProject.WindowsStoreApp Then
            UpdateControlsFunc.AppendLine()
            UpdateControlsFunc.Append(IndentString)
            UpdateControlsFunc.AppendLine("Private Sub ml_UpdateControls()")
          ElseIf foc.DerivedClass Then
            UpdateControlsFunc.Append(IndentString)
            UpdateControlsFunc.AppendLine("Protected Overrides Sub ml_UpdateControls()")
            UpdateControlsFunc.Append(IndentString)
            UpdateControlsFunc.AppendLine("  MyBase.ml_UpdateControls()")
          Else
            UpdateControlsFunc.Append(IndentString)
            UpdateControlsFunc.AppendLine("Protected Overridable Sub ml_UpdateControls()")
          End If

        Case clsSourceCodeLanguage.cmcUidLanguageCsharp

          ' In MLString mode the generated C# calls ml.ml_string, so a "using MultiLang;" line
          ' is added to the user code file.
          If MLProject.SourceCodeSupport = enumSourceCodeSupport.MLString Then
            CheckForUsingMultiLang(UserCodePit)
          End If

          ' The same three header shapes as VB, in C# syntax with the opening brace. The closing
          ' brace is appended after the row loop.
          If MLProject.WindowsStoreApp Then
            UpdateControlsFunc.Append(IndentString)
            UpdateControlsFunc.AppendLine("private void ml_UpdateControls()")
            UpdateControlsFunc.Append(IndentString)
            UpdateControlsFunc.AppendLine("{")
          ElseIf foc.DerivedClass Then
            UpdateControlsFunc.Append(IndentString)
            UpdateControlsFunc.AppendLine("protected override void ml_UpdateControls()")
            UpdateControlsFunc.Append(IndentString)
            UpdateControlsFunc.AppendLine("{")
            UpdateControlsFunc.Append(IndentString)
            UpdateControlsFunc.AppendLine("  base.ml_UpdateControls() ;")
          Else
            UpdateControlsFunc.Append(IndentString)
            UpdateControlsFunc.AppendLine("protected virtual void ml_UpdateControls()")
            UpdateControlsFunc.Append(IndentString)
            UpdateControlsFunc.AppendLine("{")
          End If

        ' C++ always gets a plain member function, whatever the class hierarchy.
        Case clsSourceCodeLanguage.cmcUidLanguageCpp

          UpdateControlsFunc.Append(IndentString)
          UpdateControlsFunc.AppendLine("void ml_UpdateControls()")
          UpdateControlsFunc.Append(IndentString)
          UpdateControlsFunc.AppendLine("{")

      End Select

      ' Both local modes need a ComponentResourceManager named resources, because the row lines
      ' below call resources.GetString or resources.ApplyResources. ClassName2 is foc.InternalName
      ' with any path and final extension removed, and is used as the type whose resources are
      ' read.
      If UpdateControlsMode = clsAddInSettings.enumUpdateControlsMode.ExplicitLocal _
          OrElse
         UpdateControlsMode = clsAddInSettings.enumUpdateControlsMode.ImplicitLocal Then
        Dim ClassName2 As String = Path.GetFileNameWithoutExtension(foc.InternalName)
        Select Case UserCodePit.FileCodeModel.Language
          Case clsSourceCodeLanguage.cmcUidLanguageVbNet
            UpdateControlsFunc.Append(IndentString)
            UpdateControlsFunc.AppendLine(String.Format("  Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType({0}))", ClassName2))
          Case clsSourceCodeLanguage.cmcUidLanguageCsharp
            UpdateControlsFunc.Append(IndentString)
            UpdateControlsFunc.AppendLine(String.Format("  System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager ( typeof ( {0} ) );", ClassName2))
          Case clsSourceCodeLanguage.cmcUidLanguageCpp
            UpdateControlsFunc.Append(IndentString)
            UpdateControlsFunc.AppendLine(String.Format("  System::ComponentModel::ComponentResourceManager^  resources = (gcnew System::ComponentModel::ComponentResourceManager({0}::typeid));", ClassName2))
        End Select
      End If

      ' Without a controls tree node the function is still written, with only its header, the
      ' optional resources line and its closing line.
      Dim ControlsTreeNode = FindComponentInControlsTreeByInternalName(MLProject, ClassName)
      If ControlsTreeNode IsNot Nothing Then
        ' Holds the control names that already have an ApplyResources line. In ImplicitLocal mode
        ' each control is then applied once, even when several of its properties have rows.
        Dim AddedFields As New [Set](Of String)
        Dim StringTableEntries = GetEnabledNodes(ControlsTreeNode)

        If IsWPF(foc.UiType) Then
          XamlParser.MakeSureParentsHaveNames(StringTableEntries, foc, NameOrUID.Name)
        End If

        ' Each row is one localizable string. StringId is written unquoted into the generated
        ' calls, and OriginalText is the text embedded as a literal.
        For Each cstei As clsLanguageGridRow In StringTableEntries
          Dim NodeType As enumNodeType = cstei.NodeType
          Dim OriginalText As String = cstei.OriginalText
          Dim Index As Integer

          ' Only the first line of the original text is embedded, so each literal stays on one
          ' source line. Cutting at CRLF, then CR, then LF covers all three break styles; for
          ' example "OK\r\nCancel" becomes "OK".
          Index = OriginalText.IndexOf(ControlChars.CrLf)
          If Index <> -1 Then OriginalText = OriginalText.Substring(0, Index)

          Index = OriginalText.IndexOf(ControlChars.Cr)
          If Index <> -1 Then OriginalText = OriginalText.Substring(0, Index)

          Index = OriginalText.IndexOf(ControlChars.Lf)
          If Index <> -1 Then OriginalText = OriginalText.Substring(0, Index)

          If MLProject.WebProject Then
            ' In web projects each row's AssociatedObject must be an HtmlStringInfo;
            ' TagIdAttribute names the element whose InnerHtml is set. A VB example is:
            ' lblTitle.InnerHtml = ml_string ( 12, "Title" ).
            Dim Control As HtmlStringInfo = DirectCast(cstei.AssociatedObject, HtmlStringInfo)
            Select Case UserCodePit.FileCodeModel.Language
              Case clsSourceCodeLanguage.cmcUidLanguageVbNet
                ' VB escapes a quote by doubling it, so say "hi" becomes say ""hi"".
                Dim Text = Replace(OriginalText, """", """""")
                UpdateControlsFunc.Append(IndentString)
                UpdateControlsFunc.AppendLine(String.Format("  {0}.InnerHtml = ml_string ( {1}, ""{2}"" )", Control.TagIdAttribute, cstei.StringId, Text))
              Case clsSourceCodeLanguage.cmcUidLanguageCsharp
                ' Backslashes are escaped before quotes; otherwise the backslash put in front of
                ' each quote would be doubled again. For example C:\x "y" becomes C:\\x "y" and
                ' then C:\\x \"y\".
                Dim Text = Replace(OriginalText, "\", "\\")
                Text = Replace(Text, """", "\""")
                UpdateControlsFunc.Append(IndentString)
                UpdateControlsFunc.AppendLine(String.Format("  {0}.InnerHtml = ml.ml_string ( {1}, ""{2}"" ) ;", Control.TagIdAttribute, cstei.StringId, Text))
              Case clsSourceCodeLanguage.cmcUidLanguageCpp
                Dim Text = Replace(OriginalText, "\", "\\")
                Text = Replace(Text, """", "\""")
                UpdateControlsFunc.Append(IndentString)
                UpdateControlsFunc.AppendLine(String.Format("  {0}->InnerHtml = ML_STRING ( {1}, ""{2}"" ) ;", Control.TagIdAttribute, cstei.StringId, Text))
            End Select

          ElseIf MLProject.WindowsStoreApp Then
            ' Store apps read strings by resource name. The name's dots become slashes, so
            ' "Button1.Content" is read with ml.GetString("Button1/Content"). C++ and other
            ' languages produce no line for these rows.
            Dim NodeEx As clsControlsNodeBase = TryCast(cstei, clsControlsNodeBase)
            Dim CompilerName As String = NodeEx.CompilerName
            Dim ResourceName As String = NodeEx.ResourceName
            Select Case UserCodePit.FileCodeModel.Language
              Case clsSourceCodeLanguage.cmcUidLanguageVbNet
                ResourceName = ResourceName.Replace("."c, "/"c)
                Dim StringExpression As String = String.Format("ml.GetString(""{0}"" )", ResourceName)
                UpdateControlsFunc.Append(IndentString)
                UpdateControlsFunc.AppendLine(String.Format("  {0} = {1}", CompilerName, StringExpression))
              Case clsSourceCodeLanguage.cmcUidLanguageCsharp
                ResourceName = ResourceName.Replace("."c, "/"c)
                Dim StringExpression As String = String.Format("ml.GetString(""{0}"" )", ResourceName)
                UpdateControlsFunc.Append(IndentString)
                UpdateControlsFunc.AppendLine(String.Format("  {0} = {1} ;", CompilerName, StringExpression))
              Case clsSourceCodeLanguage.cmcUidLanguageCpp
                ' no action
              Case Else
                ' no action
            End Select

          ElseIf IsWPF(foc.UiType) Then
            Dim NodeEx As clsControlsNodeBase = TryCast(cstei, clsControlsNodeBase)
            Dim CompilerName As String = NodeEx.CompilerName
            Dim ResourceName As String = NodeEx.ResourceName
            ' Rows for System.Windows.Setter elements produce no line. Without MLString support
            ' the right-hand side comes from the project's PrefixNamespaceForNamedResources for
            ' the resource name. With MLString support an ml_string call embeds the id and the
            ' escaped text.
            If Not MatchesNoCase(NodeEx.ProgID, "System.Windows.Setter") Then
              If MLProject.SourceCodeSupport <> enumSourceCodeSupport.MLString Then
                Dim StringExpression As String = CStr(MLProject.PrefixNamespaceForNamedResources(ResourceName, False))
                Select Case UserCodePit.FileCodeModel.Language
                  Case clsSourceCodeLanguage.cmcUidLanguageVbNet
                    UpdateControlsFunc.Append(IndentString)
                    UpdateControlsFunc.AppendLine(String.Format("  {0} = {1}", CompilerName, StringExpression))
                  Case clsSourceCodeLanguage.cmcUidLanguageCsharp
                    UpdateControlsFunc.Append(IndentString)
                    UpdateControlsFunc.AppendLine(String.Format("  {0} = {1} ;", CompilerName, StringExpression))
                End Select
              Else
                Select Case UserCodePit.FileCodeModel.Language
                  Case clsSourceCodeLanguage.cmcUidLanguageVbNet
                    Dim Text = Replace(OriginalText, """", """""")
                    Dim StringExpression As String = String.Format("ml_string ( {0}, ""{1}"" )", cstei.StringId, Text)
                    UpdateControlsFunc.Append(IndentString)
                    UpdateControlsFunc.AppendLine(String.Format("  {0} = {1}", CompilerName, StringExpression))
                  Case clsSourceCodeLanguage.cmcUidLanguageCsharp
                    Dim Text = Replace(OriginalText, "\", "\\")
                    Text = Replace(Text, """", "\""")
                    Dim StringExpression As String = String.Format("ml.ml_string ( {0}, ""{1}"" )", cstei.StringId, Text)
                    UpdateControlsFunc.Append(IndentString)
                    UpdateControlsFunc.AppendLine(String.Format("  {0} = {1} ;", CompilerName, StringExpression))
                End Select
              End If
            End If

          Else

            ' Rows for all other classes. CompilerName is the target expression, with "$this"
            ' standing for the instance; each language rewrites it before it is used.
            Dim NodeEx As clsControlsNodeBase = TryCast(cstei, clsControlsNodeBase)
            Dim CompilerName As String = NodeEx.CompilerName
            Dim ResourceName As String = NodeEx.ResourceName
            Select Case UserCodePit.FileCodeModel.Language
              Case clsSourceCodeLanguage.cmcUidLanguageVbNet
                ' Example: "$this.Text" becomes "Me.Text", so the form's own caption can be
                ' assigned.
                CompilerName = Replace(CompilerName, "$this", "Me")
                Dim Text = Replace(OriginalText, """", """""")
                Dim StringExpression As String
                ' ExplicitGlobal reads by string id. With MLString support the original text is
                ' embedded as the second argument; otherwise the generated property "_" plus the
                ' id is used, for example id 42 gives ml_resources.MultiLang._42. Other modes read
                ' by resource name from the local "resources" manager.
                If UpdateControlsMode = clsAddInSettings.enumUpdateControlsMode.ExplicitGlobal Then
                  If MLProject.SourceCodeSupport = enumSourceCodeSupport.MLString Then
                    StringExpression = String.Format("ml_string ( {0}, ""{1}"" )", cstei.StringId, Text)
                  Else
                    StringExpression = String.Format("ml_resources.MultiLang._{0}", cstei.StringId)
                  End If
                Else
                  StringExpression = String.Format("resources.GetString(""{0}"")", ResourceName)
                End If
                If NodeType = enumNodeType.ntExtendedProperty Then
                  ' For extended properties CompilerName is a whole statement template with "?"
                  ' where the string belongs. The expression is substituted rather than assigned;
                  ' for example "X(?)" becomes X(resources.GetString("...")).
                  CompilerName = CompilerName.Replace("?", StringExpression)
                  UpdateControlsFunc.Append(IndentString)
                  UpdateControlsFunc.AppendLine(String.Format("  {0}", CompilerName))
                Else
                  ' ImplicitLocal emits one ApplyResources call per control instead of one
                  ' assignment per property. The control name is the resource name up to its first
                  ' dot, so "button1.Text" and "button1.ToolTip" both give button1, and the second
                  ' row is skipped through AddedFields. The class itself, "$this", is applied to
                  ' Me.
                  If UpdateControlsMode = clsAddInSettings.enumUpdateControlsMode.ImplicitLocal Then
                    Dim PropertyName As String = ResourceName.Split(DelimiterDot)(0)
                    If AddedFields.Contains(PropertyName) Then Continue For
                    AddedFields.Add(PropertyName)
                    If PropertyName = "$this" Then
                      UpdateControlsFunc.Append(IndentString)
                      UpdateControlsFunc.AppendLine("  resources.ApplyResources(Me, ""$this"")")
                    Else
                      UpdateControlsFunc.Append(IndentString)
                      UpdateControlsFunc.AppendLine(String.Format("  resources.ApplyResources(Me.{0}, ""{1}"")", PropertyName, PropertyName))
                    End If
                  Else
                    ' Other modes assign the chosen expression directly. In ExplicitLocal a row
                    ' gives, for example:   Me.Label1.Text = resources.GetString("Label1.Text").
                    UpdateControlsFunc.Append(IndentString)
                    UpdateControlsFunc.AppendLine(String.Format("  {0} = {1}", CompilerName, StringExpression))
                  End If
                End If

              Case clsSourceCodeLanguage.cmcUidLanguageCsharp
                ' Mirrors the VB branch: $this becomes this, C# escaping is used and statements
                ' end with a semicolon.
                CompilerName = Replace(CompilerName, "$this", "this")
                Dim Text As String = Replace(OriginalText, "\", "\\")
                Text = Replace(Text, """", "\""")
                Dim StringExpression As String
                If UpdateControlsMode = clsAddInSettings.enumUpdateControlsMode.ExplicitGlobal Then
                  If MLProject.SourceCodeSupport = enumSourceCodeSupport.MLString Then
                    ' The C# form of the MLString call is qualified as ml.ml_string; this is why
                    ' the C# header branch made sure "using MultiLang;" is present.
                    StringExpression = String.Format("ml.ml_string ( {0}, ""{1}"" )", cstei.StringId, Text)
                  Else
                    StringExpression = String.Format("ml_resources.MultiLang._{0}", cstei.StringId)
                  End If
                Else
                  StringExpression = String.Format("resources.GetString(""{0}"")", ResourceName)
                End If
                If NodeType = enumNodeType.ntExtendedProperty Then
                  CompilerName = CompilerName.Replace("?", StringExpression)
                  UpdateControlsFunc.Append(IndentString)
                  UpdateControlsFunc.AppendLine(String.Format("  {0} ;", CompilerName))
                Else
                  If UpdateControlsMode = clsAddInSettings.enumUpdateControlsMode.ImplicitLocal Then
                    Dim PropertyName As String = ResourceName.Split(DelimiterDot)(0)
                    If AddedFields.Contains(PropertyName) Then Continue For
                    AddedFields.Add(PropertyName)
                    If PropertyName = "$this" Then
                      UpdateControlsFunc.Append(IndentString)
                      UpdateControlsFunc.AppendLine("  resources.ApplyResources(this, ""$this"") ;")
                    Else
                      UpdateControlsFunc.Append(IndentString)
                      UpdateControlsFunc.AppendLine(String.Format("  resources.ApplyResources(this.{0}, ""{1}"") ;", PropertyName, PropertyName))
                    End If
                  Else
                    UpdateControlsFunc.Append(IndentString)
                    UpdateControlsFunc.AppendLine(String.Format("  {0} = {1} ;", CompilerName, StringExpression))
                  End If
                End If

              ' C++ turns every dot of the target into "->", so "$this.label1.Text" becomes
              ' "this->label1->Text". Extended properties and the non-implicit modes embed
              ' ML_STRING with the string id and escaped text. ImplicitLocal applies resources per
              ' control, using wide literals.
              Case clsSourceCodeLanguage.cmcUidLanguageCpp
                CompilerName = Replace(CompilerName, "$this", "this")
                CompilerName = Replace(CompilerName, ".", "->")
                Dim Text As String = Replace(OriginalText, "\", "\\")
                Text = Replace(Text, """", "\""")
                Dim StringExpression As String
                If UpdateControlsMode = clsAddInSettings.enumUpdateControlsMode.ExplicitGlobal Then
                  StringExpression = String.Format("ML_STRING ( {0}, ""{1}"" )", cstei.StringId, Text)
                Else
                  StringExpression = String.Format("resources->GetString(L""{0}"")", ResourceName)
                End If
                If NodeType = enumNodeType.ntExtendedProperty Then
                  CompilerName = CompilerName.Replace("?", String.Format("ML_STRING ( {0}, ""{1}"" )", cstei.StringId, Text))
                  UpdateControlsFunc.Append(IndentString)
                  UpdateControlsFunc.AppendLine(String.Format("  {0} ;", CompilerName))
                ElseIf UpdateControlsMode = clsAddInSettings.enumUpdateControlsMode.ImplicitLocal Then
                  Dim PropertyName As String = ResourceName.Split(DelimiterDot)(0)            ' $this.AccessibleHelp -> "$this"
                  If Not AddedFields.Contains(PropertyName) Then
                    AddedFields.Add(PropertyName)
                    If PropertyName = "$this" Then
                      UpdateControlsFunc.Append(IndentString)
                      UpdateControlsFunc.AppendLine("  resources->ApplyResources(this, ""$this"") ;")
                    Else
                      UpdateControlsFunc.Append(IndentString)
                      ' Example: resources->ApplyResources(this->button1, L"button1") ; with the
                      ' control name passed as a wide string.
                      UpdateControlsFunc.AppendLine(String.Format("  resources->ApplyResources(this->{0}, L""{1}"") ;", PropertyName, PropertyName))
                    End If
                  End If
                Else
                  UpdateControlsFunc.Append(IndentString)
                  UpdateControlsFunc.AppendLine(String.Format("  {0} = ML_STRING ( {1}, ""{2}"" ) ;", CompilerName, cstei.StringId, Text))
                End If

            End Select

          End If
        Next
      End If

      ' End the generated function
      Select Case UserCodePit.FileCodeModel.Language
        ' Closes the function to match its header: End Sub for VB, and a brace for C# and C++.
        Case clsSourceCodeLanguage.cmcUidLanguageVbNet
          UpdateControlsFunc.Append(IndentString)
          UpdateControlsFunc.AppendLine("End Sub")
        Case clsSourceCodeLanguage.cmcUidLanguageCsharp
          UpdateControlsFunc.Append(IndentString)
          UpdateControlsFunc.AppendLine("}")
        Case clsSourceCodeLanguage.cmcUidLanguageCpp
          UpdateControlsFunc.Append(IndentString)
          UpdateControlsFunc.AppendLine("}")
      End Select

      ' Insert the ml_UpdateControls() function generated above
      ViewWrapper.Insert(epInsert, UpdateControlsFunc.ToString)
      ViewWrapper.Save()
    End If
  End Sub

#End Region ' Add ml_UpdateControls() to project item

#Region " RemoveMlUpdateControlsProjectItem() "

  ''' <summary>
  ''' Deletes ClassEl's ml_UpdateControls() member, from the start of its first line to the start of
  ''' the line after its last, and records the outcome on ListItem. "Missing" and "Removed" both set
  ''' IsFalse, because afterwards the function is absent; only an exception gives Undefined. Nothing
  ''' is saved here, and a Nothing ClassEl leaves ListItem unchanged.
  ''' </summary>
  Public Sub RemoveMlUpdateControlsProjectItem(ByVal ViewWrapper As TextViewWrapper,
                                               ByVal ClassEl As CodeElement,
                                               ByVal ListItem As clsLanguageSwitchingCompListItem)
    Try
      If ClassEl IsNot Nothing Then
        ' We have already been in the code model to find the class
        ' CodeElement. Now, see if we can find ml_UpdateControls()
        ' inside this class.
        Dim FunctionEl As CodeElement = FindMemberFunction(ClassEl, "ml_UpdateControls")

        If FunctionEl Is Nothing Then
          ' No function ml_UpdateControls() was found
          ListItem.MlUpdateControlsText = MLString.ml_string(829, "Missing")
          ListItem.MlUpdateControlsStatus = enumTristate.IsFalse
        Else
          Dim FunctionPoint As EditPoint = FunctionEl.StartPoint.CreateEditPoint
          FunctionPoint.StartOfLine()
          Dim EndFunctionPoint As EditPoint = FunctionEl.EndPoint.CreateEditPoint
          EndFunctionPoint.StartOfLine()
          ' Moving to the line below the function's end makes the delete take its closing line's
          ' newline, so no empty line is left where it stood.
          EndFunctionPoint.LineDown()
          ViewWrapper.Delete(FunctionPoint, EndFunctionPoint)
          ' Function was removed
          ListItem.MlUpdateControlsText = MLString.ml_string(798, "Removed")
          ListItem.MlUpdateControlsStatus = enumTristate.IsFalse
        End If
      End If

    Catch exc As Exception
      ' Any code-model or edit failure is logged and shown as "Exception" with an Undefined
      ' status, instead of propagating to the caller.
      Log(exc.GetType.ToString)
      Log(exc.Message)
      Log(exc.StackTrace)
      ListItem.MlUpdateControlsText = "Exception"
      ListItem.MlUpdateControlsStatus = enumTristate.Undefined

    End Try
  End Sub

#End Region ' RemoveMlUpdateControlsProjectItem()

#Region " AddAddHandlerStatementProjectItem() "

  ''' <summary>
  ''' Makes the class subscribe ml_UpdateControls to the runtime's LanguageChanged event. If a
  ''' subscription is already found, the status is "Already present". Otherwise VB adds an
  ''' AddHandler line at the end of New() or creates New(), C# adds a += line at the end of the
  ''' constructor or creates one, and C++ adds the line only to an existing constructor. IsTrue
  ''' means a subscription is now present.
  ''' </summary>
  Public Sub AddAddHandlerStatementProjectItem(ByVal MLProject As clsProject,
                                               ByVal ViewWrapper As TextViewWrapper,
                                               ByVal Pit As ProjectItem,
                                               ByVal ClassEl As CodeElement,
                                               ByVal ListItem As clsLanguageSwitchingCompListItem,
                                               ByVal IsWpf As Boolean)

    ' We have already been in the code model to find the class
    ' CodeElement. Now, see if we can find New()
    ' inside this class.
    Dim FunctionEl As CodeElement
    Dim épInsert As EditPoint                   ' Descriptive name: EditPoint Used to Insert text
    Dim IndentString As String
    Dim TrimRegex As New Regex("^\s*")
    Dim LineText As String
    Dim Match As System.Text.RegularExpressions.Match

    If ClassEl IsNot Nothing Then
      ' Search for the statement "AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls"
      Dim StartPoint As TextPoint = ViewWrapper.StartTextPoint
      ' The search is bounded by the wrapper's start and end text points, not by the class bounds
      ' that the Remove routines use.
      Dim EndPoint As TextPoint = ViewWrapper.EndTextPoint
      Dim épStart As EnvDTE.EditPoint = StartPoint.CreateEditPoint
      Dim ep As EnvDTE.EditPoint = Nothing
      Dim Result As Boolean
      Select Case MLProject.ProgrammingLanguage
        Case enumProgrammingLanguage.clVisualBasic
          Const Flags As vsFindOptions = vsFindOptions.vsFindOptionsRegularExpression
          ' The patterns are loose. VB accepts any AddHandler line that mentions LanguageChanged;
          ' C# and C++ need += and LanguageChangedDelegate on the same line as LanguageChanged, so
          ' a subscription split over lines is not seen.
          Result = épStart.FindPattern("AddHandler.*LanguageChanged", Flags, ep)

        Case enumProgrammingLanguage.clCSharp
          Const Flags As vsFindOptions = vsFindOptions.vsFindOptionsRegularExpression
          Result = épStart.FindPattern("LanguageChanged.*\+=.*LanguageChangedDelegate", Flags, ep)

        Case enumProgrammingLanguage.clCpp
          Const Flags As vsFindOptions = vsFindOptions.vsFindOptionsRegularExpression
          Result = épStart.FindPattern("LanguageChanged.*\+=.*LanguageChangedDelegate", Flags, ep)

      End Select
      ' For a language outside the three cases Result stays False, and the Else branch then
      ' reports "Not supported".
      If Result AndAlso ep.LessThan(EndPoint) Then
        ' Found a call to a pre-existing handler (or repeated action)
        ListItem.AddHandlerStatus = enumTristate.IsTrue
        ListItem.AddHandlerText = MLString.ml_string(845, "Already present")
      Else
        Select Case MLProject.ProgrammingLanguage
          Case enumProgrammingLanguage.clVisualBasic
            FunctionEl = FindMemberFunction(ClassEl, "New")
            ' With no New(), a whole constructor is written before the class's closing line. It
            ' calls InitializeComponent() before subscribing, and it is indented two spaces deeper
            ' than the closing line.
            If FunctionEl Is Nothing Then
              ' Not found. Insert new constructor
              ' Place the insert point before the end of form class
              épInsert = ClassEl.EndPoint.CreateEditPoint
              épInsert.StartOfLine()

              ' Store the indent string of New() in IndentString
              LineText = épInsert.GetText(épInsert.LineLength)
              Match = TrimRegex.Match(LineText)
              IndentString = Match.Value & "  "
              ViewWrapper.InsertLine(épInsert)
              ViewWrapper.InsertLine(épInsert, IndentString & "Public Sub New")
              ViewWrapper.InsertLine(épInsert, IndentString & "  InitializeComponent()")
              ViewWrapper.InsertLine(épInsert, IndentString & "  AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls")
              ViewWrapper.InsertLine(épInsert, IndentString & "End Sub")
              ListItem.AddHandlerText = MLString.ml_string(843, "New() Added")
              ListItem.AddHandlerStatus = enumTristate.IsTrue
            Else
              ' Found New(): add a new handler.
              ' Proper source code formatting will take care of the exact number of vbCr
              épInsert = FunctionEl.EndPoint.CreateEditPoint
              épInsert.StartOfLine()
              ' Walks up from End Sub past lines that are blank or all whitespace, where the match
              ' is as long as the line, so the indent is copied from the last real statement.
              ' Example: "    InitializeComponent()", then an empty line, then "  End Sub" gives
              ' four spaces. The point then steps down one line, so AddHandler is inserted just
              ' after that statement.
              Do
                épInsert.LineUp()
                LineText = épInsert.GetText(épInsert.LineLength)
                Match = TrimRegex.Match(LineText)
              Loop While Match.Length >= épInsert.LineLength
              IndentString = Match.Value
              épInsert.LineDown()
              ViewWrapper.InsertLine(épInsert, IndentString & "AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls")
              ListItem.AddHandlerText = MLString.ml_string(846, "Added")
              ListItem.AddHandlerStatus = enumTristate.IsTrue
            End If
            ViewWrapper.Save()
          Case enumProgrammingLanguage.clCSharp
            ' In the C# code model a constructor is the member function whose name equals the
            ' class name.
            FunctionEl = FindMemberFunction(ClassEl, ClassEl.Name)

            If FunctionEl Is Nothing Then
              ' Constructor not found. Insert new constructor
              ' Place the insert point before the end of form class
              épInsert = ClassEl.EndPoint.CreateEditPoint
              épInsert.StartOfLine()

              ' Store the indent string in IndentString
              LineText = épInsert.GetText(épInsert.LineLength)
              Match = TrimRegex.Match(LineText)
              IndentString = Match.Value & "  "
              ViewWrapper.InsertLine(épInsert)
              ViewWrapper.InsertLine(épInsert, IndentString & "public " & ClassEl.Name & "()")
              ViewWrapper.InsertLine(épInsert, IndentString & "{")
              ViewWrapper.InsertLine(épInsert, IndentString & "  InitializeComponent() ;")
              ViewWrapper.InsertLine(épInsert, IndentString & "  MLRuntime.MLRuntime.LanguageChanged += new MLRuntime.MLRuntime.LanguageChangedDelegate ( ml_UpdateControls ) ;")
              ViewWrapper.InsertLine(épInsert, IndentString & "}")
              ListItem.AddHandlerText = MLString.ml_string(844, "Constructor added")
              ListItem.AddHandlerStatus = enumTristate.IsTrue
            Else
              ' Found the constructor: insert a new handler
              ' Proper source code formatting will take care of the exact number of vbCr
              épInsert = FunctionEl.EndPoint.CreateEditPoint
              épInsert.StartOfLine()

              ' Store the indent string in IndentString
              LineText = épInsert.GetText(épInsert.LineLength)
              Match = TrimRegex.Match(LineText)
              IndentString = Match.Value

              ' Check we aren in a single-line constructor, like this:
              '    public MlForm5()
              '      : InitializeComponent() ;
              '      // Source code goes here  
              '      }

              épInsert = FunctionEl.EndPoint.CreateEditPoint
              ' Starting at the constructor's end point, the loop steps left one character at a
              ' time until it reaches "}" or ReverseCount, which starts at the length of the end
              ' line, runs out. If the brace comes right after the indent, it stands alone on its
              ' line, and the statement goes in front of it. Example: "    }" has length 5 and
              ' indent 4; one step reaches "}" with ReverseCount 4, so no line break is added.
              Dim Char1 As String
              Dim ReverseCount As Integer = LineText.Length
              Do
                épInsert.CharLeft()
                ReverseCount -= 1
                Char1 = épInsert.GetText(1)
              Loop While (Char1 <> "}") AndAlso (ReverseCount > 0)
              ' When the brace shares its line with code, a line break and the indent are inserted
              ' first, so the new statement gets a line of its own and the brace ends up on the
              ' line after it.
              If ReverseCount <> IndentString.Length Then
                ' Single-line constructor: Add a new line
                épInsert.Insert(ControlChars.CrLf)
                épInsert.Insert(IndentString)
              End If

              ' Add our source code
              ' Proper source code formatting will take care of the exact number of vbCr
              épInsert.Insert("  MLRuntime.MLRuntime.LanguageChanged += new MLRuntime.MLRuntime.LanguageChangedDelegate ( ml_UpdateControls ) ;")
              épInsert.Insert(ControlChars.CrLf)
              épInsert.Insert(IndentString)
              ListItem.AddHandlerText = MLString.ml_string(846, "Added")
              ListItem.AddHandlerStatus = enumTristate.IsTrue
            End If
            ViewWrapper.Save()
          Case enumProgrammingLanguage.clCpp

            FunctionEl = FindMemberFunction(ClassEl, ClassEl.Name)

            ' C++ never creates a constructor; without one the status is IsFalse and nothing is
            ' edited.
            If FunctionEl Is Nothing Then
              ' Constructor not found
              ListItem.AddHandlerText = MLString.ml_string(831, "Constructor not found")
              ListItem.AddHandlerStatus = enumTristate.IsFalse
            Else
              ' Found the constructor
              ' Proper source code formatting will take care of the exact number of vbCr
              épInsert = FunctionEl.EndPoint.CreateEditPoint
              épInsert.StartOfLine()

              ' Store the indent string in IndentString
              LineText = épInsert.GetText(épInsert.LineLength)
              Match = TrimRegex.Match(LineText)
              IndentString = Match.Value

              ' Check we aren in a single-line constructor, like this:
              '    public MlForm5()
              '      : InitializeComponent() ;
              '      // Source code goes here  
              '      }

              épInsert = FunctionEl.EndPoint.CreateEditPoint
              ' The same backward scan for the closing brace as in the C# branch. The inserted
              ' line binds the handler to the instance, for example "( this,
              ' &Form1::ml_UpdateControls )" for class Form1.
              Dim Char1 As String
              Dim ReverseCount As Integer = LineText.Length
              Do
                épInsert.CharLeft()
                ReverseCount -= 1
                Char1 = épInsert.GetText(1)
              Loop While (Char1 <> "}") AndAlso (ReverseCount > 0)

              If ReverseCount <> IndentString.Length Then
                ' Single-line constructor: Add a new line
                épInsert.Insert(ControlChars.CrLf)
                épInsert.Insert(IndentString)
              End If

              ' Add our source code
              ' Proper source code formatting will take care of the exact number of vbCr
              épInsert.Insert("  MLRuntime::MLRuntime::LanguageChanged += gcnew MLRuntime::MLRuntime::LanguageChangedDelegate ( this, &" & ClassEl.Name & "::ml_UpdateControls ) ;")
              épInsert.Insert(ControlChars.CrLf)
              épInsert.Insert(IndentString)
              ' C++ saves only when it has inserted text; the not-found branch changes nothing.
              ViewWrapper.Save()
              ListItem.AddHandlerText = MLString.ml_string(846, "Added")
              ListItem.AddHandlerStatus = enumTristate.IsTrue
            End If
          Case Else
            ListItem.AddHandlerText = MLString.ml_string(841, "Not supported for this project type")
            ListItem.AddHandlerStatus = enumTristate.IsFalse
        End Select
      End If
    End If
  End Sub

#End Region ' AddAddHandlerStatementProjectItem()

#Region " RemoveAddHandlerStatementProjectItem() "

  ''' <summary>
  ''' Deletes the first line whose subscription pattern match ends before the class end, searching
  ''' from the class start. It reports "Removed" or "Not found", both as IsFalse, since afterwards
  ''' no subscription is expected. The document is not saved here.
  ''' </summary>
  Public Sub RemoveAddHandlerStatementProjectItem(ByVal MLProject As clsProject,
                                                  ByVal ViewWrapper As TextViewWrapper,
                                                  ByVal ClassEl As CodeElement,
                                                  ByVal ListItem As clsLanguageSwitchingCompListItem)

    Try
      If ClassEl IsNot Nothing Then
        ' We have already been in the code model to find the class
        ' CodeElement.

        Dim StartPoint As TextPoint = Nothing
        Dim EndPoint As TextPoint = Nothing
        Dim ClassName As String

        ' Class bounds come from the managed or the VC code-model interface, depending on which
        ' one the element implements.
        If TypeOf ClassEl Is CodeClass Then
          Dim CodeEl2 As CodeClass = DirectCast(ClassEl, CodeClass)
          ClassName = CodeEl2.Name
          StartPoint = CodeEl2.StartPoint
          EndPoint = CodeEl2.EndPoint
        ElseIf TypeOf ClassEl Is Microsoft.VisualStudio.VCCodeModel.VCCodeClass Then
          Dim CodeEl2 As Microsoft.VisualStudio.VCCodeModel.VCCodeClass = DirectCast(ClassEl, Microsoft.VisualStudio.VCCodeModel.VCCodeClass)
          ClassName = CodeEl2.Name
          StartPoint = CodeEl2.StartPoint
          EndPoint = CodeEl2.EndPoint
        End If

        ' Search for the statement "AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls"
        Dim épStart As EnvDTE.EditPoint = StartPoint.CreateEditPoint
        Dim ép As EnvDTE.EditPoint = Nothing
        Dim Result As Boolean
        Select Case MLProject.ProgrammingLanguage
          Case enumProgrammingLanguage.clVisualBasic
            Const Flags As vsFindOptions = vsFindOptions.vsFindOptionsRegularExpression
            Result = épStart.FindPattern("AddHandler.*LanguageChanged", Flags, ép)

          Case enumProgrammingLanguage.clCSharp
            Const Flags As vsFindOptions = vsFindOptions.vsFindOptionsRegularExpression
            Result = épStart.FindPattern("LanguageChanged.*\+=.*LanguageChangedDelegate", Flags, ép)

          Case enumProgrammingLanguage.clCpp
            Const Flags As vsFindOptions = vsFindOptions.vsFindOptionsRegularExpression
            Result = épStart.FindPattern("LanguageChanged.*\+=.*LanguageChangedDelegate", Flags, ép)

        End Select
        If Result AndAlso ép.LessThan(EndPoint) Then
          ' Delete the statement up to the end of line
          ép.StartOfLine()
          ' A second edit point one line below gives the delete its end, so the statement's whole
          ' line and its newline are removed.
          Dim êpEndLine As EditPoint = ép.CreateEditPoint
          êpEndLine.LineDown()
          ViewWrapper.Delete(ép, êpEndLine)
          ListItem.AddHandlerText = MLString.ml_string(798, "Removed")
          ListItem.AddHandlerStatus = enumTristate.IsFalse
        Else
          ' Statement not found
          ListItem.AddHandlerText = MLString.ml_string(847, "Not found")
          ListItem.AddHandlerStatus = enumTristate.IsFalse
        End If
      End If

    Catch exc As Exception
      Log(exc.GetType.ToString)
      Log(exc.Message)
      Log(exc.StackTrace)
      ListItem.AddHandlerText = "Exception"
      ListItem.AddHandlerStatus = enumTristate.Undefined

    End Try
  End Sub

#End Region ' RemoveAddHandlerStatementProjectItem()

#Region " AddRemoveHandlerStatementProjectItem() "

  ''' <summary>
  ''' Makes the class unsubscribe ml_UpdateControls from LanguageChanged when it goes away, by
  ''' placing the unsubscribe statement in a teardown handler named after the class and the event. A
  ''' missing handler is created; VB binds it with Handles Me.&lt;event&gt;, while C# and C++
  ''' subscribe it in the constructor. If an unsubscribe statement already appears in the class,
  ''' "Already present" is reported and nothing changes.
  ''' </summary>
  Public Sub AddRemoveHandlerStatementProjectItem(ByVal MLProject As clsProject,
                                                  ByVal ViewWrapper As TextViewWrapper,
                                                  ByVal Pit As ProjectItem,
                                                  ByVal ClassEl As CodeElement,
                                                  ByVal ListItem As clsLanguageSwitchingCompListItem,
                                                  ByVal CompType As enumFormOrControl)

    ' We have already been in the code model to find the class
    ' CodeElement. Now, see if we can find the handler
    ' inside this class.
    Dim FunctionEl As CodeElement
    Dim ePt As EditPoint
    Dim IndentString As String
    Dim TrimRegex As New Regex("^\s*")
    Dim LineText As String
    Dim Match As System.Text.RegularExpressions.Match
    Dim HandlerName, BasicEventName, CppEventHandlerSpec As String
    If ClassEl IsNot Nothing Then
      ' The event depends on the component: Unloaded for store apps and WPF user controls, Closed
      ' for WPF windows, and Disposed otherwise. For class Form1 the last case gives
      ' Form1_Disposed with System.EventHandler. CppEventHandlerSpec is used as the delegate type
      ' in both the C# and the C++ hookup lines.
      If MLProject.WindowsStoreApp Then
        HandlerName = ClassEl.Name & "_Unloaded"
        BasicEventName = "Unloaded"
        CppEventHandlerSpec = "RoutedEventHandler"
      ElseIf CompType = enumFormOrControl.Window Then
        HandlerName = ClassEl.Name & "_Closed"
        BasicEventName = "Closed"
        CppEventHandlerSpec = "System.EventHandler"
      ElseIf CompType = enumFormOrControl.WpfUserControl Then
        HandlerName = ClassEl.Name & "_Unloaded"
        BasicEventName = "Unloaded"
        CppEventHandlerSpec = "RoutedEventHandler"
      Else
        HandlerName = ClassEl.Name & "_Disposed"
        BasicEventName = "Disposed"
        CppEventHandlerSpec = "System.EventHandler"
      End If

      Dim StartPoint, EndPoint As TextPoint
      StartPoint = Nothing
      EndPoint = Nothing
      If TypeOf ClassEl Is CodeClass Then
        Dim CodeEl2 As CodeClass = DirectCast(ClassEl, CodeClass)
        Dim ClassName As String = CodeEl2.Name
        StartPoint = CodeEl2.StartPoint
        EndPoint = CodeEl2.EndPoint
      ElseIf TypeOf ClassEl Is Microsoft.VisualStudio.VCCodeModel.VCCodeClass Then
        Dim CodeEl2 As Microsoft.VisualStudio.VCCodeModel.VCCodeClass = DirectCast(ClassEl, Microsoft.VisualStudio.VCCodeModel.VCCodeClass)
        Dim ClassName As String = CodeEl2.Name
        StartPoint = CodeEl2.StartPoint
        EndPoint = CodeEl2.EndPoint
      End If

      ' Search for the statement "RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls"
      Dim épStart As EnvDTE.EditPoint = StartPoint.CreateEditPoint
      Dim ép As EnvDTE.EditPoint = Nothing
      Dim Result As Boolean
      Select Case MLProject.ProgrammingLanguage
        Case enumProgrammingLanguage.clVisualBasic
          Const Flags As vsFindOptions = vsFindOptions.vsFindOptionsRegularExpression
          Result = épStart.FindPattern("RemoveHandler.*LanguageChanged", Flags, ép)

        Case enumProgrammingLanguage.clCSharp
          Const Flags As vsFindOptions = vsFindOptions.vsFindOptionsRegularExpression
          Result = épStart.FindPattern("LanguageChanged.*-=.*LanguageChangedDelegate", Flags, ép)

        Case enumProgrammingLanguage.clCpp
          Const Flags As vsFindOptions = vsFindOptions.vsFindOptionsRegularExpression
          Result = épStart.FindPattern("LanguageChanged.*-=.*LanguageChangedDelegate", Flags, ép)

      End Select
      ' Exit Sub returns before the language switch, so nothing is inserted and the document is
      ' not saved.
      If Result AndAlso ép.LessThan(EndPoint) Then
        ' Found a call to a pre-existing handler (or repeated action)
        ListItem.RemoveHandlerText = MLString.ml_string(845, "Already present")
        ListItem.RemoveHandlerStatus = enumTristate.IsTrue
        Exit Sub
      End If

      Select Case MLProject.ProgrammingLanguage
        Case enumProgrammingLanguage.clVisualBasic
          FunctionEl = FindMemberFunction(ClassEl, HandlerName)
          If FunctionEl Is Nothing Then
            ' Handler not found. Insert new handler
            ' Place the insert point before the end of form class
            ePt = ClassEl.EndPoint.CreateEditPoint
            ePt.StartOfLine()

            ' Store the indent string in IndentString
            LineText = ePt.GetText(ePt.LineLength)
            Match = TrimRegex.Match(LineText)
            IndentString = Match.Value & "  "
            ' Handles Me.<event> wires the new VB method without touching the constructor. For
            ' example: Private Sub Form1_Disposed(ByVal sender As Object, ByVal e As
            ' System.EventArgs) Handles Me.Disposed.
            If MLProject.WindowsStoreApp Then
              ViewWrapper.InsertLine(ePt)
              ViewWrapper.InsertLine(ePt, IndentString & "Private Sub " & HandlerName & "(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me." & BasicEventName)
              ViewWrapper.InsertLine(ePt, IndentString & "  RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls")
              ViewWrapper.InsertLine(ePt, IndentString & "End Sub")
            Else
              ViewWrapper.InsertLine(ePt)
              ViewWrapper.InsertLine(ePt, IndentString & "Private Sub " & HandlerName & "(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me." & BasicEventName)
              ViewWrapper.InsertLine(ePt, IndentString & "  RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls")
              ViewWrapper.InsertLine(ePt, IndentString & "End Sub")
            End If
            ListItem.RemoveHandlerText = String.Format(MLString.ml_string(1116, "{0}() Added"), HandlerName)
            ListItem.RemoveHandlerStatus = enumTristate.IsTrue
          Else
            ' Handler found. Add the RemoveHandler statement.
            ' Proper source code formatting will take care of the exact number of vbCr
            ePt = FunctionEl.EndPoint.CreateEditPoint
            ePt.StartOfLine()
            ' The same walk-up as in AddAddHandlerStatementProjectItem: blank lines before End Sub
            ' are skipped, and the statement goes right after the last real line of the handler
            ' with that line's indent.
            Do
              ePt.LineUp()
              LineText = ePt.GetText(ePt.LineLength)
              Match = TrimRegex.Match(LineText)
            Loop While Match.Length >= ePt.LineLength
            IndentString = Match.Value
            ePt.LineDown()
            ViewWrapper.InsertLine(ePt, IndentString & "RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls")
            ListItem.RemoveHandlerText = MLString.ml_string(846, "Added")
            ListItem.RemoveHandlerStatus = enumTristate.IsTrue
          End If
          ViewWrapper.Save()

        Case enumProgrammingLanguage.clCSharp
          FunctionEl = FindMemberFunction(ClassEl, HandlerName)
          If FunctionEl Is Nothing Then
            ' Handler not found. Insert new handler
            ' Place the insert point before the end of form class
            ePt = ClassEl.EndPoint.CreateEditPoint
            ePt.StartOfLine()

            ' Store the indent string in IndentString
            LineText = ePt.GetText(ePt.LineLength)
            Match = TrimRegex.Match(LineText)
            IndentString = Match.Value & "  "
            If MLProject.WindowsStoreApp Then
              ViewWrapper.InsertLine(ePt)
              ViewWrapper.InsertLine(ePt, IndentString & "private void " & HandlerName & " ( object sender, RoutedEventArgs e )")
              ViewWrapper.InsertLine(ePt, IndentString & "{")
              ViewWrapper.InsertLine(ePt, IndentString & "  MLRuntime.MLRuntime.LanguageChanged -= new MLRuntime.MLRuntime.LanguageChangedDelegate ( ml_UpdateControls ) ;")
              ViewWrapper.InsertLine(ePt, IndentString & "}")
            Else
              ViewWrapper.InsertLine(ePt)
              ViewWrapper.InsertLine(ePt, IndentString & "public void " & HandlerName & " ( object sender, System.EventArgs e )")
              ViewWrapper.InsertLine(ePt, IndentString & "{")
              ViewWrapper.InsertLine(ePt, IndentString & "  MLRuntime.MLRuntime.LanguageChanged -= new MLRuntime.MLRuntime.LanguageChangedDelegate ( ml_UpdateControls ) ;")
              ViewWrapper.InsertLine(ePt, IndentString & "}")
            End If
            ListItem.RemoveHandlerText = String.Format(MLString.ml_string(1116, "{0}() Added"), HandlerName)
            ListItem.RemoveHandlerStatus = enumTristate.IsTrue

            ' A new C# handler has no Handles clause, so the constructor must subscribe it. Either
            ' a whole constructor is created, or a single += line is added in front of the
            ' existing constructor's closing line.
            FunctionEl = FindMemberFunction(ClassEl, ClassEl.Name)
            If FunctionEl Is Nothing Then
              ' Constructor not found. Insert new constructor
              ' Place the insert point before the end of form class
              ePt = ClassEl.EndPoint.CreateEditPoint
              ePt.StartOfLine()

              ' Store the indent string in IndentString
              LineText = ePt.GetText(ePt.LineLength)
              Match = TrimRegex.Match(LineText)
              IndentString = Match.Value & "  "
              ViewWrapper.InsertLine(ePt)
              ViewWrapper.InsertLine(ePt, IndentString & "public " & ClassEl.Name & "()")
              ViewWrapper.InsertLine(ePt, IndentString & "{")
              ViewWrapper.InsertLine(ePt, IndentString & "  InitializeComponent() ;")
              ' Example: this.Disposed += new System.EventHandler ( this.Form1_Disposed ); placed
              ' after InitializeComponent() in the new constructor.
              ViewWrapper.InsertLine(ePt, IndentString & "  this." & BasicEventName & " += new " & CppEventHandlerSpec & " ( this." & HandlerName & " );")
              ViewWrapper.InsertLine(ePt, IndentString & "}")
            Else
              ' Found the constructor: hook up the new handler
              ' Proper source code formatting will take care of the exact number of vbCr
              ePt = FunctionEl.EndPoint.CreateEditPoint
              ePt.StartOfLine()
              LineText = ePt.GetText(ePt.LineLength)
              Match = TrimRegex.Match(LineText)
              IndentString = Match.Value & "  "
              ' The hookup is inserted at the start of the constructor's closing line, indented
              ' two spaces deeper than that line; for "    }" it gets six spaces.
              ViewWrapper.InsertLine(ePt, IndentString & "this." & BasicEventName & " += new " & CppEventHandlerSpec & " ( this." & HandlerName & " );")
            End If

          Else
            ' Found the handler: insert the statement
            ' Proper source code formatting will take care of the exact number of vbCr
            ePt = FunctionEl.EndPoint.CreateEditPoint
            ePt.StartOfLine()

            ' Store the indent string in IndentString
            LineText = ePt.GetText(ePt.LineLength)
            Match = TrimRegex.Match(LineText)
            IndentString = Match.Value

            ' Check we aren in a single-line constructor, like this:
            '    public MlForm5()
            '      : InitializeComponent() ;
            '      // Source code goes here  
            '    }
            ePt = FunctionEl.EndPoint.CreateEditPoint
            Dim Char1 As String
            Dim ReverseCount As Integer = LineText.Length
            Do
              ePt.CharLeft()
              ReverseCount -= 1
              Char1 = ePt.GetText(1)
            Loop While (Char1 <> "}") AndAlso (ReverseCount > 0)
            ' The same closing-brace scan as in the constructor case. It is applied to the
            ' existing handler, so the unsubscribe statement becomes its last statement.
            If ReverseCount <> IndentString.Length Then
              ' Single-line constructor: Add a new line
              ePt.Insert(ControlChars.CrLf)
              ePt.Insert(IndentString)
            End If

            ' Add our source code
            ' Proper source code formatting will take care of the exact number of vbCr
            ePt.Insert("  MLRuntime.MLRuntime.LanguageChanged -= new MLRuntime.MLRuntime.LanguageChangedDelegate ( ml_UpdateControls ) ;")
            ePt.Insert(ControlChars.CrLf)
            ePt.Insert(IndentString)
            ListItem.RemoveHandlerText = MLString.ml_string(846, "Added")
            ListItem.RemoveHandlerStatus = enumTristate.IsTrue
          End If
          ViewWrapper.Save()

        Case enumProgrammingLanguage.clCpp
          FunctionEl = FindMemberFunction(ClassEl, HandlerName)
          If FunctionEl Is Nothing Then
            ' Handler not found. Insert new handler
            ' Place the insert point before the end of form class
            ePt = ClassEl.EndPoint.CreateEditPoint
            ePt.StartOfLine()

            ' Store the indent string in IndentString
            LineText = ePt.GetText(ePt.LineLength)
            Match = TrimRegex.Match(LineText)
            IndentString = Match.Value & "  "
            ' The C++ handler mirrors the C# one with handle types (^); store apps take
            ' RoutedEventArgs^ instead of System::EventArgs^.
            If MLProject.WindowsStoreApp Then
              ViewWrapper.InsertLine(ePt)
              ViewWrapper.InsertLine(ePt, IndentString & "private: System::Void  " & HandlerName & " ( System::Object^ sender, RoutedEventArgs^ e )")
              ViewWrapper.InsertLine(ePt, IndentString & "{")
              ViewWrapper.InsertLine(ePt, IndentString & "  MLRuntime::MLRuntime::LanguageChanged -= gcnew MLRuntime::MLRuntime::LanguageChangedDelegate ( this, &" & ClassEl.Name & "::ml_UpdateControls ) ;")
              ViewWrapper.InsertLine(ePt, IndentString & "}")
            Else
              ViewWrapper.InsertLine(ePt)
              ViewWrapper.InsertLine(ePt, IndentString & "private: System::Void  " & HandlerName & " ( System::Object^ sender, System::EventArgs^ e )")
              ViewWrapper.InsertLine(ePt, IndentString & "{")
              ViewWrapper.InsertLine(ePt, IndentString & "  MLRuntime::MLRuntime::LanguageChanged -= gcnew MLRuntime::MLRuntime::LanguageChangedDelegate ( this, &" & ClassEl.Name & "::ml_UpdateControls ) ;")
              ViewWrapper.InsertLine(ePt, IndentString & "}")
            End If
            ListItem.RemoveHandlerText = String.Format(MLString.ml_string(1116, "{0}() Added"), HandlerName)
            ListItem.RemoveHandlerStatus = enumTristate.IsTrue

            FunctionEl = FindMemberFunction(ClassEl, ClassEl.Name)
            ' The new C++ handler is hooked only when a constructor exists. The status has already
            ' been set above either way.
            If FunctionEl IsNot Nothing Then
              ' Found the constructor: hook up the new handler
              ' Proper source code formatting will take care of the exact number of vbCr
              ePt = FunctionEl.EndPoint.CreateEditPoint
              ePt.StartOfLine()
              LineText = ePt.GetText(ePt.LineLength)
              Match = TrimRegex.Match(LineText)
              IndentString = Match.Value & "  "
              ' The delegate type's dots become "::". The line reads, for example, this->Disposed
              ' += gcnew System::EventHandler(this, &Form1::Form1_Disposed);
              ViewWrapper.InsertLine(ePt, IndentString & "this->" & BasicEventName & " += gcnew " & Replace(CppEventHandlerSpec, ".", "::") & "(this, &" & ClassEl.Name & "::" & HandlerName & ");")
            End If
          Else
            ' Found the handler: insert the statement
            ' Proper source code formatting will take care of the exact number of vbCr
            ePt = FunctionEl.EndPoint.CreateEditPoint
            ePt.StartOfLine()

            ' Store the indent string in IndentString
            LineText = ePt.GetText(ePt.LineLength)
            Match = TrimRegex.Match(LineText)
            IndentString = Match.Value

            ' Check we aren in a single-line constructor, like this:
            '    public MlForm5()
            '      : InitializeComponent() ;
            '      // Source code goes here  
            '    }
            ePt = FunctionEl.EndPoint.CreateEditPoint
            Dim Char1 As String
            Dim ReverseCount As Integer = LineText.Length
            Do
              ePt.CharLeft()
              ReverseCount -= 1
              Char1 = ePt.GetText(1)
            Loop While (Char1 <> "}") AndAlso (ReverseCount > 0)

            If ReverseCount <> IndentString.Length Then
              ' Single-line constructor: Add a new line
              ePt.Insert(ControlChars.CrLf)
              ePt.Insert(IndentString)
            End If

            ' Add our source code
            ' Proper source code formatting will take care of the exact number of vbCr
            ePt.Insert("  MLRuntime::MLRuntime::LanguageChanged -= gcnew MLRuntime::MLRuntime::LanguageChangedDelegate ( this, &" & ClassEl.Name & "::ml_UpdateControls ) ;")
            ePt.Insert(ControlChars.CrLf)
            ePt.Insert(IndentString)
            ListItem.RemoveHandlerText = MLString.ml_string(846, "Added")
            ListItem.RemoveHandlerStatus = enumTristate.IsTrue
          End If
          ViewWrapper.Save()

        Case Else
          ListItem.RemoveHandlerText = MLString.ml_string(841, "Not supported for this project type")
          ListItem.RemoveHandlerStatus = enumTristate.IsFalse
      End Select
    End If
  End Sub

#End Region ' AddRemoveHandlerStatementProjectItem()

#Region " RemoveRemoveHandlerStatementProjectItem() "

  ''' <summary>
  ''' The counterpart of RemoveAddHandlerStatementProjectItem for the unsubscribe statement. It
  ''' deletes the first matching line inside the class and reports "Removed" or "Not found", both as
  ''' IsFalse. A handler method or constructor hookup created earlier stays in place, and the
  ''' document is not saved here.
  ''' </summary>
  Public Sub RemoveRemoveHandlerStatementProjectItem(ByVal MLProject As clsProject,
                                                     ByVal ViewWrapper As TextViewWrapper,
                                                     ByVal ClassEl As CodeElement,
                                                     ByVal ListItem As clsLanguageSwitchingCompListItem)
    Try
      If ClassEl IsNot Nothing Then
        ' We have already been in the code model to find the class
        ' CodeElement.

        Dim StartPoint As TextPoint = Nothing
        Dim EndPoint As TextPoint = Nothing
        Dim ClassName As String

        If TypeOf ClassEl Is CodeClass Then
          Dim CodeEl2 As CodeClass = DirectCast(ClassEl, CodeClass)
          ClassName = CodeEl2.Name
          StartPoint = CodeEl2.StartPoint
          EndPoint = CodeEl2.EndPoint
        ElseIf TypeOf ClassEl Is Microsoft.VisualStudio.VCCodeModel.VCCodeClass Then
          Dim CodeEl2 As Microsoft.VisualStudio.VCCodeModel.VCCodeClass = DirectCast(ClassEl, Microsoft.VisualStudio.VCCodeModel.VCCodeClass)
          ClassName = CodeEl2.Name
          StartPoint = CodeEl2.StartPoint
          EndPoint = CodeEl2.EndPoint
        End If

        ' Search for the statement "RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls"
        Dim épStart As EnvDTE.EditPoint = StartPoint.CreateEditPoint
        Dim ép As EnvDTE.EditPoint = Nothing
        Dim Result As Boolean
        Select Case MLProject.ProgrammingLanguage
          Case enumProgrammingLanguage.clVisualBasic
            Const Flags As vsFindOptions = vsFindOptions.vsFindOptionsRegularExpression
            Result = épStart.FindPattern("RemoveHandler.*LanguageChanged", Flags, ép)

          Case enumProgrammingLanguage.clCSharp
            Const Flags As vsFindOptions = vsFindOptions.vsFindOptionsRegularExpression
            Result = épStart.FindPattern("LanguageChanged.*-=.*LanguageChangedDelegate", Flags, ép)

          Case enumProgrammingLanguage.clCpp
            Const Flags As vsFindOptions = vsFindOptions.vsFindOptionsRegularExpression
            Result = épStart.FindPattern("LanguageChanged.*-=.*LanguageChangedDelegate", Flags, ép)

        End Select
        If Result AndAlso ép.LessThan(EndPoint) Then
          ' Delete the statement up to the end of line
          ép.StartOfLine()
          Dim êpEndLine As EditPoint = ép.CreateEditPoint
          êpEndLine.LineDown()
          ViewWrapper.Delete(ép, êpEndLine)
          ListItem.RemoveHandlerText = MLString.ml_string(798, "Removed")
          ListItem.RemoveHandlerStatus = enumTristate.IsFalse
        Else
          ' Statement not found
          ListItem.RemoveHandlerText = MLString.ml_string(847, "Not found")
          ListItem.RemoveHandlerStatus = enumTristate.IsFalse
        End If
      End If

    Catch exc As Exception
      Log(exc.GetType.ToString)
      Log(exc.Message)
      Log(exc.StackTrace)
      ListItem.RemoveHandlerText = "Exception"
      ListItem.RemoveHandlerStatus = enumTristate.Undefined

    End Try
  End Sub

#End Region ' RemoveRemoveHandlerStatementProjectItem()

#Region " AddCallToUpdateControlsProjectItem() "

  ''' <summary>
  ''' Makes the component call ml_UpdateControls() when it is created: in Page_Load for web
  ''' projects, otherwise in New() (VB) or the class-named constructor (C#, C++). A missing target
  ''' function is created with the call inside it. An existing one gets the call after its
  ''' InitializeComponent() line, or else at the start of its body. StatusBool True means a call is
  ''' present afterwards; unsupported languages report False.
  ''' </summary>
  Public Sub AddCallToUpdateControlsProjectItem(ByVal ViewWrapper As TextViewWrapper,
                                                ByVal Pit As ProjectItem,
                                                ByVal ClassEl As CodeElement,
                                                ByRef StatusText As String,
                                                ByRef StatusBool As Boolean)

    ' We have already been in the code model to find the class
    ' CodeElement. Now, see if we can find New()
    ' or InitializeComponent() inside this class.
    Dim FunctionEl As CodeElement = Nothing
    Dim épInsert As EditPoint = Nothing                   ' Descriptive name: EditPoint Used to Insert text
    Dim IndentString As String = Nothing
    Dim TrimRegex As New Regex("^\s*")
    Dim LineText As String

    StatusText = ""
    StatusBool = False
    If ClassEl IsNot Nothing Then
      Dim Skip As Boolean  ' Unsupported project type
      ' Web projects always use Page_Load, whatever the file's language.
      If InWebProject(Pit) Then
        FunctionEl = FindMemberFunction(ClassEl, "Page_Load")
        Skip = False
      Else
        Select Case Pit.FileCodeModel.Language
          Case clsSourceCodeLanguage.cmcUidLanguageVbNet
            FunctionEl = FindMemberFunction(ClassEl, "New")
            Skip = False
          ' Unlike the handler routines, C++ here shares the C# path and can get a newly created
          ' constructor.
          Case clsSourceCodeLanguage.cmcUidLanguageCsharp, clsSourceCodeLanguage.cmcUidLanguageCpp
            FunctionEl = FindMemberFunction(ClassEl, ClassEl.Name)
            Skip = False
          Case Else
            Skip = True  ' Unsupported project type
        End Select
      End If
      If Skip Then
        StatusText = MLString.ml_string(841, "Not supported for this project type")
        StatusBool = False
        Exit Sub
      End If

      If FunctionEl Is Nothing Then
        ' Constructor or InitializeComponent() not found. Insert new function

        ' Place the insert point before the end of form class
        épInsert = ClassEl.EndPoint.CreateEditPoint
        épInsert.StartOfLine()

        ' Store the indent string in IndentString
        LineText = épInsert.GetText(épInsert.LineLength)
        ' The new function sits before the class's closing line, two spaces deeper; for "End
        ' Class" at column 1 its lines start with two spaces.
        IndentString = TrimRegex.Match(LineText).Value & "  "

        If InWebProject(Pit) Then
          Select Case Pit.FileCodeModel.Language
            Case clsSourceCodeLanguage.cmcUidLanguageVbNet
              Dim NewFunctionText As New System.Text.StringBuilder
              NewFunctionText.AppendLine()
              ' The created VB Page_Load is bound to the page's Load event through Handles
              ' Me.Load.
              NewFunctionText.AppendLine(IndentString & "Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load")
              NewFunctionText.AppendLine(IndentString & "  ml_UpdateControls()")
              NewFunctionText.AppendLine(IndentString & "End Sub")
              ViewWrapper.Insert(épInsert, NewFunctionText.ToString)
              StatusText = MLString.ml_string(842, "Page_Load() Added")
            Case clsSourceCodeLanguage.cmcUidLanguageCsharp, clsSourceCodeLanguage.cmcUidLanguageCpp
              Dim NewFunctionText As New System.Text.StringBuilder
              NewFunctionText.AppendLine()
              NewFunctionText.AppendLine(IndentString & "protected void Page_Load(object sender, EventArgs e)")
              NewFunctionText.AppendLine(IndentString & "{")
              NewFunctionText.AppendLine(IndentString & "  ml_UpdateControls() ;")
              NewFunctionText.AppendLine(IndentString & "}")
              ViewWrapper.Insert(épInsert, NewFunctionText.ToString)
              StatusText = MLString.ml_string(842, "Page_Load() Added")
          End Select
        Else
          Select Case Pit.FileCodeModel.Language
            Case clsSourceCodeLanguage.cmcUidLanguageVbNet
              Dim NewFunctionText As New System.Text.StringBuilder
              NewFunctionText.AppendLine()
              NewFunctionText.AppendLine(IndentString & "Public Sub New")
              NewFunctionText.AppendLine(IndentString & "  InitializeComponent()")
              NewFunctionText.AppendLine(IndentString & "  ml_UpdateControls()")
              NewFunctionText.AppendLine(IndentString & "End Sub")
              ViewWrapper.Insert(épInsert, NewFunctionText.ToString)
              StatusText = MLString.ml_string(843, "New() Added")
            Case clsSourceCodeLanguage.cmcUidLanguageCsharp, clsSourceCodeLanguage.cmcUidLanguageCpp
              Dim NewFunctionText As New System.Text.StringBuilder
              NewFunctionText.AppendLine()
              NewFunctionText.AppendLine(IndentString & "public " & ClassEl.Name & "()")
              NewFunctionText.AppendLine(IndentString & "{")
              NewFunctionText.AppendLine(IndentString & "  InitializeComponent() ;")
              NewFunctionText.AppendLine(IndentString & "  ml_UpdateControls() ;")
              NewFunctionText.AppendLine(IndentString & "}")
              ViewWrapper.Insert(épInsert, NewFunctionText.ToString)
              StatusText = MLString.ml_string(844, "Constructor added")
          End Select
        End If

        StatusBool = True
        ViewWrapper.Save()
      Else
        ' Found Constructor or InitializeComponent().
        ' First see if we already have a call to ml_UpdateControls().
        If FindPattern(FunctionEl, "^[ \t]*ml_UpdateControls", vsFindOptions.vsFindOptionsRegularExpression) Then
          ' The pattern needs the call at the start of a line, after optional blanks. A call
          ' inside other code, such as "If x Then ml_UpdateControls()", is not counted as present.
          StatusText = MLString.ml_string(845, "Already present")
          StatusBool = True
          Exit Sub
        End If
        ' No call to ml_UpdateControls() was found

        ' In the constructor or InitializeComponent()
        ' Look for a line like
        '   Call InitializeComponent()
        '    InitializeComponent()
        ' First for a line like this
        '   Call InitializeComponent()
        ' This case appeared with Smart Device Applications, like Pocket PC 2002.

        Dim RegionEnd As EditPoint = Nothing
        épInsert = FunctionEl.StartPoint.CreateEditPoint
        If épInsert.FindPattern("^(([ \t]*)|([ \t]*Call[ \t]+))InitializeComponent", vsFindOptions.vsFindOptionsRegularExpression, RegionEnd, Nothing) AndAlso
           RegionEnd.LessThan(FunctionEl.EndPoint) Then
          ' Inside InitializeComponent() or constructor, there is a line like
          ' "InitializeComponent()" or Call InitializeComponent().
          ' Use its indent string and insert ml_UpdateControls()
          ' just after that line.
          LineText = épInsert.GetText(épInsert.LineLength)
          ' The regex also accepts VB's "Call InitializeComponent". RegionEnd is the match end and
          ' must lie inside the function, so a call in a later member is ignored. Because the
          ' pattern starts with ^, épInsert is at the start of that line, so the whole line is
          ' read for its indent and the new call goes on the next line.
          IndentString = TrimRegex.Match(LineText).Value
          épInsert.LineDown() ' One line after "[Call] InitializeComponent()"
        Else
          ' Not found a line like [call] InitializeComponent()
          ' Find the beginning of the function body "{"
          GetEditPointAtStartOfFunction(ViewWrapper, FunctionEl, Pit.FileCodeModel.Language, épInsert, IndentString)
        End If

        ' Add the call to ml_UpdateControls()
        Select Case Pit.FileCodeModel.Language
          Case clsSourceCodeLanguage.cmcUidLanguageVbNet
            ViewWrapper.InsertLine(épInsert, IndentString & "ml_UpdateControls()")
          Case clsSourceCodeLanguage.cmcUidLanguageCsharp, clsSourceCodeLanguage.cmcUidLanguageCpp
            ViewWrapper.InsertLine(épInsert, IndentString & "ml_UpdateControls() ;")
        End Select
        ViewWrapper.Save()
        StatusText = MLString.ml_string(846, "Added")
        StatusBool = True
      End If
    End If
  End Sub

#End Region ' AddCallToUpdateControlsProjectItem()

#Region " RemoveCallToUpdateControlsProjectItem() "

  ''' <summary>
  ''' Finds the function that should hold the call, deletes the first line inside it that starts
  ''' with ml_UpdateControls, and reports "Removed" with True or "Not found" with False.
  ''' </summary>
  Public Sub RemoveCallToUpdateControlsProjectItem(ByVal ViewWrapper As TextViewWrapper,
                                                   ByVal ClassEl As CodeElement,
                                                   ByRef StatusText As String,
                                                   ByRef StatusBool As Boolean)
    Dim FunctionEl As CodeElement = Nothing

    StatusText = ""
    StatusBool = False

    If ClassEl IsNot Nothing Then
      If InWebProject(ViewWrapper.ProjectItem) Then
        FunctionEl = FindMemberFunction(ClassEl, "Page_Load")
      Else
        ' The project kind identifiers below pick which function holds the call. An unknown kind
        ' falls back to the file's code model language.
        Select Case ProjectKind(ViewWrapper.ProjectItem)
          ' The first identifier selects Page_Load, the next two select New(), and the last two
          ' select the class-named constructor.
          Case "{E24C65DC-7377-472B-9ABA-BC803B73C61A}"
            FunctionEl = FindMemberFunction(ClassEl, "Page_Load")
          Case "{F184B08F-C81C-45F6-A57F-5ABD9991F28F}", _
               "{CB4CE8C6-1BDB-4DC7-A4D3-65A1999772F8}"
            FunctionEl = FindMemberFunction(ClassEl, "New")
          Case "{FAE04EC0-301F-11D3-BF4B-00C04F79EFBC}", _
               "{20D4826A-C6FA-45DB-90F4-C717570B9F32}"
            FunctionEl = FindMemberFunction(ClassEl, ClassEl.Name)
          Case Else
            Select Case ViewWrapper.ProjectItem.FileCodeModel.Language
              Case clsSourceCodeLanguage.cmcUidLanguageVbNet
                FunctionEl = FindMemberFunction(ClassEl, "New")
              Case clsSourceCodeLanguage.cmcUidLanguageCsharp, clsSourceCodeLanguage.cmcUidLanguageCpp
                FunctionEl = FindMemberFunction(ClassEl, ClassEl.Name)
            End Select
        End Select
      End If

      ' We have already been in the code model to find the class
      ' CodeElement. Now, see if we can find the call
      ' inside the function found above.
      Dim Found As Boolean = False
      Dim CallFunctionPoint As EditPoint = Nothing

      ' The search starts at the function start, and the match end must lie before the function
      ' end, so calls in later members are not taken.
      If FunctionEl IsNot Nothing Then
        ' Search for the call to ml_UpdateControls()
        Dim épStart As EnvDTE.EditPoint = FunctionEl.StartPoint.CreateEditPoint
        Const Flags As vsFindOptions = vsFindOptions.vsFindOptionsRegularExpression
        If épStart.FindPattern("^[ \t]*ml_UpdateControls", Flags, CallFunctionPoint, Nothing) AndAlso
           CallFunctionPoint.LessThan(FunctionEl.EndPoint) Then
          Found = True
        End If
      End If

      If Found Then
        ' A call to ml_UpdateControls() was found.
        ' Delete the call to ml_UpdateControls()
        CallFunctionPoint.StartOfLine()
        ' The deletion runs from the start of the call's line to the start of the next line, so
        ' the line and its newline both go.
        Dim NextLinePoint As EditPoint = CallFunctionPoint.CreateEditPoint
        NextLinePoint.LineDown()
        ViewWrapper.Delete(CallFunctionPoint, NextLinePoint)
        ' Call was removed
        StatusText = MLString.ml_string(798, "Removed")
        StatusBool = True
      Else
        ' Call to ml_UpdateControls() not found
        StatusText = MLString.ml_string(847, "Not found")
        StatusBool = False
      End If

      ' Don't call Me.Save() now. We'll call it later
      ' after both ml_UpdateControls() and InitializeComponent() have been modified
    End If
  End Sub

#End Region ' RemoveCallToUpdateControlsProjectItem()

#Region " Add items "

  ''' <summary>
  ''' Gates the code-model readers GetAttributesMap and GetAllClassesInProject2 on the same VB, C#
  ''' and C/C++ extensions that ComputerLanguage maps.
  ''' </summary>
  Friend Function SupportsFileCodeModel(ByVal Pit As ProjectItem) As Boolean
    Dim Dot As String = DotExtension(Pit)
    If (Dot = ".vb") OrElse (Dot = ".cs") OrElse
       (Dot = ".h") OrElse (Dot = ".c") OrElse
       (Dot = ".hpp") OrElse (Dot = ".cpp") Then
      Return True
    End If
    Return False
  End Function

  ''' <summary>
  ''' Saves through the open document when there is one, so the editor buffer is written; otherwise
  ''' it saves through the project item.
  ''' </summary>
  Friend Sub SaveProjectItem(ByVal Pit As ProjectItem)
    If Pit.Document IsNot Nothing Then
      Pit.Document.Save()
    Else
      Pit.Save()
    End If
  End Sub

  ''' <summary>
  ''' True when the designer's root component is a WinForms form or user control, a web page or web
  ''' user control, or one of the further listed types. A Nothing root fails every TypeOf test and
  ''' returns False.
  ''' </summary>
  Friend Function RootIsFormControlWebPage(Host As System.ComponentModel.Design.IDesignerHost) As Boolean
    If TypeOf Host.RootComponent Is System.Windows.Forms.Form OrElse
       TypeOf Host.RootComponent Is System.Windows.Forms.UserControl OrElse
       TypeOf Host.RootComponent Is System.Web.UI.Page OrElse
       TypeOf Host.RootComponent Is System.Web.UI.UserControl OrElse
       TypeOf Host.RootComponent Is Prodige.Drawing.Picture Then
      Return True
    ElseIf Host.RootComponent Is Nothing Then
      Return False
    Else
      ' These types are compared by runtime type name as text.
      Select Case Host.RootComponent.GetType.ToString
        Case "Prodige.Drawing.Picture",
             "DevExpress.XtraReports.UI.XtraReport"
          Return True
        Case Else
          Return False
      End Select
    End If
  End Function

#End Region ' Add items

#Region " GetEditPointAtStartOfFunction() "

  ''' <summary>
  ''' Places epInsert at the start of the first line of FuncEl's body and sets IndentString to the
  ''' declaration's indent plus two spaces. For VB it skips the declaration and any continuation
  ''' lines ending in "_". For C# and C++ it moves just past the first "{". For other languages
  ''' epInsert stays at the start of the declaration line.
  ''' </summary>
  Friend Sub GetEditPointAtStartOfFunction(ByVal ViewWrapper As TextViewWrapper,
                                           ByVal FuncEl As EnvDTE.CodeElement,
                                           ByVal LanguageUUID As String,
                                           ByRef epInsert As EnvDTE.EditPoint,
                                           ByRef IndentString As String)

    ' Find the end of the function declaration (the line ends with "{" )
    Dim TrimRegex As New Regex("^\s*")
    epInsert = FuncEl.StartPoint.CreateEditPoint
    epInsert.StartOfLine()
    Dim LineText As String = epInsert.GetText(epInsert.LineLength)
    Dim Match As System.Text.RegularExpressions.Match = TrimRegex.Match(LineText)
    IndentString = Match.Value & "  "

    Select Case LanguageUUID
      Case clsSourceCodeLanguage.cmcUidLanguageVbNet
        ' Example: "Public Sub New(a As Integer, _" followed by "b As Integer)" ends the loop on
        ' the second line, and the LineDown after it reaches the first body line.
        Do While LineText.EndsWith("_")
          epInsert.LineDown()
          LineText = epInsert.GetText(epInsert.LineLength)
        Loop
        epInsert.LineDown()
        Exit Sub

      Case clsSourceCodeLanguage.cmcUidLanguageCsharp, clsSourceCodeLanguage.cmcUidLanguageCpp
        epInsert.FindPattern("{")
        epInsert.CharRight()
        ' LineCharOffset is 1-based, so this counts the characters from the point to the end of
        ' the line. For "Foo() {" (length 7), the point after the brace is at offset 8, and 7 - 8
        ' + 1 = 0 characters follow.
        LineText = epInsert.GetText(epInsert.LineLength - epInsert.LineCharOffset + 1)
        LineText = LineText.Trim
        ' Code after the brace on the same line is pushed onto a line of its own first, so the
        ' returned point is the start of a body line and the inserted call does not share a line
        ' with other code.
        If LineText.Length > 0 Then
          ViewWrapper.InsertLine(epInsert)
        Else
          epInsert.LineDown()
        End If
        epInsert.StartOfLine()
        Exit Sub

    End Select

  End Sub

#End Region ' GetEditPointAtStartOfFunction()

#Region " Find code elements "

  ''' <summary>
  ''' Looks for a non-shared function named Name among the members of ce. OneLevelOnly lets this
  ''' class be opened but becomes No for deeper classes, so nested classes' members are not
  ''' searched. Names compare case-insensitively. An element outside the project gives Nothing.
  ''' </summary>
  Friend Function FindMemberFunction(ByVal ce As CodeElement,
                                     ByVal Name As String) As CodeElement

    Return RecursiveFindCodeElementInChildren(Name, vsCMElement.vsCMElementFunction, ce, enumShared.IsNotShared, enumScanClasses.OneLevelOnly)
  End Function

  ' NOTE: Deprecated. Use RecursiveFindCodeElement() instead.
  ' NOTE: This function checks for each variable type, but doesn't check
  ' NOTE: constants or enumerations.
  Friend Function RecursiveFindCodeElementInClass(ByVal ClassName As String,
                                                  ByVal ElementName As String,
                                                  ByVal ElementKind As EnvDTE.vsCMElement,
                                                  ByVal Elements As EnvDTE.CodeElements,
                                                  Optional ByVal Depth As Integer = 0) As CodeElement
    ' Resolves ClassName as a dotted path. Each namespace whose name plus "." prefixes it is
    ' entered with that prefix removed, until a class whose simple name equals the rest is found;
    ' ElementName is then searched among its members through RecursiveFindCodeElement. For example
    ' "App.Forms.Main" enters App with "Forms.Main", then Forms with "Main". MatchFullName is
    ' fixed False, so only simple names are compared.
    Dim MatchFullName As Boolean = False
    Dim ce As CodeElement
    Dim ccFound As CodeElement = Nothing

    If CodeElementsCount(Elements) = 0 Then Return Nothing
    Dim IsEnumerable As Boolean = False
    ' The Count check and the enumerator probe guard against code-model collections that throw
    ' when read. Either failure ends the search with Nothing.
    Try
      DirectCast(Elements, IEnumerable).GetEnumerator()
      IsEnumerable = True
    Catch exc As Exception
    End Try
    If Not IsEnumerable Then Return Nothing

    For Each ce In Elements

      If ce.Kind = vsCMElement.vsCMElementNamespace Then
        Dim FullName As String
        If MatchFullName Then FullName = ce.FullName Else FullName = ce.Name
        ' "Global." has 7 characters; it is stripped so that a name like Global.App compares like
        ' App.
        If FullName.StartsWith("Global.", StringComparison.InvariantCultureIgnoreCase) Then
          FullName = FullName.Substring(7)
        End If
        FullName &= "."
        If ClassName.StartsWith(FullName) Then
          Dim ClassName2 As String = ClassName.Substring(FullName.Length)
          Dim NameSpaceElements As EnvDTE.CodeElements = Nothing
          If TypeOf ce Is CodeNamespace Then
            NameSpaceElements = DirectCast(ce, CodeNamespace).Members
          ElseIf TypeOf ce Is Microsoft.VisualStudio.VCCodeModel.VCCodeNamespace Then
            NameSpaceElements = DirectCast(ce, Microsoft.VisualStudio.VCCodeModel.VCCodeNamespace).Members
          End If
          If NameSpaceElements IsNot Nothing Then
            ccFound = RecursiveFindCodeElementInClass(ClassName2, ElementName, ElementKind, NameSpaceElements, Depth + 1)
          End If
        End If
      ElseIf ce.Kind = vsCMElement.vsCMElementClass Then
        Dim ClassName2 As String
        If MatchFullName Then ClassName2 = ce.FullName Else ClassName2 = ce.Name
        ' The class comparison ignores case, but the namespace prefix test above uses a
        ' case-sensitive StartsWith.
        If MatchesNoCase(ClassName2, ClassName) Then
          Dim ClassMembers As EnvDTE.CodeElements = Nothing
          If TypeOf ce Is CodeClass Then
            ClassMembers = DirectCast(ce, CodeClass).Members
          ElseIf TypeOf ce Is Microsoft.VisualStudio.VCCodeModel.VCCodeClass Then
            ClassMembers = DirectCast(ce, Microsoft.VisualStudio.VCCodeModel.VCCodeClass).Members
          End If
          If ClassMembers IsNot Nothing Then
            ccFound = RecursiveFindCodeElement(ElementName, ElementKind, ClassMembers)
          End If
        End If
      End If

      ' The first namespace or class that yields the element ends the loop.
      If ccFound IsNot Nothing Then Exit For
    Next
    Return ccFound
  End Function

  ''' <summary>
  ''' Search for a code element using RecursiveFindCodeElement,
  ''' with a few default arguments
  ''' </summary>
  Friend Function RecursiveFindCodeElementEx(ByVal ElementName As String,
                                             ByVal ElementKind As vsCMElement,
                                             ByVal Elements As CodeElements) As CodeElement
    ' Fixed choices: only non-shared functions are taken, classes are not opened, and names are
    ' compared by full name. ElementName must therefore be fully qualified, and the search
    ' descends only into elements whose full name is a prefix of it.
    Return RecursiveFindCodeElement(ElementName, ElementKind, Elements, enumShared.IsNotShared, enumScanClasses.No, True)
  End Function

  ''' <summary>
  ''' Search for a code element
  ''' </summary>
  Friend Function RecursiveFindCodeElement(ByVal ElementName As String,
                                           ByVal ElementKind As EnvDTE.vsCMElement,
                                           ByVal Elements As EnvDTE.CodeElements,
                                           Optional ByVal SharedOption As enumShared = enumShared.IsNotShared,
                                           Optional ByVal ScanClasses As enumScanClasses = enumScanClasses.Yes,
                                           Optional ByVal MatchFullName As Boolean = False,
                                           Optional ByVal Depth As Integer = 0) As CodeElement
    ' Searches level by level. The whole collection is scanned for a direct match before any child
    ' is entered, so a match at this level wins over a deeper one. Names compare
    ' case-insensitively after "Global." is removed, and for functions SharedOption filters on
    ' IsShared. Descent goes through RecursiveFindCodeElementInChildren for every kind not in the
    ' leaf list.
    Dim ce As CodeElement
    Dim ccFound As CodeElement = Nothing

    If CodeElementsCount(Elements) = 0 Then Return Nothing
    Dim IsEnumerable As Boolean = False
    Try
      DirectCast(Elements, IEnumerable).GetEnumerator()
      IsEnumerable = True
    Catch exc As Exception
    End Try
    If Not IsEnumerable Then Return Nothing

    For Each ce In Elements
      If ce.Kind = ElementKind Then
        Dim Name As String
        If MatchFullName Then Name = ce.FullName Else Name = ce.Name
        If Name.StartsWith("Global.", StringComparison.InvariantCultureIgnoreCase) Then
          Name = Name.Substring(7)
        End If
        ' String.Compare with True ignores case, so "new" also finds "New".
        If String.Compare(Name, ElementName, True) = 0 Then
          If ElementKind = vsCMElement.vsCMElementFunction Then
            Dim cf As CodeFunction = DirectCast(ce, CodeFunction)
            Select Case SharedOption
              Case enumShared.DontCare
                ccFound = ce
              Case enumShared.IsNotShared
                If cf.IsShared Then
                  ' The function is declared shared, but we want only non-shared
                Else
                  ccFound = ce
                End If
              Case enumShared.IsShared
                If cf.IsShared Then
                  ccFound = ce
                Else
                  ' The function is not shared, but we want only shared
                End If
              Case Else
                ' Not possible
            End Select
          Else
            ccFound = ce
          End If
          ' The first accepted match ends the scan. A function rejected by SharedOption lets the
          ' scan go on to later elements with the same name, such as overloads.
          If ccFound IsNot Nothing Then Exit For
        End If
      End If
    Next

    ' Depth counts nesting levels; at 20 the search stops going deeper, which bounds recursion on
    ' deep element trees.
    If (ccFound Is Nothing) AndAlso (Depth < 20) Then
      For Each ce In Elements
        Select Case ce.Kind
          Case vsCMElement.vsCMElementVariable,
               vsCMElement.vsCMElementParameter,
               vsCMElement.vsCMElementAttribute,
               vsCMElement.vsCMElementInheritsStmt,
               vsCMElement.vsCMElementIncludeStmt,
               vsCMElement.vsCMElementMacro,
               vsCMElement.vsCMElementMap,
               vsCMElement.vsCMElementImportStmt,
               vsCMElement.vsCMElementMapEntry,
               vsCMElement.vsCMElementVCBase
            ' Do nothing
          Case Else
            ' With MatchFullName, an element is entered only if ElementName starts with its full
            ' name; for example "App.Startup" enters namespace App but not namespace Other. An
            ' element whose FullName throws is logged and then skipped, since ce2 stays Nothing.
            Dim Match As Boolean = Not MatchFullName
            If Not Match Then
              Dim ce2 As String = Nothing
              Try
                ce2 = ce.FullName
              Catch ex As Exception
                Log("Exception occurred on CodeElement.FullName: {0}", ex.GetType.ToString)
                Log("Description: {0}", ex.Message)
                Log("Stack trace:")
                Log(ex.StackTrace)
              End Try
              If HasContent(ce2) Then
                Match = ElementName.StartsWith(ce2, StringComparison.InvariantCultureIgnoreCase)
              End If
            End If
            If Match Then
              ccFound = RecursiveFindCodeElementInChildren(ElementName, ElementKind, ce, SharedOption, ScanClasses, MatchFullName, Depth)
            End If
        End Select
        If ccFound IsNot Nothing Then Exit For
      Next
    End If
    Return ccFound
  End Function

  ''' <summary>
  ''' Recursively search for a CodeElement
  ''' </summary>
  Friend Function RecursiveFindCodeElementInChildren(ByVal ElementName As String,
                                                     ByVal ElementKind As vsCMElement,
                                                     ByVal CodeEl As CodeElement,
                                                     Optional ByVal SharedOption As enumShared = enumShared.IsNotShared,
                                                     Optional ByVal ScanClasses As enumScanClasses = enumScanClasses.Yes,
                                                     Optional ByVal MatchFullName As Boolean = False,
                                                     Optional ByVal Depth As Integer = 0) As CodeElement
    ' Chooses which child collection of CodeEl to search and passes it one level deeper to
    ' RecursiveFindCodeElement. Classes are opened only when ScanClasses allows. Namespaces are
    ' opened subject to the full-name prefix test, and leaf kinds are not opened. Any other kind
    ' uses Children, except that functions are not opened when a function is the target.
    Dim ElementChildren As CodeElements = Nothing
    Dim ccFound As CodeElement = Nothing

    ' Elements outside the project, other than namespaces, are not searched; for example a
    ' framework class reached through the model.
    If (CodeEl.Kind <> vsCMElement.vsCMElementNamespace) AndAlso
         (CodeEl.InfoLocation <> vsCMInfoLocation.vsCMInfoLocationProject) Then
      ' Speed up function: Skip the search if the CodeEl is an external class
      Return Nothing
    End If

    Select Case CodeEl.Kind
      Case vsCMElement.vsCMElementClass
        If ScanClasses <> enumScanClasses.No Then
          If (Not MatchFullName) OrElse ElementName.StartsWith(CodeEl.FullName) Then
            If TypeOf CodeEl Is CodeClass Then
              ElementChildren = DirectCast(CodeEl, CodeClass).Members
            ElseIf TypeOf CodeEl Is Microsoft.VisualStudio.VCCodeModel.VCCodeClass Then
              ElementChildren = DirectCast(CodeEl, Microsoft.VisualStudio.VCCodeModel.VCCodeClass).Members
            End If
            ' OneLevelOnly is lowered to No after the first class is opened. The recursion below
            ' then leaves nested classes closed.
            If ScanClasses = enumScanClasses.OneLevelOnly Then
              ScanClasses = enumScanClasses.No
            End If
          End If
        End If
      Case vsCMElement.vsCMElementUsingStmt
        If TypeOf CodeEl Is CodeClass Then
          ElementChildren = DirectCast(CodeEl, CodeClass).Members
        End If
      Case vsCMElement.vsCMElementNamespace
        If (Not MatchFullName) OrElse (ElementName.StartsWith(CodeEl.FullName)) Then
          If TypeOf CodeEl Is CodeNamespace Then
            ElementChildren = DirectCast(CodeEl, CodeNamespace).Members
          ElseIf TypeOf CodeEl Is Microsoft.VisualStudio.VCCodeModel.VCCodeNamespace Then
            ElementChildren = DirectCast(CodeEl, Microsoft.VisualStudio.VCCodeModel.VCCodeNamespace).Members
          End If
        End If
      Case vsCMElement.vsCMElementVariable,
           vsCMElement.vsCMElementParameter,
           vsCMElement.vsCMElementAttribute,
           vsCMElement.vsCMElementInheritsStmt,
           vsCMElement.vsCMElementIncludeStmt,
           vsCMElement.vsCMElementMacro,
           vsCMElement.vsCMElementMap,
           vsCMElement.vsCMElementImportStmt,
           vsCMElement.vsCMElementMapEntry,
           vsCMElement.vsCMElementVCBase
        ' Do nothing
      Case Else
        If (Not (ElementKind = vsCMElement.vsCMElementFunction AndAlso CodeEl.Kind = vsCMElement.vsCMElementFunction)) Then
          Try
            ' Children can throw for some elements; the element is then treated as having none.
            ElementChildren = CodeEl.Children
          Catch exc As Exception
            ElementChildren = Nothing
          End Try
        End If
    End Select

    If CodeElementsCount(ElementChildren) > 0 Then
      ccFound = RecursiveFindCodeElement(ElementName, ElementKind, ElementChildren, SharedOption, ScanClasses, MatchFullName, Depth + 1)
    End If
    Return ccFound
  End Function

#End Region ' Find code elements

#Region " ContainsCodeElements() "

  ''' <summary>
  ''' True as soon as any top-level element of the file's code model reports a start point, with or
  ''' without attributes. A file with no model, no elements, or elements whose points are Nothing or
  ''' throw gives False. Exceptions are caught per element, so one failing element does not hide the
  ''' others.
  ''' </summary>
  Friend Function ContainsCodeElements(ByVal Pit As ProjectItem) As Boolean
    Dim CodeEls As CodeElements = Nothing
    If Pit.FileCodeModel IsNot Nothing Then
      Try
        CodeEls = Pit.FileCodeModel.CodeElements
      Catch exc As Exception
        CodeEls = Nothing
        Log("Exception fetching CodeElements from {0}", Pit.Name)
        Log(exc.GetType.ToString)
        Log(exc.Message)
        Log(exc.StackTrace)
      End Try
      If CodeElementsCount(CodeEls) > 0 Then
        Dim IsEnumerable As Boolean = False
        Try
          DirectCast(CodeEls, IEnumerable).GetEnumerator()
          IsEnumerable = True
        Catch exc As Exception
        End Try
        If IsEnumerable Then
          For Each Element As CodeElement In CodeEls
            Try
              If Element.GetStartPoint(vsCMPart.vsCMPartWholeWithAttributes) IsNot Nothing Then
                ' This file definitely contains code elements
                Return True
              ElseIf Element.StartPoint IsNot Nothing Then
                ' Even this file contains code elements
                Return True
              End If
            Catch
            End Try
          Next
        End If
      End If
    End If

    Return False
  End Function

#End Region ' ContainsCodeElements()

#Region " Some housekeeping functions "

  ''' <summary>
  ''' A Count that does not throw: Nothing, or a collection whose Count fails, gives 0. Callers use
  ''' it as a cheap test for whether there is anything to walk.
  ''' </summary>
  Friend Function CodeElementsCount(ByVal CodeEls As CodeElements) As Integer
    Dim Count As Integer = 0
    If CodeEls IsNot Nothing Then
      Try
        Count = CodeEls.Count
      Catch exc As Exception
        Log("Error reading Count property in modCodeModel.RecursiveFindCodeElementInChildren()")
        Count = 0
      End Try
    End If
    Return Count
  End Function

#End Region ' Housekeeping functions

#Region " Attribute map "

  ''' <summary>
  ''' Orders attributes that start on the same line by absolute character offset, so they are listed
  ''' left to right.
  ''' </summary>
  Private Function CompareCodeAttributes(ByVal lhs As CodeAttribute,
                                         ByVal rhs As CodeAttribute) As Integer
    Return lhs.StartPoint.AbsoluteCharOffset - rhs.StartPoint.AbsoluteCharOffset
  End Function

  ''' <summary>
  ''' Key comparison for line numbers. It returns a negative, zero or positive difference, as the
  ''' dictionary's comparison delegate expects.
  ''' </summary>
  Private Function CompareIntegers(ByVal lhs As Integer,
                                   ByVal rhs As Integer) As Integer
    Return lhs - rhs
  End Function

  ''' <summary>
  ''' Builds a map from line number to the attributes that start on that line, ordered within a line
  ''' by text position; True allows several values per key. Files that SupportsFileCodeModel
  ''' rejects, or whose model cannot be read, give an empty map rather than Nothing.
  ''' </summary>
  Friend Function GetAttributesMap(ByVal Pit As ProjectItem) As OrderedMultiDictionary(Of Integer, CodeAttribute)
    Dim AttributesMap As New OrderedMultiDictionary(Of Integer, CodeAttribute)(True,
                                                                               AddressOf CompareIntegers,
                                                                               AddressOf CompareCodeAttributes)
    If SupportsFileCodeModel(Pit) Then
      ' FileCodeModel may be missing, if for example, the file is
      ' open but the project is not loaded
      Dim FileCodeModel As FileCodeModel = Nothing
      Try
        FileCodeModel = Pit.FileCodeModel
      Catch
        FileCodeModel = Nothing
      End Try
      If FileCodeModel IsNot Nothing Then
        Dim CodeEls As CodeElements = Nothing
        Try
          CodeEls = FileCodeModel.CodeElements
        Catch exc As Exception
          CodeEls = Nothing
          Log("Exception fetching CodeElements from {0}", Pit.Name)
          Log(exc.GetType.ToString)
          Log(exc.Message)
          Log(exc.StackTrace)
        End Try
        If CodeElementsCount(CodeEls) > 0 Then
          ' We have a valid code file. Load the attributes table.
          GetAttributesMapRecursive(CodeEls, AttributesMap)
        End If
      End If
    End If

    Return AttributesMap
  End Function

  ''' <summary>
  ''' A depth-first walk that adds every attribute element under its start line. The listed kinds,
  ''' including parameters, are skipped, so attributes on parameters are not collected; all other
  ''' elements have their Children walked. An exception inside the loop ends the walk of this
  ''' collection, and entries added so far are kept.
  ''' </summary>
  Private Sub GetAttributesMapRecursive(ByVal CodeEls As CodeElements,
                                        ByVal AttributeMap As OrderedMultiDictionary(Of Integer, CodeAttribute))

    Try
      For Each CodeEl As CodeElement In CodeEls
        Select Case CodeEl.Kind
          Case vsCMElement.vsCMElementAttribute
            Dim Attribute As CodeAttribute = DirectCast(CodeEl, CodeAttribute)
            Dim epStart As TextPoint = Nothing
            Try
              epStart = CodeEl.StartPoint
            Catch exc As Exception
              epStart = Nothing
            End Try
            If epStart IsNot Nothing Then
              ' Several attributes on one line are all kept; for example [Serializable,
              ' ComVisible(true)] gives two entries under that line.
              AttributeMap.Add(epStart.Line, Attribute)
            End If
          Case vsCMElement.vsCMElementParameter
          Case vsCMElement.vsCMElementInheritsStmt
          Case vsCMElement.vsCMElementIncludeStmt
          Case vsCMElement.vsCMElementMacro
          Case vsCMElement.vsCMElementMap
          Case vsCMElement.vsCMElementImportStmt
          Case vsCMElement.vsCMElementMapEntry
          Case vsCMElement.vsCMElementVCBase
          Case Else
            Dim CodeEls2 As CodeElements = Nothing
            Try
              CodeEls2 = CodeEl.Children
            Catch exc As Exception
              CodeEls2 = Nothing
              Log("Exception fetching CodeElements from {0}", CodeEl.Name)
              Log(exc.GetType.ToString)
              Log(exc.Message)
              Log(exc.StackTrace)
            End Try
            If CodeElementsCount(CodeEls2) > 0 Then
              GetAttributesMapRecursive(CodeEls2, AttributeMap)
            End If
        End Select
      Next
    Catch
      ' In Visual Studio 2015 there can be problems entering
      ' CodeElements, a COMException is thrown, trapping it prevents
      ' the AddIn from failing.
      Log("Error in GetAttributesMapRecursive() - Problem in Visual Studio 2015?")
    End Try

  End Sub

#End Region ' Attribute map

#Region " Localizer variable "

  ''' <summary>
  ''' A depth-first search for a class whose full name, cut at the first character in
  ''' CharactersInGenericClassName, equals ClassName exactly. Only namespaces and elements in the
  ''' project are examined and entered, and nesting deeper than 20 levels is not searched. It
  ''' returns the first match in document order, or Nothing, which is also the result when the
  ''' matching element is not a CodeClass.
  ''' </summary>
  Friend Function FindSpecificClass(ByVal Elements As CodeElements,
                                    ByVal ClassName As String,
                                    Optional ByVal Depth As Integer = 0) As CodeClass
    Dim ce As CodeElement
    Dim cc As CodeClass = Nothing

    If CodeElementsCount(Elements) = 0 Then Return Nothing
    Dim IsEnumerable As Boolean = False
    Try
      DirectCast(Elements, IEnumerable).GetEnumerator()
      IsEnumerable = True
    Catch exc As Exception
    End Try
    If Not IsEnumerable Then Return Nothing

    For Each ce In Elements
      If (ce.Kind = vsCMElement.vsCMElementNamespace) OrElse
           (ce.InfoLocation = vsCMInfoLocation.vsCMInfoLocationProject) Then
        ' Speed up function: Check ForClasses only
        ' if the CodeEl is a Namespace or if it is a local class
        If ce.Kind = vsCMElement.vsCMElementClass Then
          Dim ClassName2 As String = ce.FullName
          Dim GenericPos As Integer = ClassName2.IndexOfAny(CharactersInGenericClassName)
          If GenericPos >= 0 Then
            ClassName2 = ClassName2.Substring(0, GenericPos)
          End If
          If ClassName2 = ClassName Then
            Return TryCast(ce, CodeClass)
          End If
        End If

        If Depth < 20 Then
          Dim ChildElements As CodeElements = Nothing
          Select Case ce.Kind
            Case vsCMElement.vsCMElementClass
              If TypeOf ce Is CodeClass Then
                ChildElements = DirectCast(ce, CodeClass).Members
              ElseIf TypeOf ce Is Microsoft.VisualStudio.VCCodeModel.VCCodeClass Then
                ChildElements = DirectCast(ce, Microsoft.VisualStudio.VCCodeModel.VCCodeClass).Members
              End If
            Case vsCMElement.vsCMElementUsingStmt
              If TypeOf ce Is CodeClass Then
                ChildElements = DirectCast(ce, CodeClass).Members
              End If
            Case vsCMElement.vsCMElementNamespace
              If TypeOf ce Is CodeNamespace Then
                ChildElements = DirectCast(ce, CodeNamespace).Members
              ElseIf TypeOf ce Is Microsoft.VisualStudio.VCCodeModel.VCCodeNamespace Then
                ChildElements = DirectCast(ce, Microsoft.VisualStudio.VCCodeModel.VCCodeNamespace).Members
              End If
          End Select

          If CodeElementsCount(ChildElements) > 0 Then
            cc = FindSpecificClass(ChildElements, ClassName, Depth + 1)
            If cc IsNot Nothing Then Exit For
          End If
        End If
      End If
    Next

    Return cc
  End Function

  ''' <summary>
  ''' Sets up an IStringLocalizer for class cc through its constructor. It imports
  ''' Microsoft.Extensions.Localization, adds a private _localizer field if no field of the
  ''' localizer type exists, and then makes sure a constructor takes a localizer parameter and
  ''' assigns it to the field. VariableName returns the field name actually used, which may be an
  ''' existing field's name. The return value counts inserted lines; changes to a parameter list add
  ''' none.
  ''' </summary>
  Friend Function CheckForLocalizerVariable(ByVal cc As CodeClass,
                                            ByVal MLProject As clsProject,
                                            ByVal ViewWrapper As TextViewWrapper,
                                            ByRef VariableName As String) As Integer
    Dim InsertedLines As Integer = 0
    Dim Elements As CodeElements = cc.Members
    Dim VariableExists As Boolean = False
    Dim ConstructorFunction As CodeFunction = Nothing
    Dim LocalizerParameter As String = "localizer"
    Dim LocalizerExists As Boolean = False
    Dim VariableAssigned As Boolean = False
    Dim RawClassName As String = cc.Name
    Dim RawFullClassName As String = cc.FullName
    Dim LocalizerVariableType As String
    Dim LocalizerType As String = Nothing

    ' ep starts at the class body; the field and a new constructor are both inserted relative to
    ' it.
    Dim ep As EditPoint = cc.GetStartPoint(vsCMPart.vsCMPartBody).CreateEditPoint
    Dim IsController = cc.IsDerivedFrom("Microsoft.AspNetCore.Mvc.Controller")

    VariableName = "_localizer"
    ' LocalizerType is compared with CodeTypeRef.AsFullName of fields and parameters, using the
    ' full class name, e.g. Microsoft.Extensions.Localization.IStringLocalizer<App.HomeController>
    ' in C#. The short forms are used in generated code, which the namespace import makes valid.
    Select Case MLProject.ProgrammingLanguage
      Case enumProgrammingLanguage.clVisualBasic
        LocalizerVariableType = String.Format("IStringLocalizer(Of {0})", RawClassName)
        LocalizerType = String.Format("Microsoft.Extensions.Localization.IStringLocalizer(Of {0})", RawFullClassName)
      Case enumProgrammingLanguage.clCSharp
        LocalizerVariableType = String.Format("IStringLocalizer<{0}>", RawClassName)
        LocalizerType = String.Format("Microsoft.Extensions.Localization.IStringLocalizer<{0}>", RawFullClassName)
      Case Else
        LocalizerVariableType = "IStringLocalizer"
        LocalizerType = "Microsoft.Extensions.Localization.IStringLocalizer"
    End Select

    ' Check for the namespace
    InsertedLines += CheckForUsingNamespace(ViewWrapper, "Microsoft.Extensions.Localization", MLProject, MLProject.ProgrammingLanguage)

    ' Check for the localizer variable
    If CodeElementsCount(Elements) > 0 Then
      For Each Element As CodeElement In Elements
        If Element.Kind = vsCMElement.vsCMElementVariable Then
          ' The first field of exactly that type is reused, whatever its name, and no second field
          ' is added.
          If TryCast(Element, CodeVariable).Type.AsFullName = LocalizerType Then
            VariableExists = True
            VariableName = Element.Name
            Exit For
          End If
        End If
      Next
    End If

    ' Add the localizer member variable if it is missing
    If Not VariableExists Then
      VariableName = "_localizer"

      ' Insert the localizer variable just after the start of the class body
      Dim VariableSource As String
      Select Case MLProject.ProgrammingLanguage
        Case enumProgrammingLanguage.clVisualBasic
          VariableSource = String.Format("Private {1} As IStringLocalizer(Of {0})", RawClassName, VariableName)
        Case enumProgrammingLanguage.clCSharp
          VariableSource = String.Format("private readonly IStringLocalizer<{0}> {1};", RawClassName, VariableName)
        Case Else
          VariableSource = Nothing
      End Select
      If HasContent(VariableSource) Then
        ' A blank line is opened above the first body line. It is indented to the class's column
        ' and then one level more, so the field becomes the first member. ep ends on the following
        ' line, where a new constructor is inserted later.
        ep.StartOfLine()
        ep.Insert(ControlChars.NewLine)
        ep.LineUp()
        ' LineCharOffset is 1-based, so a class keyword at column 5 gives four spaces before
        ' Indent adds one more level.
        ep.Insert(New String(" "c, cc.StartPoint.LineCharOffset - 1))
        ep.Indent(Nothing, 1)
        ep.Insert(VariableSource)
        ep.StartOfLine()
        ep.LineDown()
        InsertedLines += 1
      End If
    End If

    ' Find the constructor
    If CodeElementsCount(Elements) > 0 Then
      ' The first function named New (VB) or like the class (C#) is taken as the constructor.
      ' Other languages never match here.
      For Each Element As CodeElement In Elements
        If Element.Kind = vsCMElement.vsCMElementFunction Then
          Select Case MLProject.ProgrammingLanguage
            Case enumProgrammingLanguage.clVisualBasic
              If MatchesNoCase(Element.Name, "New") Then
                ConstructorFunction = TryCast(Element, CodeFunction)
                Exit For
              End If
            Case enumProgrammingLanguage.clCSharp
              If MatchesNoCase(Element.Name, RawClassName) Then
                ConstructorFunction = TryCast(Element, CodeFunction)
                Exit For
              End If
          End Select
        End If
      Next
    End If
    If ConstructorFunction Is Nothing Then
      ' No constructor, create one
      Dim StringBuilder As New StringBuilder
      With StringBuilder
        Select Case MLProject.ProgrammingLanguage
          Case enumProgrammingLanguage.clVisualBasic
            .AppendFormat("Public Sub New (ByVal {1} As IStringLocalizer(Of {0}))", RawClassName, LocalizerParameter).AppendLine()
            .AppendFormat("{0} = {1}", VariableName, LocalizerParameter).AppendLine()
            .AppendLine("End Sub")
            ' The counts are the code lines plus the blank line opened before them: 3 + 1 = 4 for
            ' VB, and 4 + 1 = 5 for C#.
            InsertedLines += 4

          Case enumProgrammingLanguage.clCSharp
            ' Example for class HomeController: public
            ' HomeController(IStringLocalizer<HomeController> localizer).
            .AppendFormat("public {0}(IStringLocalizer<{0}> {1})", RawClassName, LocalizerParameter).AppendLine()
            .AppendLine("{")
            .AppendFormat("{0} = {1} ;", VariableName, LocalizerParameter).AppendLine()
            .AppendLine("}")
            InsertedLines += 5
        End Select
      End With

      ' Add the constructor
      ep.StartOfLine()
      ep.Insert(ControlChars.NewLine)
      ep.LineUp()
      Dim SplitPoint As EditPoint = ep.CreateEditPoint
      ep.Insert(StringBuilder.ToString)

      ' Re-indent the constructor
      ep.LineUp()
      ' SmartFormat re-indents from SplitPoint to ep, the range that holds the inserted
      ' constructor, so the builder's unindented lines take the editor's formatting.
      ep.SmartFormat(SplitPoint)
    Else
      ' Constructor found
      ' Check for the localizer argument
      Dim Parameter As CodeParameter
      Dim ConstructorLine As String
      ' An empty parameter list is rewritten in place so that the constructor takes the localizer.
      ' The line count does not change.
      If ConstructorFunction.Parameters.Count = 0 Then
        ' No arguments
        Dim ep3 As EditPoint = ConstructorFunction.StartPoint.CreateEditPoint
        Select Case MLProject.ProgrammingLanguage
          Case enumProgrammingLanguage.clVisualBasic
            ep3.ReplacePattern(
                ConstructorFunction.EndPoint,   ' to EndPoint
                "New(\s*\(\s*\))?",           ' SearchText
                String.Format("New (ByVal {1} As IStringLocalizer(Of {0}))", RawClassName, LocalizerParameter)) ' to ReplaceText
          Case enumProgrammingLanguage.clCSharp
            ep3.ReplacePattern(ConstructorFunction.EndPoint,   ' to EndPoint
                               String.Format("{0}\s*\(\s*\)", RawClassName),           ' SearchText
                               String.Format("{0}(IStringLocalizer<{0}> {1})", RawClassName, LocalizerParameter)) ' to ReplaceText
        End Select
      Else
        ' Existing parameters are scanned for one of LocalizerType, and its name becomes
        ' LocalizerParameter so the assignment uses it. When none matches, Parameter holds the
        ' last parameter, and the new one is appended after it with a leading comma.
        For Each Element As CodeElement In ConstructorFunction.Parameters
          Parameter = TryCast(Element, CodeParameter)
          If Parameter.Type.AsFullName = LocalizerType Then
            LocalizerExists = True
            LocalizerParameter = Parameter.Name
            Exit For
          End If
        Next
        If Not LocalizerExists Then
          ' Not found, insert it
          Dim ep3 As EditPoint = Parameter.EndPoint.CreateEditPoint
          Select Case MLProject.ProgrammingLanguage
            Case enumProgrammingLanguage.clVisualBasic
              ep3.Insert(String.Format(", ByVal {1} As IStringLocalizer(Of {0})", RawClassName, LocalizerParameter))
            Case enumProgrammingLanguage.clCSharp
              ep3.Insert(String.Format(", IStringLocalizer<{0}> {1}", RawClassName, LocalizerParameter))
          End Select
        End If
        ' Only when both the field and the parameter already existed can the assignment already be
        ' there. The body is searched for "field = parameter" with optional blanks, e.g.
        ' "_localizer = localizer".
        If LocalizerExists AndAlso VariableExists Then
          ' Check if the localizer variable is assigned
          Dim txt As String = ConstructorFunction.GetStartPoint(vsCMPart.vsCMPartBody).CreateEditPoint.GetText(ConstructorFunction.GetEndPoint(vsCMPart.vsCMPartBody))
          Dim rx As New Regex(String.Format("{0}\s*=\s*{1}", Regex.Escape(VariableName), Regex.Escape(LocalizerParameter)))
          VariableAssigned = rx.IsMatch(txt)
        End If
      End If

      ' Add a line like
      ' _localizer = localizer
      ' if there wasn't already
      Dim SplitPoint As EditPoint
      ' Otherwise the assignment goes in as the first body line. It is indented from the
      ' constructor's column plus one level, using the same open-a-line steps as the field.
      If Not VariableAssigned Then
        ' Insert the assignment just after the start of constructor
        ep = ConstructorFunction.GetStartPoint(vsCMPart.vsCMPartBody).CreateEditPoint
        ep.StartOfLine()
        ep.Insert(ControlChars.NewLine)
        ep.LineUp()
        SplitPoint = ep.CreateEditPoint
        ep.Insert(New String(" "c, ConstructorFunction.StartPoint.LineCharOffset - 1))
        ep.Indent(Nothing, 1)
        Select Case MLProject.ProgrammingLanguage
          Case enumProgrammingLanguage.clVisualBasic
            ep.Insert(String.Format("{0} = {1}", VariableName, LocalizerParameter))
          Case enumProgrammingLanguage.clCSharp
            ep.Insert(String.Format("{0} = {1} ;", VariableName, LocalizerParameter))
        End Select
        InsertedLines += 1
      End If
    End If

    Return InsertedLines
  End Function

#End Region ' Localizer variable

#Region " Localisation services "

  ''' <summary>
  ''' Registers ASP.NET Core localization in Startup.ConfigureServices. AddLocalization goes at the
  ''' start of the body, and AddDataAnnotationsLocalization and AddViewLocalization are chained
  ''' after .AddMvc(), each only when its name is not yet found in the function. The file holding
  ''' ConfigureServices is edited, the Microsoft.AspNetCore.Mvc.Razor import is added, and the file
  ''' is saved. A missing model, class or function ends the call with a log line and no edit.
  ''' </summary>
  Friend Sub CheckForLocalisationServices(ByVal MLProject As clsProject)

    Dim CodeEls As CodeElements = Nothing
    Try
      CodeEls = MLProject.Project.CodeModel.CodeElements
    Catch ex As Exception
      CodeEls = Nothing
      Log("Exception fetching CodeElements for project {0}", MLProject.ProjectName)
      Log(ex.GetType.ToString)
      Log(ex.Message)
      Log(ex.StackTrace)
    End Try
    If CodeEls Is Nothing Then Exit Sub

    ' A simple-name search for a class called Startup anywhere in the project model; the first one
    ' found is used.
    Dim StartupClass As CodeElement = RecursiveFindCodeElement("Startup", vsCMElement.vsCMElementClass, CodeEls)
    If StartupClass Is Nothing Then
      Log("Startup class not found")
      Exit Sub
    End If

    ' Searched inside the Startup class only; if that class is not in the project the result is
    ' Nothing.
    Dim ConfigureServices As CodeElement = RecursiveFindCodeElementInChildren("ConfigureServices", vsCMElement.vsCMElementFunction, StartupClass)
    If ConfigureServices Is Nothing Then
      Log("Startup.ConfigureServices function not found")
      Exit Sub
    End If

    ' See if we already have used AddLocalization(), AddViewLocalization() or AddDataAnnotationsLocalization()
    '
    ' This code will work even if it is called multiple times:
    ' each missing call is added only once.
    Dim AddLocalizationDone As Boolean = FindPattern(ConfigureServices, "AddLocalization", vsFindOptions.vsFindOptionsNone)
    ' These are literal searches (no regex flag), so a name mentioned anywhere in the function,
    ' even in a comment, counts as done.
    Dim AddViewLocalizationDone As Boolean = FindPattern(ConfigureServices, "AddViewLocalization", vsFindOptions.vsFindOptionsNone)
    Dim AddDataAnnotationsLocalizationDone As Boolean = FindPattern(ConfigureServices, "AddDataAnnotationsLocalization", vsFindOptions.vsFindOptionsNone)
    If (Not AddLocalizationDone) OrElse (Not AddViewLocalizationDone) OrElse (Not AddDataAnnotationsLocalizationDone) Then

      Dim StartPoint As TextPoint = ConfigureServices.GetStartPoint(vsCMPart.vsCMPartBody)
      Dim EndPoint As TextPoint = ConfigureServices.GetEndPoint(vsCMPart.vsCMPartBody)
      ' The TextPoint's Parent is the TextDocument, and that object's Parent is the Document. Its
      ' ProjectItem is the file that holds ConfigureServices, and the wrapper is opened on that
      ' file.
      Dim PitStartUp As ProjectItem = StartPoint.Parent.Parent.ProjectItem

      Using ViewWrapper As New TextViewWrapper(PitStartUp, False)

        Dim SplitPoint As EditPoint

        If Not AddLocalizationDone Then

          ' Inserts AddLocalization() at the start of the ConfigureServices() body
          SplitPoint = StartPoint.CreateEditPoint
          SplitPoint.StartOfLine()
          SplitPoint.Insert(ControlChars.NewLine)
          SplitPoint.LineUp()
          SplitPoint.Insert(New String(" "c, StartPoint.LineCharOffset - 1)) ' this re-indents a bit the line just inserted
          SplitPoint.Indent(Nothing, 1)

          Select Case MLProject.ProgrammingLanguage
            Case enumProgrammingLanguage.clVisualBasic
              SplitPoint.Insert("services.AddLocalization(Sub(opts) opts.ResourcesPath = ""Resources"")")
            Case enumProgrammingLanguage.clCSharp
              ' Example result in C#: services.AddLocalization(options => options.ResourcesPath =
              ' "Resources"); as the first line of the body.
              SplitPoint.Insert("services.AddLocalization(options => options.ResourcesPath = ""Resources"");")
          End Select
        End If

        ' Try to insert AddDataAnnotationsLocalization() immediately after .AddMvc().
        If Not AddDataAnnotationsLocalizationDone Then
          ' Both chained calls are inserted by replacing .AddMvc() within the body, and the VB
          ' pattern also accepts .AddMvc without parentheses. Each replacement writes ".AddMvc()"
          ' again, so when both are added the result is
          ' .AddMvc().AddViewLocalization(...).AddDataAnnotationsLocalization(). With no AddMvc
          ' call nothing is inserted, and only the log records it.
          Dim ep As EditPoint = StartPoint.CreateEditPoint
          Dim Done As Boolean = False
          Select Case MLProject.ProgrammingLanguage
            Case enumProgrammingLanguage.clVisualBasic
              Done = ep.ReplacePattern(
                  EndPoint,   ' to EndPoint
                  "\.\s*AddMvc(\s*\(\s*\))?",           ' SearchText
                  ".AddMvc().AddDataAnnotationsLocalization()",         ' ReplaceText
                  vsFindOptions.vsFindOptionsRegularExpression)      ' Flags
            Case enumProgrammingLanguage.clCSharp
              Done = ep.ReplacePattern(
                  EndPoint,   ' to EndPoint
                  "\.\s*AddMvc\s*\(\s*\)",           ' SearchText
                  ".AddMvc().AddDataAnnotationsLocalization()",         ' ReplaceText
                  vsFindOptions.vsFindOptionsRegularExpression)      ' Flags
          End Select
          If Done Then
            Log("AddDataAnnotationsLocalization() inserted")
          Else
            Log("Failed to insert AddDataAnnotationsLocalization()")
          End If
        End If

        If Not AddViewLocalizationDone Then
          ' Inserts AddViewLocalization() in the ConfigureServices() function, just after .AddMvc()
          Dim ep As EditPoint
          ep = StartPoint.CreateEditPoint
          Dim Done As Boolean = False
          Select Case MLProject.ProgrammingLanguage
            Case enumProgrammingLanguage.clVisualBasic
              Done = ep.ReplacePattern(
                  EndPoint,   ' to EndPoint
                  "\.\s*AddMvc(\s*\(\s*\))?",           ' SearchText
                  ".AddMvc().AddViewLocalization(LanguageViewLocationExpanderFormat.Suffix, Sub(opts) opts.ResourcesPath = ""Resources"" )",         ' ReplaceText
                  vsFindOptions.vsFindOptionsRegularExpression)      ' Flags
            Case enumProgrammingLanguage.clCSharp
              Done = ep.ReplacePattern(
                  EndPoint,   ' to EndPoint
                  "\.\s*AddMvc\s*\(\s*\)",           ' SearchText
                  ".AddMvc().AddViewLocalization(LanguageViewLocationExpanderFormat.Suffix,opts => opts.ResourcesPath = ""Resources"" )",         ' ReplaceText
                  vsFindOptions.vsFindOptionsRegularExpression)      ' Flags
          End Select
          If Done Then
            Log("AddViewLocalization() inserted")
          Else
            Log("Failed to insert AddViewLocalization()")
          End If
        End If

        ' Ensure the Microsoft.AspNetCore.Mvc.Razor namespace is imported
        CheckForUsingNamespace(ViewWrapper, "Microsoft.AspNetCore.Mvc.Razor", MLProject, MLProject.ProgrammingLanguage)

        ' Saving happens only inside this block, so when all three calls are already present the
        ' file is neither opened nor saved.
        ViewWrapper.Save()
      End Using
    End If

  End Sub

#End Region ' Localisation services

#Region " Get all classes "

  ''' <summary>
  ''' Appends to ClassList, in document order, the full name of each in-project class found in
  ''' CodeEls and in nested namespaces and classes, with the generic part cut off. Namespaces are
  ''' always entered, and other elements outside the project are neither listed nor entered. Nesting
  ''' stops at depth 20, and duplicates are not removed.
  ''' </summary>
  Private Sub ResucrsiveGetAllClasses(ByVal CodeEls As CodeElements,
                                      ByVal ClassList As List(Of String),
                                      Optional ByVal Depth As Integer = 0)
    If CodeElementsCount(CodeEls) > 0 Then
      Dim IsEnumerable As Boolean = False
      Try
        DirectCast(CodeEls, IEnumerable).GetEnumerator()
        IsEnumerable = True
      Catch exc As Exception
      End Try

      If IsEnumerable Then
        For Each CodeEl As CodeElement In CodeEls
          If (CodeEl.Kind = vsCMElement.vsCMElementNamespace) _
              OrElse (CodeEl.InfoLocation = vsCMInfoLocation.vsCMInfoLocationProject) Then
            If CodeEl.Kind = vsCMElement.vsCMElementClass Then
              Dim ClassName As String = CodeEl.FullName
              Dim GenericPos As Integer = ClassName.IndexOfAny(CharactersInGenericClassName)
              If GenericPos >= 0 Then
                ClassName = ClassName.Substring(0, GenericPos)
              End If
              ClassList.Add(ClassName)
            End If
            If Depth < 20 Then
              Dim SubCodeEls As CodeElements = Nothing
              Select Case CodeEl.Kind
                Case vsCMElement.vsCMElementClass
                  If TypeOf CodeEl Is CodeClass Then
                    SubCodeEls = DirectCast(CodeEl, CodeClass).Members
                  ElseIf TypeOf CodeEl Is Microsoft.VisualStudio.VCCodeModel.VCCodeClass Then
                    SubCodeEls = DirectCast(CodeEl, Microsoft.VisualStudio.VCCodeModel.VCCodeClass).Members
                  End If
                Case vsCMElement.vsCMElementUsingStmt
                  If TypeOf CodeEl Is CodeClass Then
                    SubCodeEls = DirectCast(CodeEl, CodeClass).Members
                  End If
                Case vsCMElement.vsCMElementNamespace
                  If TypeOf CodeEl Is CodeNamespace Then
                    SubCodeEls = DirectCast(CodeEl, CodeNamespace).Members
                  ElseIf TypeOf CodeEl Is Microsoft.VisualStudio.VCCodeModel.VCCodeNamespace Then
                    SubCodeEls = DirectCast(CodeEl, Microsoft.VisualStudio.VCCodeModel.VCCodeNamespace).Members
                  End If
              End Select
              If CodeElementsCount(SubCodeEls) > 0 Then
                ResucrsiveGetAllClasses(SubCodeEls, ClassList, Depth + 1)
              End If
            End If
          End If
        Next
      End If
    End If
  End Sub

  ''' <summary>
  ''' Lists classes for the files in the project's FormsAndControls set. Code files contribute the
  ''' classes from their code model, and Razor files contribute a name built from their path. Files
  ''' of other kinds add nothing.
  ''' </summary>
  Friend Function GetAllClassesInProject2(ByVal MLProject As clsProject) As List(Of String)
    Dim ClassList As New List(Of String)

    For Each FileEx As clsFile In MLProject.FormsAndControls.Files
      If FileEx.CodeFile Then
        Dim Pit As ProjectItem = FileEx.Pit
        If SupportsFileCodeModel(Pit) Then
          Dim FileCodeModel As FileCodeModel = Nothing
          Try
            FileCodeModel = Pit.FileCodeModel
          Catch exc As Exception
            FileCodeModel = Nothing
          End Try
          If FileCodeModel IsNot Nothing Then
            Dim CodeEls As CodeElements = Nothing
            Try
              CodeEls = FileCodeModel.CodeElements
            Catch exc As Exception
              CodeEls = Nothing
              Log("Exception fetching CodeElements from {0}", Pit.Name)
              Log(exc.GetType.ToString)
              Log(exc.Message)
              Log(exc.StackTrace)
            End Try
            ResucrsiveGetAllClasses(CodeEls, ClassList)
          End If
        End If
      ElseIf FileEx.RazorFile Then
        ' Example: RelativePath "Views\Home\Index.cshtml" with root namespace App gives
        ' "App.Views.Home.Index".
        Dim ClassName As String = Path.ChangeExtension(FileEx.RelativePath, Nothing).Replace("\"c, "."c)
        Dim ClassFullName = $"{MLProject.RootNamespace}.{ClassName}"
        ClassList.Add(ClassFullName)
      End If
    Next
    Return ClassList
  End Function

#End Region ' Get all classes

#Region " GetCodeElement() "

  ''' <summary>
  ''' Returns the code element that contains selPoint, trying the kinds in KindList in order, so a
  ''' function, property, variable or event wins over the class around it.
  ''' </summary>
  Friend Function GetCodeElement(ByVal selPoint As EditPoint,
                                 ByVal Pit As ProjectItem) As CodeElement
    Dim selText As String = selPoint.GetText(selPoint.LineLength).Trim
    Dim ce As CodeElement = Nothing
    ' For a model without the FileCodeModel2 interface fcm2 is Nothing. Each call below then
    ' throws inside the Try, and the result is Nothing.
    Dim fcm2 As FileCodeModel2 = TryCast(Pit.FileCodeModel, FileCodeModel2)

    Dim KindList() As vsCMElement = New vsCMElement() {vsCMElement.vsCMElementFunction,
                                                       vsCMElement.vsCMElementProperty,
                                                       vsCMElement.vsCMElementVariable,
                                                       vsCMElement.vsCMElementEvent,
                                                       vsCMElement.vsCMElementClass,
                                                       vsCMElement.vsCMElementInterface,
                                                       vsCMElement.vsCMElementStruct,
                                                       vsCMElement.vsCMElementEnum}
    ' Note that we require only CMelements having a "default action".

    For Each Kind As vsCMElement In KindList
      Try
        ' CodeElementFromPoint throws when no element of this kind contains the point. The
        ' exception is ignored, and the loop moves on to the next kind.
        ce = fcm2.CodeElementFromPoint(selPoint, Kind)
        If ce IsNot Nothing Then Exit For
      Catch
      End Try
    Next Kind

    Return ce
  End Function

#End Region ' GetCodeElement()

End Module
