' Captures a project, a missing component and, optionally, a missing control, together with the
' names that already exist. The project name is copied at construction, so later changes to the
' project's name do not show in ProjectName; MLProject must not be Nothing.
Option Strict On

''' <summary>
''' Data class used to store information about
''' a control or form in the wizard's MissingControlPage
''' </summary>
Friend Class clsProjectAndComponent
  Private mMlProject As clsProject
  Private mProjectName As String
  Private mMissingComponent As String
  Private mExistingItems As ICollection(Of String)
  Private mMissingControl As String

  Public Sub New(ByVal MLProject As clsProject, ByVal Component As String, ByVal ExistingComponents As ICollection(Of String))
    mMlProject = MLProject
    mProjectName = mMlProject.ProjectName
    mMissingComponent = Component
    ' The collection reference is kept as passed, so later changes to that collection are visible
    ' through ExistingItems.
    mExistingItems = ExistingComponents
    ' Only a component is missing here, so ControlName returns Nothing.
    mMissingControl = Nothing
  End Sub

  Public Sub New(ByVal MLProject As clsProject, ByVal Component As String, Control As String, ByVal ExistingComponents As ICollection(Of String))
    mMlProject = MLProject
    mProjectName = mMlProject.ProjectName
    mMissingComponent = Component
    mExistingItems = ExistingComponents
    mMissingControl = Control
  End Sub

  Public ReadOnly Property Project() As clsProject
    Get
      Return mMlProject
    End Get
  End Property

  Public ReadOnly Property ProjectName() As String
    Get
      Return mProjectName
    End Get
  End Property

  Public ReadOnly Property ComponentName() As String
    Get
      Return mMissingComponent
    End Get
  End Property

  Public ReadOnly Property ControlName() As String
    Get
      Return mMissingControl
    End Get
  End Property

  Public ReadOnly Property ExistingItems() As ICollection(Of String)
    Get
      Return mExistingItems
    End Get
  End Property
End Class
