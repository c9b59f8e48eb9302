Imports MultiLang

''' <summary>
''' clsXamlParser lists the localizable texts of a XAML window, with the type information
''' clsMetaData reads from the assemblies the project references.
''' </summary>
Public Class XamlParserTests

    <Fact>
    Public Sub WindowTextsAreFound()
        Dim xaml As String =
            "<Window x:Class=""App.MainWindow"" xmlns=""http://schemas.microsoft.com/winfx/2006/xaml/presentation""" & vbCrLf &
            "        xmlns:x=""http://schemas.microsoft.com/winfx/2006/xaml"" Title=""Main window"" Width=""300"">" & vbCrLf &
            "  <StackPanel>" & vbCrLf &
            "    <Button x:Name=""Ok"" Content=""OK"" Width=""80"" />" & vbCrLf &
            "    <TextBlock Text=""Hello"" ToolTip=""Greeting"" />" & vbCrLf &
            "    <Label>Name:</Label>" & vbCrLf &
            "  </StackPanel>" & vbCrLf &
            "</Window>" & vbCrLf
        Dim files As New Dictionary(Of String, String) From {
            {"MainWindow.xaml", xaml},
            {"MainWindow.xaml.vb", "Class MainWindow" & vbCrLf & "End Class" & vbCrLf},
            {"MLExtension.vb", "Module MLExtension" & vbCrLf & "End Module" & vbCrLf}}
        Dim items As String = "<Reference Include=""PresentationFramework"" /><Reference Include=""PresentationCore"" />" &
                              "<Reference Include=""WindowsBase"" /><Reference Include=""System.Xaml"" /><Page Include=""MainWindow.xaml"" />"
        Using sln As New CoreTestSolution(files, items)
            sln.OpenStore()
            Dim prj As clsProject = sln.MLProject
            Assert.True(prj.WPFProject)
            prj.InitialiseFormsAndControls()
            prj.RootNodeControls = New clsLanguageGridRow(enumNodeType.ntProject, prj, "App", "App", Nothing, Nothing)
            prj.LoadMetaData()
            Dim foc As clsFormOrControl = prj.FormsAndControls.FindByInternalName("MainWindow.xaml")

            Dim window As clsLanguageGridRow = modGlobal.XamlParser.ScanSingleXamlFile(foc)

            Dim texts = window.Nodes.Cast(Of clsLanguageGridRow)().Select(Function(n) n.Name & "=" & n.OriginalText).ToList()
            ' Every text-valued property, named by its control (a new ML_ id where it has no name);
            ' numbers and names are no texts.
            Assert.Equal({"Title=Main window", "Ok.Content=OK", "ML_0003.Text=Hello", "ML_0003.ToolTip=Greeting", "ML_0004.Content=Name:"}, texts.ToArray())
        End Using
    End Sub
End Class
