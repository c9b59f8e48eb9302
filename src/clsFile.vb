' Wraps a project item with its name, paths, lower-case extension and programming language, all
' derived in Reinit from the item and its owning project. Files sort by internal name. Each file
' also stores alias and using lists for callers to fill. Resource changes are passed on to the
' parent form or control when one is set.
Imports System.IO

Friend Class clsFile
  Implements IComparable

  Private mPit As EnvDTE.ProjectItem
  Private mInternalName As String

  Private mRelativePath As String

  Private mDotExtension As String
  Private mFullPath As String
  Private mProgLang As enumProgrammingLanguage
  Private mMLProject As clsProject

  Private mAliasMap As Dictionary(Of String, String) = Nothing
  Private mUsingList As List(Of String) = Nothing

  Public Property FullClassName As String = Nothing
  Public Property LocalizerRelativeNamespace As String = Nothing
  Public Property RazorLocalizer As String = Nothing
  Public Property ParentFOC As clsFormOrControl = Nothing

  Public Sub New(ByVal Project As clsProject, ByVal Pit As EnvDTE.ProjectItem)
    mMLProject = Project
    mPit = Pit
    Reinit()
  End Sub

#Region "  Properties  "
  Public ReadOnly Property Pit() As EnvDTE.ProjectItem
    Get
      Return mPit
    End Get
  End Property

  Public Property InternalName() As String
    Get
      Return mInternalName
    End Get
    Set(ByVal value As String)
      mInternalName = value
    End Set
  End Property

  Public ReadOnly Property RelativePath As String
    Get
      Return mRelativePath
    End Get
  End Property

  Public ReadOnly Property FullPath As String
    Get
      Return mFullPath
    End Get
  End Property

  Public ReadOnly Property DotExtension As String
    Get
      Return mDotExtension
    End Get
  End Property

  ''' <summary>
  ''' True only for the VB, C#, C and C++ source and header extensions; Razor and resource files are
  ''' not code files here.
  ''' </summary>
  Public ReadOnly Property CodeFile As Boolean
    Get
      If String.Compare(mDotExtension, ".vb", True) = 0 OrElse _
         String.Compare(mDotExtension, ".cs", True) = 0 OrElse _
         String.Compare(mDotExtension, ".c", True) = 0 OrElse _
         String.Compare(mDotExtension, ".cpp", True) = 0 OrElse _
         String.Compare(mDotExtension, ".h", True) = 0 OrElse _
         String.Compare(mDotExtension, ".hpp", True) = 0 Then
        Return True
      Else
        Return False
      End If
    End Get
  End Property

  Public ReadOnly Property RazorFile As Boolean
    Get
      ' Depends on the language chosen in Reinit, so a .cshtml or .vbhtml file counts even when
      ' the project language differs.
      Select Case mProgLang
        Case enumProgrammingLanguage.clVbHtml, enumProgrammingLanguage.clCsHtml
          Return True
        Case Else
          Return False
      End Select
    End Get
  End Property

  Public ReadOnly Property MLProject() As clsProject
    Get
      Return mMLProject
    End Get
  End Property

  Public ReadOnly Property ProgLang() As enumProgrammingLanguage
    Get
      Return mProgLang
    End Get
  End Property

  Public Property AliasMap() As Dictionary(Of String, String)
    Get
      Return mAliasMap
    End Get
    Set(ByVal value As Dictionary(Of String, String))
      mAliasMap = value
    End Set
  End Property

  Public Property UsingList As List(Of String)
    Get
      Return mUsingList
    End Get
    Set(value As List(Of String))
      mUsingList = value
    End Set
  End Property
#End Region

  Public Function FileExists() As Boolean
    Try
      ' Reads the item's FullPath property afresh instead of the cached path; any failure, such as
      ' a missing property, reports the file as absent.
      Return File.Exists(CStr(mPit.Properties.Item("FullPath").Value))
    Catch ex As Exception
      Return False
    End Try
  End Function


  ''' <summary>
  ''' Recomputes every derived field from the current state of the project item; the constructor
  ''' calls it, and it can be called again to refresh them.
  ''' </summary>
  Public Sub Reinit()

    mInternalName = mPit.Name
    Log("File: {0}", mInternalName)

    Try
      ' When the item reports no file names, the internal name is used as the path, and the
      ' relative path and extension are then derived from it.
      mFullPath = mPit.FileNames(0)
    Catch ex As Exception
      mFullPath = mInternalName
    End Try

    mRelativePath = mMLProject.GetRelativePath(mFullPath)

    mDotExtension = System.IO.Path.GetExtension(mFullPath).ToLower()
    mProgLang = mMLProject.ProgrammingLanguage

    ' The extension overrides the project language: "Main.CPP" becomes ".cpp" and clCpp even in a
    ' C# project, while ".resx" keeps the project's language.
    Select Case mDotExtension
      Case ".vb" : mProgLang = enumProgrammingLanguage.clVisualBasic
      Case ".cs" : mProgLang = enumProgrammingLanguage.clCSharp
      Case ".cpp", ".c", ".hpp", ".h" : mProgLang = enumProgrammingLanguage.clCpp
      Case ".vbhtml" : mProgLang = enumProgrammingLanguage.clVbHtml
      Case ".cshtml" : mProgLang = enumProgrammingLanguage.clCsHtml
      Case Else
    End Select

  End Sub

  Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
    ' Throws InvalidCastException for anything but a clsFile; ordering uses String.CompareTo,
    ' which is culture-sensitive and case-aware.
    Dim other = DirectCast(obj, clsFile)
    Return mInternalName.CompareTo(other.mInternalName)
  End Function

  ''' <summary>
  ''' A resource of this file got StringId: the form or control the file belongs to marks the
  ''' languages that have a text for it dirty.
  ''' </summary>
  Public Sub SetFileDirty(StringId As Integer)
    If ParentFOC IsNot Nothing Then
      ParentFOC.SetItemDirty(StringId)
    End If
  End Sub

End Class
