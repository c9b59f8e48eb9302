' Records one regex match found in a file. It exposes the matched text and its named group
' "param", plus resource text and an existence flag that callers fill in later.
Imports System
Imports System.Text.RegularExpressions


Friend Class clsExistingLocalization
  Private mFile As clsFile
  Private mMatch As Match
  Private mParam As String
  Private mResourceText As String
  Private mResourceExists As Boolean

  Public Sub New(ByVal File As clsFile,
                 ByVal mat As Match)
    mFile = File
    mMatch = mat
    ' If the "param" group did not take part in the match, its Value is an empty string, so Param
    ' is empty rather than Nothing.
    Dim grp = mat.Groups("param")
    mParam = grp.Value
    mResourceText = ""
    mResourceExists = False
  End Sub

  Public ReadOnly Property Pit() As EnvDTE.ProjectItem
    Get
      Return mFile.Pit
    End Get
  End Property

  Public ReadOnly Property Match() As Match
    Get
      Return mMatch
    End Get
  End Property

  Public ReadOnly Property File() As String
    Get
      ' Returns the file's internal name, not its path.
      Return mFile.InternalName
    End Get
  End Property

  Public ReadOnly Property Text() As String
    Get
      Return mMatch.Value
    End Get
  End Property

  Public ReadOnly Property Param() As String
    Get
      Return mParam
    End Get
  End Property

  Public Property ResourceText() As String
    Get
      Return mResourceText
    End Get
    Set(ByVal value As String)
      mResourceText = value
    End Set
  End Property

  Public Property ResourceExists() As Boolean
    Get
      Return mResourceExists
    End Get
    Set(ByVal value As Boolean)
      mResourceExists = value
    End Set
  End Property

End Class
