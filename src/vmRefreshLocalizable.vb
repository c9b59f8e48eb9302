''' <summary>
''' The VM for the Refresh Localizable dialog
''' </summary>
Public Class vmRefreshLocalizable

    ''' <summary>
    ''' Supplies the original culture that Run assigns to each designer before resetting it.
    ''' </summary>
    Private _MLProject As clsProject

    Private _Items As SortableBindingList(Of clsSetLocalizableItem)
    Public ReadOnly Property Items() As SortableBindingList(Of clsSetLocalizableItem)
        Get
            Return _Items
        End Get
    End Property

    Friend Sub New(ByVal MLProject As clsProject)
        _MLProject = MLProject

        _Items = New SortableBindingList(Of clsSetLocalizableItem)
        ' Only items that have a designer and are not WPF get a row, so WPF items never appear in
        ' the dialog.
        For Each foc As clsFormOrControl In MLProject.FormsAndControls.WithDesigner
            If IsWPF(foc.UiType) = False Then
                _Items.Add(New clsSetLocalizableItem(foc))
            End If
        Next

    End Sub

    Friend Sub Run()
        For Each oItem As clsSetLocalizableItem In _Items
            ' Ignored or non-localizable rows are left untouched and keep their status.
            If oItem.IsIgnored = False AndAlso oItem.IsLocalizable Then
                oItem.InProgress = True
                oItem.StatusText = ml_string(3677, "In progress")
                ' Pumps the message loop so the status text is drawn before the blocking designer
                ' work starts.
                System.Windows.Forms.Application.DoEvents()

                Dim ObjPi As EnvDTE.ProjectItem = oItem.Foc.MainPit

                ' The custom-tool output is closed and the item's files are checked out before the
                ' designer is opened and modified.
                CloseCustomToolGeneratedFile(ObjPi.FileNames(0))
                CheckOutAllProjectItemFiles(ObjPi)

                Using DesignerInfo = GetDesignerWindowInfo(ObjPi, False)

                    If DesignerInfo.HasDesigner Then

                        Dim Component As Object
                        Component = DesignerInfo.IDH.RootComponent
                        If TypeOf (Component) Is System.Windows.Forms.Form OrElse TypeOf (Component) Is System.Windows.Forms.UserControl Then

                            Dim oPropDesc As System.ComponentModel.PropertyDescriptor
                            oPropDesc = System.ComponentModel.TypeDescriptor.GetProperties(Component)("Language")
                            ' Setting the original culture and then the invariant culture changes
                            ' Language twice, so the designer switches languages even when it
                            ' already showed the invariant culture, and it ends on the default
                            ' one.
                            oPropDesc.SetValue(Component, _MLProject.OriginalCultureInfo)
                            oPropDesc.SetValue(Component, System.Globalization.CultureInfo.InvariantCulture)

                        End If
                    End If

                End Using
                oItem.StatusText = ""
                oItem.InProgress = False
                System.Windows.Forms.Application.DoEvents()
            End If
        Next
    End Sub
End Class
