Imports System.Globalization
Imports System.Web

''' <summary>
''' Added by Multi-Language (web sites, App_Code). ml_string(StringID, Text) returns the text of
''' StringID in the current UI language: the resource "_StringID" of App_GlobalResources\MultiLang.resx
''' and its translations MultiLang.[culture].resx, else Text. ml_j1_string and ml_j2_string give it
''' escaped for a JavaScript string in single or double quotes. Multi-Language keeps the
''' SupportedCultures line at the end of this module up to date.
''' </summary>
Public Module MLString

    Public Function ml_string(ByVal StringID As Integer, ByVal Text As String) As String
        Dim Translated As String = TryCast(HttpContext.GetGlobalResourceObject("MultiLang", "_" & StringID.ToString(CultureInfo.InvariantCulture)), String) 'MLHIDE
        If String.IsNullOrEmpty(Translated) Then Return Text
        Return Translated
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
