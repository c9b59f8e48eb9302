Imports MultiLang

''' <summary>
''' clsSourceParser finds the strings of VB and C# sources through MyCodeBuffer.
''' </summary>
Public Class SourceParserTests

    Private Shared Function Parse(lang As enumProgrammingLanguage, source As String) As List(Of SubStringInfo)
        ' An empty file set is enough here: the solution only supplies the MLProject that Parse
        ' needs, and it is disposed when the strings have been copied out.
        Using sln As New CoreTestSolution(New Dictionary(Of String, String))
            ' "MLHIDE" is the marker text that, found in a line's comment, sets IsHiddenLine on
            ' that line's strings.
            Dim parser As New clsSourceParser(lang, "MLHIDE")
            parser.Parse(New MyCodeBuffer(source, 1, 1), sln.MLProject, Nothing, True)
            Return parser.SubStrings.ToList()
        End Using
    End Function

    <Fact>
    Public Sub VisualBasicStrings()
        Dim src As String =
            "Module M" & vbCrLf &
            "    Sub Main()" & vbCrLf &
            "        Dim a = ""Say """"Hi"""""" ' comment ""not a string""" & vbCrLf &
            "        Dim b = $""{n} of {If(x, ""yes"", ""no"")} left""" & vbCrLf &
            "        Dim c = ""Hidden""   'MLHIDE" & vbCrLf &
            "        Rem ""rem text""" & vbCrLf &
            "        Dim d = ml_string(12, ""Known"")" & vbCrLf &
            "        Dim e = ""First "" & _" & vbCrLf &
            "                ""second""" & vbCrLf &
            "    End Sub" & vbCrLf &
            "End Module"
        Dim found = Parse(enumProgrammingLanguage.clVisualBasic, src)

        ' Comments and Rem text give no strings, the quotes inside an interpolation hole stay
        ' inside the one interpolated string, doubled quotes come back as single quotes, and a
        ' string split by a line continuation gives two entries.
        Assert.Equal({"Say ""Hi""", "{n} of {If(x, ""yes"", ""no"")} left", "Hidden", "Known", "First ", "second"},
                     found.Select(Function(s) s.Text).ToArray())
        ' Positions are EnvDTE's: the quote of "Say ... stands at line 3, column 17.
        Assert.Equal(3, found(0).OuterLine)
        ' Eight spaces plus "Dim a = " make 16 characters, so the opening quote is at column 17.
        Assert.Equal(17, found(0).OuterChar)
        ' OuterText keeps the delimiting quotes and the doubled quotes as written, while Text
        ' holds the unescaped value.
        Assert.Equal("""Say """"Hi""""""", found(0).OuterText)
        Assert.True(found(1).IsInterpolatedString)
        Assert.True(found(2).IsHiddenLine)
        Assert.False(found(0).IsHiddenLine)
        ' The first argument of ml_string becomes the StringID of the string in its second
        ' argument.
        Assert.Equal(12, found(3).StringID)
        ' A statement continued with " _" is one statement over both lines.
        Assert.Equal(8, found(5).StartOfStatement)
        Assert.Equal(9, found(5).EndOfStatement)
    End Sub

    <Fact>
    Public Sub CSharpStrings()
        Dim src As String =
            "class C {" & vbLf &
            "  void M() {" & vbLf &
            "    var a = ""Tab\there \""q\"""";   // ""comment""" & vbLf &
            "    var b = @""C:\path """"x"""""";" & vbLf &
            "    var c = $""Hi {name}, {(x ? ""a"" : ""b"")}"";" & vbLf &
            "    /* ""block"" */ var q = '""';" & vbLf &
            "    var d = ""hidden""; //MLHIDE" & vbLf &
            "    var e = ml.ml_string(5, ""Known"");" & vbLf &
            "  }" & vbLf &
            "}"
        Dim found = Parse(enumProgrammingLanguage.clCSharp, src)

        ' The C# escapes \t and \" are decoded, the verbatim string undoes its doubled quotes, and
        ' neither the comments nor the char literal holding a quote produce a string.
        Assert.Equal({"Tab" & vbTab & "here ""q""", "C:\path ""x""", "Hi {name}, {(x ? ""a"" : ""b"")}", "hidden", "Known"},
                     found.Select(Function(s) s.Text).ToArray())
        Assert.True(found(1).IsVerbatim)
        Assert.True(found(2).IsInterpolatedString)
        Assert.True(found(3).IsHiddenLine)
        Assert.Equal(5, found(4).StringID)
        Assert.Equal(8, found(4).OuterLine)
    End Sub
    <Fact>
    Public Sub HidingAStringWritesTheMarkerIntoTheFile()
        Dim files As New Dictionary(Of String, String) From {{"Module1.vb",
            "Module Module1" & vbCrLf &
            "    Dim s As String = ""Text""" & vbCrLf &
            "End Module" & vbCrLf}}
        Using sln As New CoreTestSolution(files)
            Dim parser As New clsSourceParser(enumProgrammingLanguage.clVisualBasic, "MLHIDE")
            Using tvw As New TextViewWrapper(sln.Item("Module1.vb"), False)
                ' This time the buffer reads through a text view of the real file, so
                ' QuickSetHidden edits that view and SaveConditional writes the change to disk.
                Assert.Equal(1, parser.Parse(New MyCodeBuffer(tvw, 2, 2), sln.MLProject, Nothing, False))
                parser.QuickSetHidden(True, tvw)
                tvw.SaveConditional()
            End Using
            Dim lines = IO.File.ReadAllLines(IO.Path.Combine(sln.Folder, "App", "Module1.vb"))
            Assert.StartsWith("    Dim s As String = ""Text"" ", lines(1))
            ' The statement itself is 28 characters long, so the marker is padded with spaces to
            ' start at zero-based index 70.
            Assert.Equal(70, lines(1).IndexOf("'MLHIDE"))

            ' Parsed again, the line is hidden, and showing it removes the marker.
            Using tvw As New TextViewWrapper(sln.Item("Module1.vb"), False)
                parser.Parse(New MyCodeBuffer(tvw, 2, 2), sln.MLProject, Nothing, False)
                Assert.True(parser.Item(0).IsHiddenLine)
                parser.QuickSetHidden(False, tvw)
                tvw.SaveConditional()
            End Using
            ' Showing the line removes the marker along with its padding, which restores the line
            ' exactly.
            Assert.Equal("    Dim s As String = ""Text""", IO.File.ReadAllLines(IO.Path.Combine(sln.Folder, "App", "Module1.vb"))(1))
        End Using
    End Sub
    <Fact>
    Public Sub AFileStartingWithAnAnsiHighCharacterIsReadWithoutHanging()
        ' "© 2026" in Windows-1252: its first byte is no UTF-8 lead byte.
        Dim FileName As String = IO.Path.GetTempFileName()
        IO.File.WriteAllBytes(FileName, New Byte() {&HA9, &H20, &H32, &H30, &H32, &H36})
        ' The file is read on a task with a 10-second limit, so a hang fails the test instead of
        ' blocking the run.
        Dim Reading = Threading.Tasks.Task.Run(Function() modGlobal.GetFullText(FileName))
        Assert.True(Reading.Wait(10000))
        Assert.EndsWith(" 2026", Reading.Result)
        IO.File.Delete(FileName)
    End Sub
End Class
