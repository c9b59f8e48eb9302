' Keeps the tool window's rows and translation store in step with the texts of the original
' language. An additional .resx file is read twice: the first pass collects comments, and the
' second turns each string value into a child row under a component node, getting or creating its
' string ID. The modified-text check walks the enabled rows of the controls, source and resources
' grids and compares each row's current text with the stored original-language text. On a change
' it may clone the string ID, marks that ID's translations out of date and stores the new
' original. Other helpers insert an attribute class into the ml string module and gather every
' sited row for a string ID, re-checking line numbers in source and ASP files first.
Imports Microsoft.VisualStudio.Shell.Interop
Imports EnvDTE
Imports Microsoft.VisualStudio.TextManager.Interop
Imports System.IO
Imports System.Text
Imports System.Web.RazorGenerator
Imports System.Runtime.InteropServices
Imports System.Resources
Imports Wintellect.PowerCollections
Partial Public Class ctlToolWindow
  Inherits System.Windows.Forms.UserControl

  ''' <summary>
  ''' Builds or reuses the component row for one resource file and fills it with one child row per
  ''' string resource. Returns Nothing when the file does not exist. For an ignored module the row
  ''' is only marked and possibly hidden, and no entries are read. A row that ends up with no
  ''' children is removed from the resources root but is still returned. IsLocal makes names
  ''' starting with "&gt;&gt;" be skipped and also turns off the cleanup of stored properties at the
  ''' end.
  ''' </summary>
  Private Function ScanSingleAdditionalResourceFileCore(ByVal MLProject As clsProject, ByVal cf As clsFile, _
                                                        ByVal IsLocal As Boolean, ByVal IsAspCore As Boolean, _
                                                        ByVal ResxFileName As String, ByVal ClassName As String, _
                                                        ByVal IsFileForNamedResources As Boolean, _
                                                        ByVal MarkDirty As MarkDirtyDelegate) _
                                                        As clsLanguageGridRow
    ' ComponentName is the key used for the node lookup, the ignore check and the stored
    ' properties of this file.
    Dim Result As clsLanguageGridRow = Nothing, ComponentName As String = cf.InternalName
    Log ( "ScanSingleAdditionalResourceFileCore: {0}", ResxFileName )
    oOutputPane.OutputString ( String.Format ( MLString.ml_string ( 1388, "Scan additional resource file {0}" ), ComponentName ) + vbCrLf )
    If System.IO.File.Exists ( ResxFileName ) Then
      Dim ModuleIsIgnored As Boolean = MLProject.ProjectInfo.IsIgnoredModule ( ComponentName )
      ' The lambda supplies a main-resource-file row for the case where
      ' FindOrCreateEmptyComponentNode needs a new node under RootNodeResources.
      Result = FindOrCreateEmptyComponentNode ( MLProject.RootNodeResources.Nodes, ComponentName, cf,
                                                Function ( ) 
                                                  Return New clsLanguageGridRow ( enumNodeType.ntMainResourceFile, MLProject, ComponentName, ComponentName, cf, Nothing )
                                                              End Function)
      Result.AspNetCoreResx = IsAspCore
      Result.ClassName = ClassName
      ' The row starts collapsed and is expanded again only if string rows are added below.
      Result.Collapse()
      If ModuleIsIgnored Then
        Result.ImageIndex = enumToolbarImages.tiNoEntry
        Result.IsHidden = AddInSettings.HideIgnoredModules
      Else
        ' PreviousComments maps a resource name to its .resx comment from the first pass.
        ' PreviousNames records every string resource name used in the second pass, for the
        ' cleanup at the end.
        Dim PreviousComments As New Dictionary ( Of String, String )
        Dim PreviousNames As New [Set] ( Of String )
        ' ReadFailed is set only by an exception in the second pass, and it blocks the property
        ' cleanup.
        Dim ReadFailed As Boolean = False
        ' First pass: with UseResXDataNodes set, each value is a ResXDataNode, which exposes the
        ' comment that the plain values of the second pass lack.
        Using Reader As New ResXResourceReader(ResxFileName, MLProject.TypeResolver)
          If Reader IsNot Nothing Then
            Dim rdr As IResourceReader = Reader
            Reader.BasePath = IO.Path.GetDirectoryName(ResxFileName)
            Reader.UseResXDataNodes = True
            Dim Enum2 As System.Collections.IDictionaryEnumerator = rdr.GetEnumerator
            While Enum2.MoveNext
              Dim Ent As System.Collections.DictionaryEntry = Enum2.Current
              Dim Val As ResXDataNode = Ent.Value
              ' Any exception while reading one entry skips only that entry's comment; the loop
              ' goes on with the next entry.
              Try
                If TypeOf Val.GetValue ( MLProject.TypeResolver ) Is String Then
                  ' Names starting with ">>" are skipped here whatever IsLocal is, so they never
                  ' supply a comment.
                  If Not Val.Name.StartsWith ( ">>" ) Then
                    If Val.Comment.Length > 0 Then
                      PreviousComments.Add ( Val.Name, Val.Comment )
                    End If
                  End If
                End If
              Catch ex As Exception

              End Try
            End While
            rdr.Close()
          Else
            Log ( "Failed to open resx file: {0}", ResxFileName )
          End If
        End Using
        ' Second pass without data nodes: Ent.Value is the resolved object, so only entries whose
        ' value is a String become rows and all other resource types are ignored.
        Using ResXReader As New ResXResourceReader ( ResxFileName, MLProject.TypeResolver )
          If ResXReader IsNot Nothing Then
            ResXReader.BasePath = System.IO.Path.GetDirectoryName ( ResxFileName )
            Try
              Dim ResXEnum As IDictionaryEnumerator = ResXReader.GetEnumerator
              While ResXEnum.MoveNext
                Dim Ent As DictionaryEntry = ResXEnum.Current
                If TypeOf ( Ent.Value ) Is String Then
                  Dim ResourceName As String = Ent.Key
                  Dim UseResource As Boolean = True
                  ' Only local files skip ">>" names. For example, ">>button1.Name" is dropped in
                  ' a local file but becomes an ordinary row in a non-local one.
                  If IsLocal Then
                    If ResourceName.StartsWith ( ">>" ) Then
                      UseResource = False
                    End If
                  End If
                  If UseResource Then
                    Dim OriginalText As String = Ent.Value
                    Dim StringId As Integer = -1
                    Dim IsHidden As Boolean = False
                    Dim InProjectDB As Boolean = False
                    Dim ResourceEnabled As Boolean = False
                    Dim FullName As String = ResourceName
                    ' The name is recorded before any ID lookup, so an entry that ends up with no
                    ' row still protects its stored property from the cleanup.
                    PreviousNames.Add ( ResourceName )
                    ' ResourceEnabled, IsHidden and InProjectDB come back ByRef together with the
                    ' ID stored for this component and name.
                    StringId = GetStringIDForProperty ( MLProject, ComponentName, FullName, ResourceEnabled, IsHidden, InProjectDB )
                    ' An entry not yet in the project database is enabled automatically only when
                    ' an original language is defined and the text is not empty. The new ID goes
                    ' to MarkDirty so the caller learns about it.
                    If Not InProjectDB Then
                      If MLProject.OriginalLanguageDefined AndAlso Not String.IsNullOrEmpty ( OriginalText ) Then
                        StringId = GetOrCreateStringIdForProperty ( MLProject, ComponentName, FullName, ResourceName, OriginalText )
                        MarkDirty ( StringId )
                        ResourceEnabled = True
                        
                      End If
                    End If
                    ' A row is created when the entry has an ID or has text. For example, an entry
                    ' with text "" and ID -1 gets no row.
                    If StringId <> -1 OrElse Not String.IsNullOrEmpty ( OriginalText ) Then
                      Dim NewRowNormalResource As New clsLanguageGridRow ( enumNodeType.ntSimpleProperty, MLProject, ResourceName, ComponentName, Result.File, Nothing )
                      Result.Nodes.Add ( NewRowNormalResource )
                      NewRowNormalResource.OriginalText = OriginalText
                      NewRowNormalResource.StringId = StringId
                      NewRowNormalResource.IsHidden = IsHidden
                      NewRowNormalResource.FullName = FullName
                      NewRowNormalResource.AspNetCoreResx = IsAspCore
                      If ResourceEnabled Then
                        NewRowNormalResource.NodeType = enumNodeType.ntResourceEnabled
                        ' In a file for named resources, an enabled resource whose string ID is
                        ' also used by a row on the controls or source tab becomes
                        ' ntNamedResourceRequired. The first such row found is enough.
                        If IsFileForNamedResources Then
                          For Each ExistingNode In MLProject.StringIDIndex ( StringId )
                            If IsControlsTab ( ExistingNode.NodeType ) OrElse IsSourceTab ( ExistingNode.NodeType ) Then
                              NewRowNormalResource.NodeType = enumNodeType.ntNamedResourceRequired
                              Exit For
                            End If
                          Next
                        End If
                      Else
                        NewRowNormalResource.NodeType = enumNodeType.ntResourceDisabled
                      End If
                      ' The comment from the first pass is matched by resource name; resources
                      ' without a comment keep the row's default.
                      If PreviousComments.ContainsKey ( ResourceName ) Then
                        NewRowNormalResource.Comment = PreviousComments ( ResourceName )
                      End If
                    End If
                  End If
                End If
              End While
            Catch ex As Exception
              ' The whole second pass shares one Try, so an exception stops reading mid-file. Rows
              ' already added remain, and the property cleanup is skipped.
              ReadFailed = True
              Log ( "Exception {0} reading resource file {1}", ex.GetType.ToString, ResxFileName )
              Log ( ex.Message )
            End Try
          End If
        End Using
        ' A resource file with no string rows is taken out of the tree, but Result is still
        ' returned to the caller.
        If Result.Nodes.Count = 0 Then
          MLProject.RootNodeResources.Nodes.Remove ( Result )
        Else
          ' Children arrive in reader order; sorting puts them in the order that CompareNames
          ' defines.
          Result.Nodes.Sort ( AddressOf clsLanguageGridRow.CompareNames )
          Result.Expand()
        End If
        ' For non-local files only, stored properties of this component whose resource name was
        ' not seen in this scan are removed, unless reading the file failed partway. Ignored
        ' modules never reach this point.
        If Not IsLocal AndAlso Not ReadFailed Then
          ' The check uses prop.ResourceName but the removal uses prop.Name. For example, a stored
          ' property whose ResourceName "Title" no longer appears in the file is removed.
          For Each prop In MLProject.ProjectInfo.PropertiesForComponent ( ComponentName )
            If Not PreviousNames.Contains ( prop.ResourceName ) Then
              MLProject.ProjectInfo.RemoveSingleProperty ( ComponentName, prop.Name )
            End If
          Next
        End If
      End If
    End If
    Return Result
  End Function

  ''' <summary>
  ''' Adds to the project's ml string module a class NewName that derives from BaseName and passes a
  ''' localized string to the base constructor. For example, NewName "LocDescription" with BaseName
  ''' "DescriptionAttribute" in a Visual Basic project with named resources produces a Friend Class
  ''' whose Sub New(ResourceName) calls
  ''' MyBase.New(My.Resources.ResourceManager.GetString(ResourceName)).
  ''' </summary>
  Private Sub AddAttributeClass ( ByVal MLProject As clsProject, ByVal NewName As String, ByVal BaseName As String )
    Dim MlStringModuleAdded As Boolean = False
    Dim ml_pit As ProjectItem = MLProject.GetPit(MLProject.MlStringModuleName)
    If ml_pit Is Nothing Then
      ' The module is added when its project item can't be found, and the item is then looked up
      ' again. If it is still missing, only the warning in the Else branch is shown.
      MLProject.AddMlStringModule(MlStringModuleAdded)
      ml_pit = MLProject.GetPit(MLProject.MlStringModuleName)
    End If
    If ml_pit IsNot Nothing Then
      ' All insertions go through this TextViewWrapper, and SaveConditional runs before it is
      ' disposed.
      Using tw As New TextViewWrapper(ml_pit, False)
        Select Case MLProject.ProgrammingLanguage
          Case enumProgrammingLanguage.clCSharp, enumProgrammingLanguage.clVisualJSharp
            Dim FCM = ml_pit.FileCodeModel()
            If FCM Is Nothing Then
              clsMessage.ShowMessage ( _
                String.Format ( MLString.ml_string ( 1044, "Can't access code model for {0}. Sometimes this means that the Build Action for the project item is not set to Compile." ), _
                  MLProject.MlStringModuleName), MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1 )
            Else
              ' In C# the class must sit inside the MultiLang namespace. The edit point starts at
              ' the end of that namespace element and moves one character left, so the text lands
              ' before its closing brace.
              Dim LogicalPoint As EditPoint = RecursiveFindCodeElement("MultiLang", vsCMElement.vsCMElementNamespace, FCM.CodeElements, enumShared.IsNotShared, enumScanClasses.Yes, False, 0).EndPoint.CreateEditPoint()
              LogicalPoint.CharLeft ( 1 )
              ' With named resources the constructor takes a resource name and looks it up through
              ' RootNamespace.Properties.Resources.ResourceManager. Otherwise it takes an ID and a
              ' default text and goes through ml.ml_string.
              If MLProject.SourceCodeSupport = enumSourceCodeSupport.NamedResources Then
                Dim TextToInsert As New StringBuilder
                TextToInsert.AppendLine()
                TextToInsert.AppendLine ( "  internal class " & NewName & " : " & BaseName )
                TextToInsert.AppendLine ( "  {" )
                TextToInsert.AppendLine ( "    public " & NewName & "( string ResourceName )" )
                TextToInsert.AppendLine ( "      : base ( " & MLProject.RootNamespace & ".Properties.Resources.ResourceManager.GetString(ResourceName) )" )
                TextToInsert.AppendLine ( "    {" )
                TextToInsert.AppendLine ( "    }" )
                TextToInsert.AppendLine ( "  }" )
                tw.Insert ( LogicalPoint, TextToInsert.ToString )
              Else
                Dim TextToInsert As New StringBuilder
                TextToInsert.AppendLine()
                TextToInsert.AppendLine ( "  internal class " & NewName & " : " & BaseName )
                TextToInsert.AppendLine ( "  {" )
                TextToInsert.AppendLine ( "    public " & NewName & "( int StringID, string Text )" )
                TextToInsert.AppendLine ( "      : base ( ml.ml_string ( StringID, Text ) )" )
                TextToInsert.AppendLine ( "    {" )
                TextToInsert.AppendLine ( "    }" )
                TextToInsert.AppendLine ( "  }" )
                tw.Insert ( LogicalPoint, TextToInsert.ToString )
              End If
            End If
          Case enumProgrammingLanguage.clVisualBasic
            ' In Visual Basic the class is appended at the very end of the module's document
            ' rather than inside a namespace.
            Dim LogicalPoint As EditPoint = tw.TextDoc.EndPoint.CreateEditPoint()
            If MLProject.SourceCodeSupport = enumSourceCodeSupport.NamedResources Then
              Dim TextToInsert As New StringBuilder
              TextToInsert.AppendLine()
              TextToInsert.AppendLine ( "Friend Class " & NewName )
              TextToInsert.AppendLine ( "  Inherits " & BaseName )
              TextToInsert.AppendLine ( "  Sub New ( ByVal ResourceName As String )" )
              TextToInsert.AppendLine ( "    MyBase.New ( My.Resources.ResourceManager.GetString(ResourceName) )" )
              TextToInsert.AppendLine ( "  End Sub" )
              TextToInsert.AppendLine ( "End Class" )
              tw.Insert ( LogicalPoint, TextToInsert.ToString )
            Else
              Dim TextToInsert As New StringBuilder
              TextToInsert.AppendLine()
              TextToInsert.AppendLine ( "Friend Class " & NewName )
              TextToInsert.AppendLine ( "  Inherits " & BaseName )
              TextToInsert.AppendLine ( "  Sub New ( ByVal StringID As Integer, ByVal text As String )" )
              TextToInsert.AppendLine ( "    MyBase.New ( ml_string ( StringID, text ) )" )
              TextToInsert.AppendLine ( "  End Sub" )
              TextToInsert.AppendLine ( "End Class" )
              tw.Insert ( LogicalPoint, TextToInsert.ToString )
            End If
        End Select
        tw.SaveConditional()
      End Using
      ' This information message is shown after the view is saved and disposed. It names both the
      ' module and the new class.
      clsMessage.ShowMessage ( _
                                String.Format ( MLString.ml_string ( 1390, "Attribute class {1} added to the file {0}. Please check that this code compiles correctly." ), _
                                                 MLProject.MlStringModuleName, NewName ), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1 )
    Else
      clsMessage.ShowMessage ( _
        String.Format ( MLString.ml_string ( 1389, "Failed to find project item {0} in order to add the attribute class {1}" ), _
      MLProject.MlStringModuleName, NewName ), MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1 )
    End If
  End Sub

  ''' <summary>
  ''' Finds rows whose current original text differs from the original-language text in the store,
  ''' and records each change. Depending on how many rows share a string ID and which of them show
  ''' the new text, the ID is either reused or cloned before the old translations are marked out of
  ''' date. Any exception ends the whole check through ShowErrorAndCleanUp.
  ''' </summary>
  Private Sub CheckForModifiedTexts ( ByVal MLProject As clsProject )
    Try
      Log ( "CheckForModifiedTexts" )
      Dim TransStore As ITranslationStore = MLProject.TranslationStore
      Dim FilteredNodes As New List ( Of clsLanguageGridRow )
      Dim OriginalIetfTag = MLProject.OriginalIetfTag
      ' Enabled rows from all three global grids are merged into one list. Rows with ID -1 are
      ' passed over below.
      GetEnabledNodesForTranslationStore ( TransStore, tgvControlsGlobal.Nodes, FilteredNodes )
      GetEnabledNodesForTranslationStore ( TransStore, tgvSourceGlobal.Nodes, FilteredNodes )
      GetEnabledNodesForTranslationStore ( TransStore, tgvResourcesGlobal.Nodes, FilteredNodes )
      With TransStore
        For Each FN In FilteredNodes
          If FN.StringId <> -1 Then
            ' When the form or control currently displays a language other than the original, the
            ' row's OriginalText holds that language's text. Comparing it would record a false
            ' change, so such rows are skipped.
            Dim SkipBecauseEarlierLanguageChange As Boolean = False
            Dim Foc As clsFormOrControl = Nothing
            If FN.File IsNot Nothing Then
              Foc = FN.File.ParentFOC
              If Foc IsNot Nothing Then
                Dim lang As MyCultureInfo = Foc.CurrentLanguage
                If lang IsNot Nothing Then
                  If lang.IetfTag <> MLProject.OriginalIetfTag Then
                    SkipBecauseEarlierLanguageChange = True
                  End If
                End If
              End If
            End If
            If Not SkipBecauseEarlierLanguageChange Then
              Dim Trans As ITranslation = .TranslationForIDAndLang ( FN.StringId, OriginalIetfTag )
              ' There is no original-language entry yet, so the current text becomes the original,
              ' and nothing is marked out of date.
              If Trans Is Nothing Then
                MLProject.StoreText(FN.StringId, MLProject.OriginalLanguage, FN.OriginalText, ITranslation.enumTranslationStatus.tsOriginalText)
                MLProject.CheckPreviousTextComment(FN.StringId)
              ElseIf Trans.Text IsNot Nothing AndAlso FN.OriginalText IsNot Nothing Then
                If FN.OriginalText <> Trans.Text Then
                  Dim StringID As Integer = FN.StringId
                  Dim NodesForStringID As List(Of clsLanguageGridRow) = Nothing
                  ' GetNodesForStringId fills in every row sharing this ID; its count decides
                  ' whether the ID may be reused.
                  GetNodesForStringId(TransStore, FN.StringId, NodesForStringID)
                  Log("Original text has changed for StringID {0}", FN.StringId)
                  Log("Original text: {0}, New text: {1}", Trans.Text, FN.OriginalText)
                  Log ( "StringID is used {0} times", NodesForStringID.Count )
                  ' These branches only choose what to log for each kind of row and change no
                  ' state.
                  If IsControls(FN.NodeType) Then
                    Dim NodeAsXaml = TryCast ( FN, clsXamlNode )
                    If NodeAsXaml IsNot Nothing Then
                      Log ( "XAML: File {0} for Control {1} Property {2}", FN.ComponentName, NodeAsXaml.ControlName, NodeAsXaml.SimpleName )
                      Log ( "XPath: {0}", NodeAsXaml.XPath )
                    Else
                      Log ( "Windows Forms: File {0} for Property {1}", FN.ComponentName, FN.FullName )
                    End If
                  ElseIf IsAsp ( FN.NodeType ) Then
                    Dim HtmlInfo = TryCast ( FN.AssociatedObject, HtmlStringInfo )
                    If HtmlInfo IsNot Nothing Then
                      If IsNamedResource ( FN.NodeType ) Then
                        Log ( "ASP: Resource {0} used in file {1} for Property {2}", HtmlInfo.ResourceName, FN.ComponentName, FN.FullName )
                      Else
                        Log ( "ASP: Original text in file {0} for Property {1} with resource {2}", FN.ComponentName, FN.FullName, HtmlInfo.ResourceName )
                      End If
                    End If
                  ElseIf IsSourceCode ( FN.NodeType ) Then
                    Dim NodeAsSource = TryCast ( FN, clsSourceNode )
                    If NodeAsSource IsNot Nothing Then
                      If IsNamedResource ( FN.NodeType ) Then
                        Log ( "Source code: Resource {0} used in file {1}, Line {2}", NodeAsSource.FullName, FN.ComponentName, NodeAsSource.LineNumber )
                      Else
                        Log ( "Source code: Original text in file {0}, Line {1}", FN.ComponentName, NodeAsSource.LineNumber )
                      End If
                    Else
                      Dim SrcInfo = DirectCast ( FN.AssociatedObject, SourceNodeInfo )
                      If SrcInfo IsNot Nothing Then
                        If IsNamedResource ( FN.NodeType ) Then
                          Log ( "Source code: Resource {0} used in file {1}, Line {2}", FN.FullName, FN.ComponentName, SrcInfo.LineNumber )
                        Else
                          Log ( "Source code: Original text in file {0}, Line {1}", FN.ComponentName, SrcInfo.LineNumber )
                        End If
                      End If
                    End If
                  ElseIf IsAdditionalResources ( FN.NodeType ) Then
                    Log ( "Resource file {0}, resource name {1}", FN.ComponentName, FN.FullName )
                  ElseIf IsAspScript ( FN.NodeType ) Then
                    Dim NodeAsSource = TryCast ( FN, clsSourceNode )
                    If NodeAsSource IsNot Nothing Then
                      Log ( "ASP Script: File {0}, Line {1}", FN.ComponentName, NodeAsSource.LineNumber )
                    End If
                  ElseIf IsRazor ( FN.NodeType ) Then
                    If IsNamedResource ( FN.NodeType ) Then
                      Log ( "Razor: Resource {0} used in razor code: File {1}", FN.FullName, FN.ComponentName )
                    Else
                      Log ( "Razor: Original text in file {0}", FN.ComponentName )
                    End If
                  End If
                  ' The ID is reused when only one row uses it or when every user shows the new
                  ' text; otherwise it is cloned. For example, if ID 42 has 3 rows and 2 of them
                  ' show "Save file" while 1 shows "Save", 42 is cloned. The 2 matching rows are
                  ' rewritten to the clone, and 42 keeps the old text for the third row.
                  If NodesForStringID.Count = 1 Then
                    StringID = FN.StringId
                    Log("Simple case - Used once only")
                  Else
                    Dim NodesWhichMatch As New List(Of clsLanguageGridRow)
                    For Each Node In NodesForStringID
                      If Node.OriginalText = FN.OriginalText Then
                        NodesWhichMatch.Add(Node)
                      End If
                    Next
                    If NodesWhichMatch.Count = NodesForStringID.Count Then
                      StringID = FN.StringId
                      Log("All affected nodes have same new string")
                    Else
                      Log ( "{0} of {1} occurrences have the new string", NodesWhichMatch.Count, NodesForStringID.Count )
                      StringID = FN.MLProject.CloneStringId(FN.StringId)
                      Log("StringID {0} cloned as StringID {1}", FN.StringId, StringID)
                      ' The updaters for source, Razor and ASP script get both the matching rows
                      ' and the full list for the old ID; the updaters for properties and
                      ' resources get only the matching rows.
                      UpdateStringIdsInSourceCodeForNodes ( NodesWhichMatch, StringID, Nothing, NodesForStringID )
                      UpdateStringIdsInRazorForNodes ( NodesWhichMatch, StringID, Nothing, NodesForStringID )
                      UpdateStringIdsInAspScriptForNodes ( NodesWhichMatch, StringID, Nothing, NodesForStringID )
                      UpdateStringIdsInPropertiesForNodes ( NodesWhichMatch, StringID )
                      UpdateStringIdsInResourcesForNodes ( NodesWhichMatch, StringID )
                    End If
                  End If
                  ' The out-of-date marking and the previous-text note apply to the chosen ID,
                  ' which is the clone after a split. Trans.Text is the old original text.
                  SetOutOfDate(TransStore, StringID, Trans.Text)
                  Dim Status As ITranslationStore.AddTranslationStatus
                  Dim OldStatus As ITranslation.enumTranslationStatus
                  Dim OldText As String = Nothing
                  ' The row's current text is stored as the original text for the chosen ID. A
                  ' later row with the same ID and the same text can then compare equal and take
                  ' the Else branch.
                  TransStore.AddTranslation(StringID, OriginalIetfTag, FN.OriginalText, ITranslation.enumTranslationStatus.tsOriginalText, OldText, Status, OldStatus)
                  FN.MLProject.Dirty = True
                  FN.MLProject.OriginalLanguage.Dirty = True
                  ' Controls and ASP rows belong to a form or control, whose original language is
                  ' flagged dirty. The form or control is looked up by component name when the
                  ' row's file gave none.
                  If IsControls(FN.NodeType) OrElse IsAsp ( FN.NodeType ) Then
                    If Foc Is Nothing Then
                      Foc = FN.MLProject.FormsAndControls.FindByInternalName(FN.ComponentName)
                    End If
                    If Foc IsNot Nothing Then
                      Foc.SetDirtyLanguage(OriginalIetfTag)
                    End If
                  End If
                Else
                  ' The text is unchanged, so only the previous-text comment is checked.
                  MLProject.CheckPreviousTextComment(FN.StringId)
                End If
              End If
            End If
          End If
        Next
      End With
    Catch ex As Exception
      ShowErrorAndCleanUp ( ex, "Unhandled error in CheckForModifiedTexts", True )
    End Try
  End Sub

  ''' <summary>
  ''' Marks every translation of the ID as out of date and records the old original text in the ID's
  ''' comment. Only one previous-text note is kept. For example, the comment "Button caption" + CRLF
  ''' + "Previous text: Open", given the old text "Save", becomes "Button caption" + CRLF +
  ''' "Previous text: Save".
  ''' </summary>
  Private Sub SetOutOfDate(ByVal TransStore As ITranslationStore, ByVal StringId As Integer, ByVal OriginalText As String)
    With TransStore
      Log ( "Setting status us out of date for StringID {0}", StringId )
      For Each Trans In .TranslationsForID(StringId)
        .SetTranslationStatus(Trans, ITranslation.enumTranslationStatus.tsOutOfDate)
      Next
      Dim StringIDObj As IStringID = .GetStringID(StringId)
      Dim Comment As String = StringIDObj.Comment
      ' Everything from the first "Previous text:" to the end is dropped, including any text
      ' written after an older note.
      Dim PreviousTextIndex As Integer = Comment.IndexOf("Previous text:")
      If PreviousTextIndex <> -1 Then
        Comment = Comment.Substring(0, PreviousTextIndex).TrimEnd
      End If
      ' A line break separates the notes only when some comment text remains; an empty comment
      ' becomes just "Previous text: " plus the text.
      If Comment.Length > 0 Then
        Comment &= vbCrLf
      End If
      Comment &= "Previous text: " & OriginalText
      .SetComment(StringIDObj, Comment)
    End With
  End Sub

  ''' <summary>
  ''' Gathers every sited row that uses StringId in all active projects sharing TransStore. It then
  ''' has the source and ASP files holding those rows checked for line numbers, and rebuilds the
  ''' list if any check returns True. OriginalNode is passed ByRef only to the source-code check.
  ''' </summary>
  Friend Sub GetNodesForStringIdWithLineCheck(ByVal TransStore As ITranslationStore, ByVal StringId As Integer, ByRef OriginalNode As clsLanguageGridRow, ByRef NodesForStringID As List(Of clsLanguageGridRow))
    Dim AllNodes As New List(Of clsLanguageGridRow)
    ' Only projects whose store is this same object, compared by reference, contribute rows,
    ' because each ID belongs to its own store.
    For Each Item In ActiveProjects
      If Item.TranslationStore Is TransStore Then
        AllNodes.AddRange ( Item.StringIDIndex ( StringId ) )
      End If
    Next
    NodesForStringID = New List(Of clsLanguageGridRow)
    For Each Node In AllNodes
      ' Rows are kept only if their type is an optional-enabled translation and they are sited.
      If IsOptionalEnabledTranslation(Node.NodeType) AndAlso Node.IsSited Then
        NodesForStringID.Add(Node)
      End If
    Next
    Dim LineNumberChanged As Boolean = False

    ' A set holds each project with source-code rows only once.
    Dim SourceCodeProjects As New [Set] ( Of clsProject )
    For Each Node In NodesForStringID
      If IsSourceCode ( Node.NodeType ) Then
         SourceCodeProjects.Add ( Node.MLProject )
      End If
    Next
    For Each SCProject In SourceCodeProjects
      ' OrderedSet gives each file once, in first-seen order, so a file with several rows for this
      ' ID is opened only one time.
      Dim AffectedFiles As New OrderedSet ( Of String )
      For Each Node In NodesForStringID
        If IsSourceCode ( Node.NodeType ) AndAlso Node.MLProject Is SCProject Then
          AffectedFiles.Add ( Node.ComponentName )
        End If
      Next
      For Each ComponentName In AffectedFiles
        Dim cf = SCProject.FormsAndControls.Files.FindByInternalName(ComponentName)
        If cf IsNot Nothing Then
          Dim pit As ProjectItem = cf.Pit
          CheckOutProjectItem(pit)
          Using tw As New TextViewWrapper(pit, False)
            ' LineNumberCorrectMultiple gets all rows for the ID plus OriginalNode and works on
            ' this one file through the text view.
            Dim LineNumberCorrect As Boolean = LineNumberCorrectMultiple(NodesForStringID, SCProject, cf.InternalName, tw, cf, False, OriginalNode)
            ' If(a, True, b) acts as a OrElse b: the flag turns True once any check returns True
            ' and then stays True.
            LineNumberChanged = If ( LineNumberChanged, True, LineNumberCorrect )
          End Using
        End If
      Next
    Next

    Dim HtmlProjects As New [Set](Of clsProject)
    For Each Node In NodesForStringID
      If IsAsp(Node.NodeType) Then
        HtmlProjects.Add(Node.MLProject)
      End If
    Next
    For Each WebProject In HtmlProjects
      ' ASP rows are checked only in projects flagged as web projects; in other projects they get
      ' no HTML check.
      If WebProject.WebProject Then
        Dim AffectedFiles As New OrderedSet ( Of String )
        For Each Node In NodesForStringID
          If IsAsp(Node.NodeType) AndAlso Node.MLProject Is WebProject Then
            AffectedFiles.Add(Node.ComponentName)
          End If
        Next
        For Each HtmlFileName In AffectedFiles
          Dim Foc = WebProject.FormsAndControls.FindByInternalName(HtmlFileName)
          If Foc IsNot Nothing Then
            ' HTML files are reached through the form or control found by component name, using
            ' its MainPit.
            Dim pit As ProjectItem = Foc.MainPit
            CheckOutProjectItem(pit)
            Using tw As New TextViewWrapper(pit, False)
              Dim LineNumberCorrect As Boolean = LineNumberCorrectHtmlMultiple(NodesForStringID, HtmlFileName, tw, Foc, True)
              LineNumberChanged = If(LineNumberChanged, True, LineNumberCorrect)
            End Using
          End If
        Next
      End If
    Next

    ' The list is rebuilt only when a check returned True. The rebuilt list comes from
    ' GetNodesForStringId rather than from the sited filter above.
    If LineNumberChanged Then
      GetNodesForStringId(TransStore, StringId, NodesForStringID)
    End If
  End Sub

End Class
