Imports System.Collections.ObjectModel
Imports System.Globalization
Imports Windows.ApplicationModel.Resources

''' <summary>
''' Added by Multi-Language (Windows Store apps). GetString(ResourceName) returns a text of the app's
''' Strings\[language]\Resources.resw in the current language; ml_string(StringID, Text) the resource
''' "_StringID", else Text. Multi-Language keeps the SupportedCultures, RootNamespace and
''' SupportedCultureObjects lines at the end of this module up to date.
''' </summary>
Public Module ml

    Private mLoader As ResourceLoader

    Public Function GetString(ByVal ResourceName As String) As String
        If mLoader Is Nothing Then mLoader = ResourceLoader.GetForViewIndependentUse()
        Return mLoader.GetString(ResourceName)
    End Function

    Public Function ml_string(ByVal StringID As Integer, ByVal Text As String) As String
        Dim Translated As String = GetString("_" & StringID.ToString(CultureInfo.InvariantCulture)) 'MLHIDE
        If String.IsNullOrEmpty(Translated) Then Return Text
        Return Translated
    End Function

End Module
