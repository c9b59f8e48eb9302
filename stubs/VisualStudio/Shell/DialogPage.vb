' Stand-in for Microsoft.VisualStudio.Shell.DialogPage (Visual Studio's managed package framework): an
' options page whose public read/write properties are its settings. They are kept, as invariant strings
' through each property's TypeConverter, in an XML file per page type under the user's application data
' folder (Visual Studio keeps them in the registry).
Imports System.ComponentModel
Imports System.IO
Imports System.Xml.Linq

Namespace Microsoft.VisualStudio.Shell

    ''' <summary>An options page; the host shows it in a property grid.</summary>
    Public Class DialogPage
        Inherits Component

        ''' <summary>How an Apply ends: keep the values, or cancel (and stay on the page).</summary>
        Public Enum ApplyKind
            Apply
            Cancel
            CancelNoNavigate
        End Enum

        ''' <summary>Passed to OnApply; a page sets ApplyBehavior to refuse the values.</summary>
        Public Class PageApplyEventArgs
            Inherits EventArgs
            Public Property ApplyBehavior As ApplyKind = ApplyKind.Apply
        End Class

        Public Sub New()
        End Sub

        ''' <summary>Folder of the settings files: %APPDATA%/VsHost/DialogPage.</summary>
        Private Shared ReadOnly Property StorageFolder As String
            Get
                Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "VsHost", "DialogPage")
            End Get
        End Property

        Private ReadOnly Property StorageFile As String
            Get
                Return Path.Combine(StorageFolder, Me.GetType().FullName & ".xml")
            End Get
        End Property

        ''' <summary>The page's own settings: public read/write properties of the derived classes that convert to and from text.</summary>
        Private Function SettingProperties() As IEnumerable(Of PropertyDescriptor)
            Return TypeDescriptor.GetProperties(Me).Cast(Of PropertyDescriptor)().Where(
                Function(p) Not p.IsReadOnly AndAlso
                    GetType(DialogPage).IsAssignableFrom(p.ComponentType) AndAlso p.ComponentType IsNot GetType(DialogPage) AndAlso
                    p.SerializationVisibility <> DesignerSerializationVisibility.Hidden AndAlso
                    p.Converter IsNot Nothing AndAlso p.Converter.CanConvertTo(GetType(String)) AndAlso p.Converter.CanConvertFrom(GetType(String)))
        End Function

        ''' <summary>Overridden by pages to put their values back to the defaults.</summary>
        Public Overridable Sub ResetSettings()
        End Sub

        ''' <summary>Reads the stored values into the page's properties; values that fail to convert keep the current value.</summary>
        Public Overridable Sub LoadSettingsFromStorage()
            If Not File.Exists(StorageFile) Then Return
            Dim doc = XDocument.Load(StorageFile)
            Dim props = SettingProperties().ToDictionary(Function(p) p.Name)
            For Each setting In doc.Root.Elements("Setting")
                Dim prop As PropertyDescriptor = Nothing
                If props.TryGetValue(CStr(setting.Attribute("Name")), prop) Then
                    Try
                        prop.SetValue(Me, prop.Converter.ConvertFromInvariantString(setting.Value))
                    Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is NotSupportedException OrElse TypeOf ex Is ArgumentException OrElse TypeOf ex.InnerException Is FormatException
                    End Try
                End If
            Next
        End Sub

        ''' <summary>Writes the page's current values to its settings file.</summary>
        Public Overridable Sub SaveSettingsToStorage()
            Dim root As New XElement("DialogPage", New XAttribute("Type", Me.GetType().FullName))
            For Each prop In SettingProperties()
                Dim value = prop.GetValue(Me)
                If value IsNot Nothing Then
                    root.Add(New XElement("Setting", New XAttribute("Name", prop.Name), prop.Converter.ConvertToInvariantString(value)))
                End If
            Next
            Directory.CreateDirectory(StorageFolder)
            root.Save(StorageFile)
        End Sub

        ''' <summary>Called when the user accepts the options dialog; the values are saved unless a page cancels.</summary>
        Protected Overridable Sub OnApply(e As PageApplyEventArgs)
            If e.ApplyBehavior = ApplyKind.Apply Then SaveSettingsToStorage()
        End Sub

        ''' <summary>Called by the host when the user presses OK in the options dialog. Returns False when the page cancels.</summary>
        Public Function ApplyFromHost() As Boolean
            Dim e As New PageApplyEventArgs()
            OnApply(e)
            Return e.ApplyBehavior = ApplyKind.Apply
        End Function

        ''' <summary>Called by the host when the user cancels the options dialog: the stored values come back.</summary>
        Public Sub CancelFromHost()
            If File.Exists(StorageFile) Then LoadSettingsFromStorage() Else ResetSettings()
        End Sub
    End Class

End Namespace
