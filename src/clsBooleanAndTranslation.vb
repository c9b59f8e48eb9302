' Pairs a selection flag, which starts False, with a translation, the store it belongs to and an
' optional projects string. Text and ID are read from the wrapped translation on every access
' rather than copied at construction.
Imports Microsoft.VisualBasic.CompilerServices


Friend Class clsBooleanAndTranslation


  '   ===========================================================================================================


  Private mSelected As Boolean = False
  Private mTranslation As ITranslation
  Private mStore As ITranslationStore
  Private mProjects As String        'optional

  Public Sub New(Trans As ITranslation,
                 ts As ITranslationStore,
                 Projects As String)

    mTranslation = Trans
    mStore = ts
    mProjects = Projects

  End Sub  'New


  '   ===========================================================================================================


  Public Property Selected As Boolean
    Get
      Return mSelected
    End Get
    Set(value As Boolean)
      mSelected = value
    End Set
  End Property


  Public ReadOnly Property Text As String
    Get
      ' Trans must not be Nothing, because the constructor does not check it and Text and ID
      ' dereference it here.
      Return mTranslation.Text
    End Get
  End Property


  Public ReadOnly Property ID As Integer
    Get
      Return mTranslation.ID
    End Get
  End Property


  Public ReadOnly Property Translation As ITranslation
    Get
      Return mTranslation
    End Get
  End Property


  Public ReadOnly Property Projects As String
    Get
      Return mProjects
    End Get
  End Property


  Public ReadOnly Property TranslationStore As ITranslationStore
    Get
      Return mStore
    End Get
  End Property

End Class 'clsBooleanAndTranslation
