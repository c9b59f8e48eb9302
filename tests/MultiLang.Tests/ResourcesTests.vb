Imports System.Collections
Imports System.Resources

Public Class ResourcesTests

    <Fact>
    Public Sub EveryEmbeddedResourceReadsBackUnderThisRuntime()
        ' The forms' resources (icons, images, image lists), ProjectResources and My.Resources are
        ' stored preserialized; each one must come back as the type its reader casts it to.
        Dim Asm = GetType(ProjectResources).Assembly
        ' Names ending in ".g.resources" are left out; every other .resources manifest entry is
        ' read.
        Dim Names = Asm.GetManifestResourceNames().Where(Function(n) n.EndsWith(".resources") AndAlso Not n.EndsWith(".g.resources")).ToList()
        Assert.Contains("MultiLang.frmGlobalSyncString.resources", Names)
        Dim Count As Integer = 0
        For Each Name In Names
            ' A manifest name minus ".resources" is the base name, e.g.
            ' "MultiLang.frmGlobalSyncString".
            Dim rm As New ResourceManager(Name.Substring(0, Name.Length - ".resources".Length), Asm)
            ' Invariant culture, createIfNotExists True, tryParents False: only the neutral set
            ' embedded in this assembly. Enumerating it deserializes each value, so an entry this
            ' runtime cannot read fails here.
            For Each Entry As DictionaryEntry In rm.GetResourceSet(Globalization.CultureInfo.InvariantCulture, True, False)
                Assert.NotNull(Entry.Value)
                If CStr(Entry.Key).EndsWith(".ImageStream") Then
                    ' An image list stream only passes when it decodes into at least one image.
                    Dim il As New ImageList()
                    il.ImageStream = CType(Entry.Value, ImageListStreamer)
                    Assert.True(il.Images.Count > 0)
                End If
                Count += 1
            Next
        Next
        ' More than 100 entries over all resource sets together.
        Assert.True(Count > 100)
        Assert.IsType(Of Icon)(ProjectResources.MultiLang1)
        Assert.IsType(Of Bitmap)(Global.MultiLang.My.Resources.ProjectResources.selectall)
        Assert.IsType(Of Bitmap)(Global.MultiLang.My.Resources.sunset)
        Assert.False(String.IsNullOrEmpty(ProjectResources.CanNotCreateWindow))
        Assert.Equal("data source=GlobalTranslations.sqlite", Global.MultiLang.My.MySettings.Default.GlobalTranslationsConnectionString2)
    End Sub

End Class
