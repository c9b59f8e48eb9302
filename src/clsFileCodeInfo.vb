' Builds a per-file map of the code elements in a Visual Studio project from the EnvDTE code
' model, so that a source line can be tied to its enclosing element and class.
' InitFromFileCodeModel walks one project item's FileCodeModel and fills Classes, Functions and
' Blocked. The shared InitFromProjectCodeModel walks the whole project instead and returns one
' instance per lower-cased file path, filling only Functions and Blocked. GetFunctionInfo and
' GetFunction search Functions, which is keyed by each element's first line, while GetClass
' searches Classes. Each ClassInfo can open the .resx resource set that matches its class on
' demand, and Dispose releases those sets.
Option Explicit On
Option Infer On

Imports EnvDTE
Imports Wintellect.PowerCollections

Friend Class clsFileCodeInfo
    Implements IDisposable

    ''' <summary>
    ''' Holds a name plus the first and last line an element spans; -1 in a line field means unset.
    ''' The objects in Blocked are the same objects stored in Functions, and because Equals isn't
    ''' overridden, Set membership compares them by reference.
    ''' </summary>
    Friend Class NameAndLines
        Public Name As String = String.Empty
        Public FirstLine As Integer = -1
        Public LastLine As Integer = -1
    End Class

    Friend Class FunctionInfo
        Inherits NameAndLines

        ''' <summary>
        ''' Holds the enclosing class found by RecursiveScanFileCodeModel. It stays Nothing for
        ''' top-level elements and for everything recorded by RecursiveFindFunctions. For a class
        ''' element it is the outer class, not the class itself.
        ''' </summary>
        Public Parent As ClassInfo = Nothing
    End Class

    Friend Class ClassInfo
        Inherits NameAndLines
        Implements IDisposable

        ''' <summary>
        ''' Holds the full name with any generic part cut off; OpenResourceSet turns it into the
        ''' .resx path.
        ''' </summary>
        Public FullName As String = String.Empty
        ''' <summary>
        ''' Holds the names of fields typed IStringLocalizer&lt;...&gt;, collected while scanning
        ''' the class's members.
        ''' </summary>
        Private _Localizers As New List(Of String)
        Private _IsController As Boolean = False

        Public ReadOnly Property Localizers() As List(Of String)
            Get
                Return _Localizers
            End Get
        End Property

        Public Property IsController() As Boolean
            Get
                Return _IsController
            End Get
            Set(ByVal value As Boolean)
                _IsController = value
            End Set
        End Property

        Private mResSet As System.Resources.ResourceSet = Nothing
        ''' <summary>
        ''' Stays True after a missing or unreadable .resx, so CheckOpenResourceSet doesn't retry;
        ''' only CloseResourceSet clears it.
        ''' </summary>
        Private mResSetChecked As Boolean = False

        Public Sub Dispose() Implements IDisposable.Dispose
            CloseResourceSet()
        End Sub

        ''' <summary>
        ''' Opens the set at most once until CloseResourceSet or Dispose resets the flag; call
        ''' OpenResourceSet directly to force a reload.
        ''' </summary>
        Public Sub CheckOpenResourceSet(ByVal MLProject As clsProject)
            If mResSetChecked Then Return
            OpenResourceSet(MLProject)
        End Sub

        Public Sub OpenResourceSet(ByVal MLProject As clsProject)
            CloseResourceSet()
            ' The flag is set before any lookup, so a failed lookup also counts as checked.
            mResSetChecked = True

            Dim ResourcesDir As String = IO.Path.Combine(MLProject.BaseDirectory, MLProject.AspNetCoreResourceDirectory)

            ' With RootNamespace MyApp and FullName MyApp.Controllers.HomeController, the
            ' case-insensitive prefix match leaves Controllers.HomeController; a FullName outside
            ' the root namespace is used whole.
            Dim RootPrefix As String = MLProject.RootNamespace & "."
            Dim Fn As String = FullName
            If Fn.StartsWith(RootPrefix, True, Globalization.CultureInfo.InvariantCulture) Then
                Fn = Fn.Substring(RootPrefix.Length)
            End If

            ' paths should use backslash...
            Dim ResxFn1 = IO.Path.Combine(ResourcesDir, Fn) & ".resx"

            ' ... but we've seen some pesky namespaces with dots used for directory separators
            Dim ResxFn2 = IO.Path.Combine(ResourcesDir, Fn.Replace("."c, "\"c)) & ".resx"

            ' For that example the first candidate is <resource
            ' dir>\Controllers.HomeController.resx and the second is <resource
            ' dir>\Controllers\HomeController.resx. The dotted form wins when both exist, and when
            ' neither exists no set is opened.
            Dim ResxFn As String = Nothing
            If IO.File.Exists(ResxFn1) Then
                ResxFn = ResxFn1
            ElseIf IO.File.Exists(ResxFn2) Then
                ResxFn = ResxFn2
            Else
                ResxFn = Nothing
            End If
            If HasContent(ResxFn) Then
                Using Reader As New System.Resources.ResXResourceReader(ResxFn, MLProject.TypeResolver)
                    If Reader IsNot Nothing Then
                        ' BasePath lets ResXFileRef entries with relative paths resolve against
                        ' the folder of the .resx file.
                        Reader.BasePath = IO.Path.GetDirectoryName(ResxFn)
                        Try
                            ' ResourceSet reads every entry from the reader in its constructor, so
                            ' the set stays usable after the Using block disposes the reader.
                            mResSet = New System.Resources.ResourceSet(Reader)
                            Log("Resx file opened: {0}", ResxFn)
                            Return
                        Catch ex As Exception
                            ' Failures are logged, not thrown; the class simply has no resources
                            ' until the set is reopened.
                            mResSet = Nothing
                            Log("Exception reading resx file: {0}", ResxFn)
                            Log(ex.GetType().ToString())
                            Log(ex.Message)
                            Log(ex.StackTrace)
                        End Try
                    Else
                        Log("Failed to open resx file: {0}", ResxFn)
                    End If
                End Using
            End If
        End Sub

        Public Sub CloseResourceSet()
            If mResSet IsNot Nothing Then
                mResSet.Dispose()
                mResSet = Nothing
            End If
            ' Clearing the flag lets the next CheckOpenResourceSet try again, which picks up a
            ' .resx that has changed or newly appeared.
            mResSetChecked = False
        End Sub

        ''' <summary>
        ''' Returns Nothing when no set is open or the name is absent. It also returns Nothing when
        ''' the entry holds a non-string value, which ResourceSet.GetString reports with
        ''' InvalidOperationException.
        ''' </summary>
        Public Function GetStringFromResourceSet(ByVal ResourceName As String) As String
            If mResSet IsNot Nothing Then
                Try
                    Return mResSet.GetString(ResourceName)
                Catch ex As InvalidOperationException
                    Log("Resource {0} is not a string", ResourceName)
                    Return Nothing
                End Try
            Else
                Return Nothing
            End If
        End Function

    End Class

    ''' <summary>
    ''' Holds elements named InitializeComponent or ml_UpdateControls, compared case-insensitively.
    ''' </summary>
    Public Blocked As New [Set](Of NameAndLines)
    ''' <summary>
    ''' Keyed by first line, and only the first element seen at a given line is kept.
    ''' GetFunctionInfo relies on PowerCollections' OrderedDictionary keeping the keys in ascending
    ''' order.
    ''' </summary>
    Public Functions As New OrderedDictionary(Of Integer, FunctionInfo)
    ''' <summary>
    ''' Kept in scan order, so an outer class comes before the classes nested in it.
    ''' </summary>
    Public Classes As New List(Of ClassInfo)

    ''' <summary>
    ''' Holds the index found by the last GetFunctionInfo call and serves as a starting hint for the
    ''' next call. Because it is Shared, all instances use the same value, so it is checked against
    ''' the current Functions before use.
    ''' </summary>
    Private Shared LastFuncIndex As Integer = -1

    ''' <summary>
    ''' Disposes every ClassInfo so their resource sets close, then empties all three collections.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dim CI As ClassInfo
        For Each CI In Classes
            CI.Dispose()
        Next
        Blocked.Clear()
        Functions.Clear()
        Classes.Clear()
    End Sub

    Public Sub InitFromFileCodeModel(ByVal MLProject As clsProject, ByVal Pit As EnvDTE.ProjectItem)
        If Not SupportsFileCodeModel(Pit) Then Return

        Dim FCM As FileCodeModel = Nothing
        ' Reading FileCodeModel can throw for items without a usable code model; such items are
        ' skipped without logging.
        Try
            FCM = Pit.FileCodeModel
        Catch ex As Exception
            FCM = Nothing
        End Try

        If FCM Is Nothing Then Return

        Dim Elements As CodeElements = Nothing
        Try
            Elements = FCM.CodeElements
        Catch ex As Exception
            Elements = Nothing
            Log("Exception fetching CodeElements from {0}", Pit.Name)
            Log(ex.GetType().ToString())
            Log(ex.Message)
            Log(ex.StackTrace)
        End Try

        RecursiveScanFileCodeModel(MLProject, Elements, Nothing)
    End Sub

    ''' <summary>
    ''' Walks the elements depth first and passes down the innermost class, so members learn their
    ''' parent. Elements at Depth 20 are still recorded, but their children are not scanned.
    ''' </summary>
    Private Sub RecursiveScanFileCodeModel(ByVal MLProject As clsProject, ByVal Elements As CodeElements, ByVal CurrentClass As ClassInfo, Optional ByVal Depth As Integer = 0)
        If CodeElementsCount(Elements) <= 0 Then Return

        ' Some CodeElements collections report a count but fail to enumerate; the trial
        ' GetEnumerator call returns early rather than letting For Each throw.
        Dim CheckEnumerable As Boolean = False
        Try
            Elements.GetEnumerator()
            CheckEnumerable = True
        Catch ex As Exception
        End Try
        If Not CheckEnumerable Then Return

        Dim CE As CodeElement
        For Each CE In Elements
            Dim UseClass As ClassInfo = CurrentClass
            ' Records only namespaces and elements located in the project's own source. The
            ' children of other elements are still walked further down.
            If CE.Kind = vsCMElement.vsCMElementNamespace OrElse CE.InfoLocation = vsCMInfoLocation.vsCMInfoLocationProject Then
                If CE.Kind = vsCMElement.vsCMElementClass AndAlso CE.StartPoint IsNot Nothing AndAlso CE.EndPoint IsNot Nothing Then
                    Dim Fn As String = CE.FullName
                    ' Cuts the full name at the first character listed in
                    ' CharactersInGenericClassName, so a generic class maps to a single .resx
                    ' name.
                    Dim Pos As Integer = Fn.IndexOfAny(CharactersInGenericClassName)
                    If Pos >= 0 Then
                        Fn = Fn.Substring(0, Pos)
                    End If

                    UseClass = New ClassInfo() With {.Name = CE.Name, .FullName = Fn, .FirstLine = CE.StartPoint.Line, .LastLine = CE.EndPoint.Line}
                    Classes.Add(UseClass)
                    Dim CCls As CodeClass = TryCast(CE, CodeClass)
                    If CCls IsNot Nothing Then
                        UseClass.IsController = CCls.IsDerivedFrom("Microsoft.AspNetCore.Mvc.Controller")
                    End If
                End If

                ' A field counts as a localizer only when its type's full name matches
                ' Microsoft.Extensions.Localization.IStringLocalizer<...>; its name goes to the
                ' enclosing class. Errors while reading the type are ignored.
                If CE.Kind = vsCMElement.vsCMElementVariable AndAlso CurrentClass IsNot Nothing AndAlso TypeOf CE Is CodeVariable Then
                    Dim CV As CodeVariable = CType(CE, CodeVariable)
                    If CV.Type IsNot Nothing AndAlso CV.Name IsNot Nothing Then
                        Try
                            Dim CTR As CodeTypeRef = CV.Type
                            Dim M As System.Text.RegularExpressions.Match = New System.Text.RegularExpressions.Regex("^Microsoft\.Extensions\.Localization\.IStringLocalizer<(?<class>.*)>$").Match(CTR.AsFullName)
                            If M.Success Then
                                CurrentClass.Localizers.Add(CV.Name)
                            End If
                        Catch ex As Exception

                        End Try
                    End If
                End If

                Select Case CE.Kind
                    Case vsCMElement.vsCMElementClass, vsCMElement.vsCMElementFunction, vsCMElement.vsCMElementVariable, vsCMElement.vsCMElementProperty, vsCMElement.vsCMElementInterface, vsCMElement.vsCMElementStruct, vsCMElement.vsCMElementUnion, vsCMElement.vsCMElementTypeDef, vsCMElement.vsCMElementModule
                        If CE.StartPoint IsNot Nothing AndAlso CE.EndPoint IsNot Nothing Then
                            ' Classes, fields, properties and similar kinds are stored too, so
                            ' GetFunctionInfo reports whichever recorded element starts nearest
                            ' above a line.
                            Dim FI As FunctionInfo = New FunctionInfo() With {.Name = CE.Name, .FirstLine = CE.StartPoint.Line, .LastLine = CE.EndPoint.Line, .Parent = CurrentClass}
                            If Not Functions.ContainsKey(FI.FirstLine) Then
                                Functions.Add(FI.FirstLine, FI)
                            End If

                            '   Mark some methods as blocked
                            If CE.Kind = vsCMElement.vsCMElementFunction Then
                                If String.Compare(CE.Name, "InitializeComponent", True) = 0 OrElse String.Compare(CE.Name, "ml_UpdateControls", True) = 0 Then
                                    Blocked.Add(FI)
                                End If
                            End If
                        End If
                End Select
            End If

            If Depth >= 20 Then Continue For

            Dim Children As CodeElements = Nothing
            Try
                Children = CE.Children
            Catch ex As Exception
                Children = Nothing
                Log("Exception fetching CodeElements from {0}", CE.Name)
            End Try
            RecursiveScanFileCodeModel(MLProject, Children, UseClass, Depth + 1)
        Next
    End Sub

    ''' <summary>
    ''' Returns one clsFileCodeInfo per file, keyed by the item's first file name in lower case. If
    ''' the project's code model can't be read, the result is empty.
    ''' </summary>
    Public Shared Function InitFromProjectCodeModel(ByVal prj As Project) As Dictionary(Of String, clsFileCodeInfo)
        Dim Result As New Dictionary(Of String, clsFileCodeInfo)

        Dim Elements As EnvDTE.CodeElements = Nothing

        Try
            Elements = prj.CodeModel.CodeElements
        Catch ex As Exception
            Elements = Nothing
            Log("Exception fetching CodeElements for project {0}", prj.Name)
            Log(ex.GetType().ToString())
            Log(ex.Message)
            Log(ex.StackTrace)
        End Try

        If CodeElementsCount(Elements) > 0 Then
            RecursiveFindFunctions(Result, Elements)
        End If

        Return Result
    End Function

    ''' <summary>
    ''' Unlike RecursiveScanFileCodeModel, this skips an element that is neither a namespace nor
    ''' project-local together with its whole subtree. Prefix builds dotted names: a namespace N
    ''' that holds class K with method M records K and then K.M, because namespaces are not a
    ''' recorded kind and never extend the prefix.
    ''' </summary>
    Friend Shared Sub RecursiveFindFunctions(ByVal Dic As Dictionary(Of String, clsFileCodeInfo), ByVal Elements As EnvDTE.CodeElements, Optional ByVal Prefix As String = "", Optional ByVal Depth As Integer = 0)
        If CodeElementsCount(Elements) <= 0 Then Return

        Dim CheckEnumerable As Boolean = False
        Try
            Elements.GetEnumerator()
            CheckEnumerable = True
        Catch ex As Exception
        End Try
        If Not CheckEnumerable Then Return

        Dim Child As CodeElement
        For Each Child In Elements
            If Child.Kind <> vsCMElement.vsCMElementNamespace AndAlso Child.InfoLocation <> vsCMInfoLocation.vsCMInfoLocationProject Then
                Continue For
            End If

            Dim NewPrefix As String = Prefix

            Select Case Child.Kind
                Case vsCMElement.vsCMElementClass, vsCMElement.vsCMElementFunction, vsCMElement.vsCMElementVariable, vsCMElement.vsCMElementProperty, vsCMElement.vsCMElementInterface, vsCMElement.vsCMElementStruct, vsCMElement.vsCMElementUnion, vsCMElement.vsCMElementTypeDef, vsCMElement.vsCMElementModule
                    Dim StartPt As EnvDTE.TextPoint = Nothing
                    Dim EndPt As EnvDTE.TextPoint = Nothing

                    ' StartPoint, EndPoint and ProjectItem can throw for some elements. Any such
                    ' failure skips recording the element, but its children are still walked with
                    ' the unchanged prefix.
                    Try
                        StartPt = Child.StartPoint
                    Catch ex As Exception
                        StartPt = Nothing
                    End Try
                    Try
                        EndPt = Child.EndPoint
                    Catch ex As Exception
                        EndPt = Nothing
                    End Try
                    If StartPt IsNot Nothing AndAlso EndPt IsNot Nothing Then
                        Dim PItem As EnvDTE.ProjectItem = Nothing
                        Try
                            PItem = Child.ProjectItem
                        Catch ex As Exception
                            PItem = Nothing
                        End Try
                        If PItem IsNot Nothing Then
                            Dim FN As String = PItem.FileNames(0).ToLower()
                            Dim TheFileInfo As clsFileCodeInfo = Nothing

                            If Dic.ContainsKey(FN) Then
                                TheFileInfo = Dic(FN)
                            Else
                                TheFileInfo = New clsFileCodeInfo()
                                Dic.Add(FN, TheFileInfo)
                            End If

                            NewPrefix = NewPrefix & Child.Name
                            Dim FI As FunctionInfo = New FunctionInfo() With {.Name = NewPrefix, .FirstLine = StartPt.Line, .LastLine = EndPt.Line}
                            If Not TheFileInfo.Functions.ContainsKey(FI.FirstLine) Then
                                TheFileInfo.Functions.Add(FI.FirstLine, FI)
                            End If

                            NewPrefix = NewPrefix & "."

                            If Child.Kind = vsCMElement.vsCMElementFunction Then
                                If String.Compare(Child.Name, "InitializeComponent", True) = 0 OrElse String.Compare(Child.Name, "ml_UpdateControls", True) = 0 Then
                                    TheFileInfo.Blocked.Add(FI)
                                End If
                            End If
                        End If
                    End If
            End Select

            If Depth >= 20 Then Continue For

            Dim Children As EnvDTE.CodeElements = Nothing
            ' Only the Members of classes and namespaces are descended into; members of functions,
            ' properties and other kinds are not walked.
            Select Case Child.Kind
                Case vsCMElement.vsCMElementClass
                    If TypeOf Child Is CodeClass Then
                        Children = CType(Child, CodeClass).Members
                    ElseIf TypeOf Child Is Microsoft.VisualStudio.VCCodeModel.VCCodeClass Then
                        Children = CType(Child, Microsoft.VisualStudio.VCCodeModel.VCCodeClass).Members
                    End If
                Case vsCMElement.vsCMElementUsingStmt
                    If TypeOf Child Is CodeClass Then
                        Children = CType(Child, CodeClass).Members
                    End If
                Case vsCMElement.vsCMElementNamespace
                    If TypeOf Child Is CodeNamespace Then
                        Children = CType(Child, CodeNamespace).Members
                    ElseIf TypeOf Child Is Microsoft.VisualStudio.VCCodeModel.VCCodeNamespace Then
                        Children = CType(Child, Microsoft.VisualStudio.VCCodeModel.VCCodeNamespace).Members
                    End If
            End Select
            If CodeElementsCount(Children) > 0 Then
                RecursiveFindFunctions(Dic, Children, NewPrefix, Depth + 1)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns the innermost class whose range holds LineNumber, since a later match overrides an
    ''' earlier one and nested classes follow their outer class. The loop stops at the first class
    ''' that starts after the line, which assumes Classes is ordered by FirstLine. It never returns
    ''' Nothing: with no match it returns an empty ClassInfo whose lines are -1.
    ''' </summary>
    Public Function GetClass(ByVal LineNumber As Integer) As ClassInfo
        Dim CI As ClassInfo = Nothing

        Dim Class1 As ClassInfo
        For Each Class1 In Classes
            If Class1.FirstLine > LineNumber Then Exit For
            If Class1.LastLine >= LineNumber Then
                CI = Class1
            End If
        Next

        If CI Is Nothing Then CI = New ClassInfo()

        Return CI
    End Function


    Public Function GetFunctionInfo(ByVal LineNumber As Integer) As FunctionInfo

        Dim FuncIndex As Integer = -1, FuncCount As Integer = 0
        ' The cached index is reused only when it is in range and its key does not lie past the
        ' line; otherwise the scan restarts at 0.
        If LastFuncIndex >= 0 AndAlso LastFuncIndex < Functions.Count AndAlso Functions.Keys(LastFuncIndex) <= LineNumber Then
            FuncCount = LastFuncIndex
        End If
        While FuncCount < Functions.Count
            If Functions.Keys(FuncCount) > LineNumber Then
                Exit While
            End If
            FuncIndex = FuncCount
            FuncCount = FuncCount + 1
        End While
        LastFuncIndex = FuncIndex

        If FuncIndex < 0 Then Return Nothing

        Dim FI As FunctionInfo = Functions.Values(FuncIndex)

        Return FI
    End Function


    ''' <summary>
    ''' Copies the GetFunctionInfo result into the ByRef arguments; no match gives -1 and an empty
    ''' name.
    ''' </summary>
    Public Sub GetFunction(ByVal LineNumber As Integer, ByRef FirstLine As Integer, ByRef ElementName As String)

        Dim Tmp As FunctionInfo = GetFunctionInfo(LineNumber)
        If Tmp Is Nothing Then
            FirstLine = -1
            ElementName = ""
        Else
            FirstLine = Tmp.FirstLine
            ElementName = Tmp.Name
        End If

    End Sub

End Class
