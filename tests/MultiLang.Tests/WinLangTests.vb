Imports System.Globalization

Public Class WinLangTests

    <Fact>
    Public Sub RcLanguageNamesMapToLcidCultureAndBack()
        Dim Lcid As Integer, Ci As CultureInfo = Nothing
        ' MAKELANGID: (sublang << 10) | lang.
        LcidAndCultureForLangSubLang("LANG_GERMAN", "SUBLANG_GERMAN_SWISS", Lcid, Ci)
        Assert.Equal(&H807, Lcid)
        Assert.Equal("de-CH", Ci.Name)
        LcidAndCultureForLangSubLang(" LANG_ENGLISH ", "SUBLANG_DEFAULT", Lcid, Ci)
        Assert.Equal("en-US", Ci.Name)
        LcidAndCultureForLangSubLang("LANG_CHINESE", "SUBLANG_CHINESE_TRADITIONAL", Lcid, Ci)
        Assert.Equal(&H404, Lcid)
        ' Numbers as RC files may write them; a language's alias name.
        LcidAndCultureForLangSubLang("0x0c", "2", Lcid, Ci)
        Assert.Equal("fr-BE", Ci.Name)
        LcidAndCultureForLangSubLang("LANG_FARSI", "SUBLANG_PERSIAN_IRAN", Lcid, Ci)
        Assert.Equal(&H429, Lcid)
        ' Unknown names give no LCID and no culture.
        LcidAndCultureForLangSubLang("LANG_KLINGON", "SUBLANG_DEFAULT", Lcid, Ci)
        Assert.Equal(0, Lcid)
        Assert.Null(Ci)

        Dim Lang As String = Nothing, SubLang As String = Nothing
        LangSubLangForLcid(New CultureInfo("pt-BR").LCID, Lang, SubLang)
        Assert.Equal({"LANG_PORTUGUESE", "SUBLANG_PORTUGUESE_BRAZILIAN"}, {Lang, SubLang})
        ' 0x1A is shared by Croatian, Serbian and Bosnian: the sublanguage decides.
        LangSubLangForLcid(&H81A, Lang, SubLang)
        Assert.Equal({"LANG_SERBIAN", "SUBLANG_SERBIAN_LATIN"}, {Lang, SubLang})
        LangSubLangForLcid(New CultureInfo("de").LCID, Lang, SubLang)
        Assert.Equal({"LANG_GERMAN", "SUBLANG_NEUTRAL"}, {Lang, SubLang})
        LangSubLangForLcid(&H3FE, Lang, SubLang)
        Assert.Equal({"", ""}, {Lang, SubLang})
    End Sub

End Class
