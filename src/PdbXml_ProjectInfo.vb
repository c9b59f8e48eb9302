Option Strict Off
Option Explicit On

''' <summary>
''' The project half of the solution-level XML pair: the project's control properties, attributes
''' and ignored modules in {Project}_mlp.xml. The string IDs the properties refer to live in the
''' solution's translation store ({Solution}_mlt.xml), so here a property keeps its StringID as a
''' plain number, without the link to this file's own (empty) GeneralIds table.
''' </summary>
Friend Class PdbXml_ProjectInfo
    Inherits MdbTranslationStore
    Implements IProjectInfo

    Public Sub New()
        MyBase.New()
        Relations.Remove("FK_GeneralIds_Properties")
        Properties.Constraints.Remove("FK_GeneralIds_Properties")
    End Sub

    Private Function AddProperty(ByVal Component As String, _
                                 ByVal Name As String, _
                                 ByVal StringID As Integer, _
                                 ByVal Selected As Boolean, _
                                 ByVal ResourceName As String, _
                                 ByVal Hidden As Boolean) As IControlProperty Implements IProjectInfo.AddProperty
        Dim prow As PropertiesRow = Properties.FindByComponentName(Component, Name)
        If prow Is Nothing Then
            prow = Properties.AddPropertiesRow(Component, Name, Nothing, Selected, ResourceName, Hidden)
        Else
            prow.Selected = Selected
            prow.ResourceName = ResourceName
            prow.Hidden = Hidden
        End If
        If StringID = -1 Then
            prow.SetStringIDNull()
        Else
            prow.StringID = StringID
        End If
        If IsNullOrEmpty(ResourceName) Then
            prow.SetResourceNameNull()
        End If
        prow.Detected = True
        Dim Info As IProjectInfo = Me
        If Not Info.BulkUpdate Then Info.SaveProperties()
        Return prow
    End Function

End Class
