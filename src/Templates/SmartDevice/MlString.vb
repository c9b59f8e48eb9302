Imports System.Globalization
Imports System.Resources

''' <summary>
''' Added by Multi-Language (smart devices). ml_string(StringID, Text) returns the text of StringID in
''' UiCulture: the resource "_StringID" of MultiLang.resx and its translations MultiLang.[culture].resx
''' in this project, else Text. Multi-Language keeps the SupportedCultures and RootNamespace lines at
''' the end of this module up to date.
''' </summary>
Public Module MLString

    ''' <summary>The language of the texts; SelectLanguage sets it.</summary>
    Public UiCulture As CultureInfo = CultureInfo.CurrentUICulture

    Private mResources As ResourceManager

    Public Function ml_string(ByVal StringID As Integer, ByVal Text As String) As String
        Try
            If mResources Is Nothing Then
                mResources = New ResourceManager(RootNamespace & ".MultiLang", GetType(MLString).Assembly) 'MLHIDE
            End If
            Dim Translated As String = mResources.GetString("_" & StringID.ToString(CultureInfo.InvariantCulture), UiCulture) 'MLHIDE
            If Translated IsNot Nothing AndAlso Translated.Length > 0 Then Return Translated
        Catch ex As MissingManifestResourceException
            ' MultiLang.resx is not in the project yet.
        End Try
        Return Text
    End Function

End Module
