' Represents one node of a merge tree grid: either a group header for a text, or a translation
' taken from a translation store, together with the scope it belongs to. The constructor sets the
' starting type, mitGroup or mitNoTarget, and NodeType can change it afterward. NewStringID starts
' at -1 and NewText at Nothing until they are set.
Option Strict On

Imports TreeGridViewVirtual

Friend Class clsMergeItem
  Inherits TreeGridNode

  Public Enum MergeItemType
    mitGroup
    mitTranslation
    mitToBeRemoved
    mitTarget
    mitNoTarget
  End Enum

  Private _NodeType As MergeItemType
  Private _OriginalText As String
  Private _Translation As ITranslation
  Private _TranslationStore As ITranslationStore
  Private _Scope As String
  Private _NewStringID As Integer
  Private _NewText As String
  Private _Comment As String

  Public Property NodeType() As MergeItemType
    Get
      Return _NodeType
    End Get
    Set(value As MergeItemType)
      _NodeType = value
    End Set
  End Property

  Public Property OriginalText() As String
    Get
      Return _OriginalText
    End Get
    Set(value As String)
      _OriginalText = value
    End Set
  End Property

  Public Property Translation() As ITranslation
    Get
      Return _Translation
    End Get
    Set(value As ITranslation)
      _Translation = value
    End Set
  End Property

  Public Property TranslationStore() As ITranslationStore
    Get
      Return _TranslationStore
    End Get
    Set(value As ITranslationStore)
      _TranslationStore = value
    End Set
  End Property

  Public Property Scope() As String
    Get
      Return _Scope
    End Get
    Set(value As String)
      _Scope = value
    End Set
  End Property

  Public Property NewStringID() As Integer
    Get
      Return _NewStringID
    End Get
    Set(value As Integer)
      _NewStringID = value
    End Set
  End Property

  Public Property NewText() As String
    Get
      Return _NewText
    End Get
    Set(value As String)
      _NewText = value
    End Set
  End Property

  Public Property Comment() As String
    Get
      Return _Comment
    End Get
    Set(value As String)
      _Comment = value
    End Set
  End Property

  ''' <summary>
  ''' Group node for a text, with no translation and no comment.
  ''' </summary>
  Public Sub New(ByVal Text As String, ByVal ScopeName As String, ByVal Store As ITranslationStore)
    NodeType = MergeItemType.mitGroup
    OriginalText = Text
    Translation = Nothing
    TranslationStore = Store
    Scope = ScopeName
    NewStringID = -1
    NewText = Nothing
    Comment = Nothing
  End Sub

  ''' <summary>
  ''' Translation node: the text comes from the translation and the comment from the store's entry
  ''' for the translation's ID, so Trans and Store must both be set and the store must return an
  ''' entry for that ID.
  ''' </summary>
  Public Sub New(ByVal Trans As ITranslation, ByVal ScopeName As String, ByVal Store As ITranslationStore)
    NodeType = MergeItemType.mitNoTarget
    OriginalText = Trans.Text
    Translation = Trans
    TranslationStore = Store
    Scope = ScopeName
    NewStringID = -1
    NewText = Nothing
    Comment = Store.GetStringID(Trans.ID).Comment
  End Sub
End Class
