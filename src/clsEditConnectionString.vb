' Property-grid editor that edits a connection string through the standard data connection dialog.
Imports Microsoft.Data.ConnectionUI
Imports System.Drawing.Design
Imports System.ComponentModel

Public Class clsEditConnectionString
  Inherits UITypeEditor

  ''' <summary>
  ''' Modal makes the grid show a button that calls EditValue.
  ''' </summary>
  Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
    Return UITypeEditorEditStyle.Modal 'Use Edit Value for this.
  End Function

  Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, _
      ByVal value As Object) As Object
    Using d = New DataConnectionDialog

      DataSource.AddStandardDataSources(d)

      ' Cancelling returns the incoming value, so the property keeps its old string.
      If DataConnectionDialog.Show(d) = System.Windows.Forms.DialogResult.OK Then
        Return d.ConnectionString
      Else
        Return value
      End If

    End Using
  End Function

End Class
