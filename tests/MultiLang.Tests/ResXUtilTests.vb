Imports System.Resources
Imports MultiLang

''' <summary>
''' clsResXUtil writes a language's resx of a form from the project's translations, keeping what the
''' old file holds besides them.
''' </summary>
Public Class ResXUtilTests

    <Fact>
    Public Sub LanguageResxTakesTheTranslationsAndKeepsTheRest()
        Using sln As New CoreTestSolution(New Dictionary(Of String, String) From {{"Form1.vb", "Public Class Form1" & vbCrLf & "End Class" & vbCrLf}})
            ' The form's German resx, written before the store is opened so the export finds an
            ' existing file.
            Dim resx As String = IO.Path.Combine(sln.Folder, "App", "Form1.de-DE.resx")
            Using w As New ResXResourceWriter(resx)
                ' The old file holds metadata, a key the project translates, a key to drop, a key
                ' the project knows nothing of, and a designer ">>" entry.
                w.AddMetadata("$this.Localizable", True)
                w.AddResource("Label1.Text", "Alt")
                w.AddResource("Old.Text", "Weg")
                w.AddResource("Keep.Text", "Bleibt")
                w.AddResource(">>Label1.Name", "Label1")
                w.Generate()
            End Using
            sln.OpenStore("de-DE")
            Dim id As Integer = sln.NewString("en-US", "Name", "de-DE", "Name (de)")
            ' Binds Form1.vb's Label1.Text to the new ID, whose German text is to replace "Alt".
            sln.MLProject.StoreStringIdForProperty("Form1.vb", "Label1.Text", "Label1.Text", id)

            ' The list names the keys to take out of the file: "Old.Text" is gone afterwards,
            ' while the other old keys stay.
            Assert.True(sln.MLProject.ResXUtil.ExportToResxSingleCulture(resx, "Form1.vb", "de-DE", False, New List(Of String) From {"Old.Text"}))

            Dim data As New Dictionary(Of String, Object)
            Using r As New ResXResourceReader(resx)
                For Each e As DictionaryEntry In r
                    data.Add(CStr(e.Key), e.Value)
                Next
            End Using
            Assert.Equal("Name (de)", data("Label1.Text"))
            Assert.Equal("Bleibt", data("Keep.Text"))
            Assert.Equal("Label1", data(">>Label1.Name"))
            Assert.False(data.ContainsKey("Old.Text"))
            Using r As New ResXResourceReader(resx)
                ' The metadata survives the rewrite: the first metadata entry is still
                ' $this.Localizable.
                Dim meta As IDictionaryEnumerator = r.GetMetadataEnumerator()
                Assert.True(meta.MoveNext())
                Assert.Equal("$this.Localizable", meta.Key)
            End Using
            ' No backup file is left next to the resx.
            Assert.False(IO.File.Exists(resx & ".bak"))
        End Using
    End Sub
End Class
