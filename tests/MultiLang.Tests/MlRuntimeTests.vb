Imports System.Globalization
Imports System.IO
Imports System.Resources
Imports System.Threading

Public Class MlRuntimeTests

    ' Stands in for the satellite of MultiLang.de.resx: one German resource set.
    Friend Class GermanOnly
        Inherits ResourceManager
        ''' <summary>
        ''' The single German set, built once in the constructor and handed out for every "de"
        ''' request.
        ''' </summary>
        Private ReadOnly mSet As ResourceSet
        Public Sub New(ByVal Texts As Dictionary(Of String, String))
            Dim ms As New MemoryStream()
            Dim w As New ResourceWriter(ms)
            For Each kv In Texts
                w.AddResource(kv.Key, kv.Value)
            Next
            w.Generate()
            ' Generate leaves ms positioned at its end, so the set reads from a new stream over
            ' the written bytes, which starts at position zero.
            mSet = New ResourceSet(New MemoryStream(ms.ToArray()))
        End Sub
        Public Overrides Function GetResourceSet(ByVal culture As CultureInfo, ByVal createIfNotExists As Boolean, ByVal tryParents As Boolean) As ResourceSet
            ' Only the culture named exactly "de" gets the set; every other culture, "de-AT"
            ' included, gets Nothing, so de-AT is served only through its parent.
            Return If(culture.Name = "de", mSet, Nothing)
        End Function
    End Class

    <Fact>
    Public Sub MlStringTranslatesForUiCultureAndFallsBackToGivenText()
        ' StringResources and the UI culture are shared state, so both are saved here and put back
        ' in Finally for the tests that follow.
        Dim Saved = MlRuntime.MLString.StringResources
        Dim SavedCulture = Thread.CurrentThread.CurrentUICulture
        Dim Raised As Integer = 0
        Dim Handler As MlRuntime.MlRuntime.LanguageChangedEventHandler = Sub() Raised += 1
        AddHandler MlRuntime.MlRuntime.LanguageChanged, Handler
        Try
            ' The real resources: only the neutral texts ship, so every culture gets the given text.
            MlRuntime.MlRuntime.SetUiCulture(New CultureInfo("de-DE"))
            Assert.Equal("Close", ml_string(63, "Close"))

            ' Keys are the ID with a leading underscore: ml_string(63, ...) looks up "_63", and ID
            ' 44 has no key at all.
            MlRuntime.MLString.StringResources = New GermanOnly(New Dictionary(Of String, String) From {{"_63", "Schließen"}})
            ' de-AT finds the translation in its parent "de"; an ID without translation keeps its text.
            MlRuntime.MlRuntime.SetUiCulture(New CultureInfo("de-AT"))
            Assert.Equal("Schließen", ml_string(63, "Close"))
            Assert.Equal("Help", ml_string(44, "Help"))
            MlRuntime.MlRuntime.SetUiCulture(New CultureInfo("fr-FR"))
            Assert.Equal("Close", ml_string(63, "Close"))
            ' LanguageChanged is raised once per SetUiCulture call in the Try block: de-DE, de-AT
            ' and fr-FR make three.
            Assert.Equal(3, Raised)
        Finally
            ' The handler comes off first, so restoring the culture afterwards does not call it.
            RemoveHandler MlRuntime.MlRuntime.LanguageChanged, Handler
            MlRuntime.MLString.StringResources = Saved
            MlRuntime.MlRuntime.SetUiCulture(SavedCulture)
        End Try
    End Sub

End Class
