Imports System.Globalization
Imports System.Resources

''' <summary>
''' Added by Multi-Language (web applications). ml_string(StringID, Text) returns the text of
''' StringID in the current UI language: the resource "_StringID" of MultiLang.resx and its
''' translations MultiLang.[culture].resx in this project, else Text. ml_j1_string and ml_j2_string
''' give it escaped for a JavaScript string in single or double quotes. Multi-Language keeps the
''' SupportedCultures and RootNamespace lines at the end of this module up to date.
''' </summary>
Public Module MLString

    Private mResources As ResourceManager

    Public Function ml_string(ByVal StringID As Integer, ByVal Text As String) As String
        Try
            If mResources Is Nothing Then
                mResources = New ResourceManager(RootNamespace & ".MultiLang", GetType(MLString).Assembly) 'MLHIDE
            End If
            Dim Translated As String = mResources.GetString("_" & StringID.ToString(CultureInfo.InvariantCulture)) 'MLHIDE
            If Not String.IsNullOrEmpty(Translated) Then Return Translated
        Catch ex As MissingManifestResourceException
            ' MultiLang.resx is not in the project yet.
        End Try
        Return Text
    End Function

    Public Function ml_j1_string(ByVal StringID As Integer, ByVal Text As String) As String
        Return JavaScriptText(ml_string(StringID, Text), "'") 'MLHIDE
    End Function

    Public Function ml_j2_string(ByVal StringID As Integer, ByVal Text As String) As String
        Return JavaScriptText(ml_string(StringID, Text), """") 'MLHIDE
    End Function

    Private Function JavaScriptText(ByVal Text As String, ByVal Quote As String) As String
        Return Text.Replace("\", "\\").Replace(Quote, "\" & Quote).Replace(vbCr, "\r").Replace(vbLf, "\n") 'MLHIDE
    End Function

End Module
