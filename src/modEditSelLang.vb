' Rewrites the first #if directive in a project's language-selection template file or
' language-extension template file, so that its condition depends on whether the project
' references an assembly named MLRuntime. Each sub finds the template's ProjectItem by file name
' and scans the project references. It then builds the directive text in the project language's
' syntax and edits the file through a TextViewWrapper, but only when the current line differs from
' that text. The two subs use opposite conditions: the select-language file is switched off when
' MLRuntime is referenced, while the language-extension file is switched on in that case.
Option Explicit On

Imports System.IO

Friend Module modEditSelLang

    ''' <summary>
    ''' Only managed-code projects are handled. The project kind chooses which template setting to
    ''' use, with separate WPF variants for VB and C#.
    ''' </summary>
    Friend Sub UpdateConditionInSelectLanguageForm(MLProject As clsProject)

        'Update #if value at beginning of SelLang.vb for VB projects or SelLang.cs for
        'C# projects. NEW April 2012 - was pointless to use VB translation

        If MLProject.ManagedCode Then
            Dim strFile As String
            Dim Pit As EnvDTE.ProjectItem
            Dim blnUsingMLRuntime As Boolean

            'Set blnUsingMLRuntime = Boolean value for #if condition
            'Find #if line
            'Replace word after if in place

            Pit = Nothing
            ' The kind is upper-cased before comparison against the upper-case GUID literals. Any
            ' unrecognised kind leaves strFile empty, so no ProjectItem is looked up and the sub
            ' does nothing.
            Select Case MLProject.Project.Kind.ToUpper
                Case "{F184B08F-C81C-45F6-A57F-5ABD9991F28F}"
                    'VB project
                    If MLProject.WPFProject Then
                        strFile = AddInSettings.WpfVbLangSelectTemplate
                    Else
                        strFile = AddInSettings.VBLangSelectTemplate
                    End If
                Case "{CB4CE8C6-1BDB-4DC7-A4D3-65A1999772F8}"
                    'Smart device VB project
                    strFile = AddInSettings.SD_VBLangSelectTemplate
                Case "{FAE04EC0-301F-11D3-BF4B-00C04F79EFBC}"
                    'C# project
                    If MLProject.WPFProject Then
                        strFile = AddInSettings.WpfCsLangSelectTemplate
                    Else
                        strFile = AddInSettings.CSLangSelectTemplate
                    End If
                Case "{20D4826A-C6FA-45DB-90F4-C717570B9F32}"
                    'Smart device C# project
                    strFile = AddInSettings.SD_CSLangSelectTemplate
                Case "{8BC9CEB8-8B4A-11D0-8D11-00A0C91BC942}"
                    'C++ project
                    strFile = AddInSettings.CPPLangSelectTemplate_cpp
                Case Else
                    strFile = ""
            End Select

            If strFile.Length > 0 Then
                ' Only the file-name part of the configured template path is used to find the item
                ' within the project.
                Pit = MLProject.GetPit(Path.GetFileName(strFile))
            End If

            If Not Pit Is Nothing Then

                blnUsingMLRuntime = False
                Select Case MLProject.Project.Kind.ToUpper

                    ' These are the same kinds that produced a template above, so any Pit found
                    ' here reaches the reference scan. The empty Case Else leaves
                    ' blnUsingMLRuntime False.
                    Case "{F184B08F-C81C-45F6-A57F-5ABD9991F28F}", _
                         "{CB4CE8C6-1BDB-4DC7-A4D3-65A1999772F8}", _
                         "{FAE04EC0-301F-11D3-BF4B-00C04F79EFBC}", _
                        "{20D4826A-C6FA-45DB-90F4-C717570B9F32}", _
                        "{8BC9CEB8-8B4A-11D0-8D11-00A0C91BC942}"


                        Dim P As VSLangProj.VSProject

                        ' The reference scan runs only when the project object is a
                        ' VSLangProj.VSProject.
                        P = TryCast(MLProject.Project.Object, VSLangProj.VSProject)

                        If P IsNot Nothing Then

                        For Each Ref As VSLangProj.Reference In P.References
                            ' The reference name is matched case-insensitively, and the first
                            ' match ends the scan.
                            If String.Compare(Ref.Name, "MLRuntime", True) = 0 Then
                                blnUsingMLRuntime = True
                                Exit For
                            End If
                        Next Ref
                        End If
                    Case Else

                End Select

                Using TVW As New TextViewWrapper(Pit, False)

                    Dim CodeStart As EnvDTE.EditPoint
                    Dim Pe As EnvDTE.EditPoint

                    CodeStart = TVW.StartEditPoint

                    ' When the pattern is found, CodeStart moves to the first "#if" from the start
                    ' of the file. If the file has no #if line, it is left untouched.
                    If CodeStart.FindPattern("#if") Then

                        Dim Txt1 As String


                        Txt1 = ""
                        ' For example, a C# project that references MLRuntime gets "#if false",
                        ' which excludes the template's code. Without that reference it gets "#if
                        ' true".
                        If blnUsingMLRuntime Then
                            Select Case MLProject.ProgrammingLanguage
                                Case enumProgrammingLanguage.clVisualBasic
                                    Txt1 = "#if false then"
                                Case enumProgrammingLanguage.clCSharp
                                    Txt1 = "#if false"
                                Case enumProgrammingLanguage.clCpp
                                    Txt1 = "#if 0"
                            End Select
                        Else
                            Select Case MLProject.ProgrammingLanguage
                                Case enumProgrammingLanguage.clVisualBasic
                                    Txt1 = "#if true then"
                                Case enumProgrammingLanguage.clCSharp
                                    Txt1 = "#if true"
                                Case enumProgrammingLanguage.clCpp
                                    Txt1 = "#if 1"
                            End Select
                        End If

                        ' Pe is a separate edit point moved to the end of the same line, so
                        ' CodeStart to Pe spans the directive from "#if" to the line end.
                        ' Comparing this span with Txt1 avoids rewriting and saving a file that
                        ' already has the right condition.
                        Pe = CodeStart.CreateEditPoint
                        Pe.EndOfLine()
                        If CodeStart.GetText(Pe) <> Txt1 Then
                            ' The save is requested only after the line has actually been
                            ' replaced.
                            TVW.ReplaceText(CodeStart, Pe, Txt1, 0)
                            TVW.SaveConditional()
                        End If

                    End If

                End Using

            End If

        End If

    End Sub

    ''' <summary>
    ''' Update the condition in LangSelect_Form.vb in the project langextension folder
    ''' </summary>
    ''' <param name="MLProject"></param>
    ''' <remarks></remarks>
    Friend Sub UpdateConditionInLangExtension(MLProject As clsProject)

        'Update #if value at beginning of the language extension file

        If MLProject.WPFProject Then

            Dim strFile As String
            Dim Pit As EnvDTE.ProjectItem
            Dim blnUsingMLRuntime As Boolean

            'Set blnUsingMLRuntime = Boolean value for #if condition
            'Find #if line
            'Replace word after if in place

            Pit = Nothing

            ' Because strFile starts empty, any language other than VB or C# fails HasContent, and
            ' no ProjectItem is looked up.
            strFile = ""
            Select Case MLProject.ProgrammingLanguage
                Case enumProgrammingLanguage.clVisualBasic
                    strFile = AddInSettings.VBLangExtensionTemplate
                Case enumProgrammingLanguage.clCSharp
                    strFile = AddInSettings.CSLangExtensionTemplate
            End Select

            If HasContent(strFile) Then
                Pit = MLProject.GetPit(Path.GetFileName(strFile))
            End If

            If Not Pit Is Nothing Then

                blnUsingMLRuntime = False

                Dim P As VSLangProj.VSProject

                ' The project's automation object is used as a VSLangProj.VSProject so that its
                ' References collection can be enumerated.
                P = MLProject.Project.Object

                For Each Ref As VSLangProj.Reference In P.References
                    If String.Compare(Ref.Name, "MLRuntime", True) = 0 Then
                        blnUsingMLRuntime = True
                        Exit For
                    End If
                Next Ref

                Using TVW As New TextViewWrapper(Pit, False)

                    Dim CodeStart As EnvDTE.EditPoint
                    Dim Pe As EnvDTE.EditPoint

                    CodeStart = TVW.StartEditPoint

                    If CodeStart.FindPattern("#if") Then

                        Dim Txt1 As String


                        Txt1 = ""
                        ' Here the meaning is inverted compared with the select-language file.
                        ' Referencing MLRuntime enables the extension code ("#if true then" in
                        ' VB), and without the reference it is disabled.
                        If blnUsingMLRuntime Then
                            Select Case MLProject.ProgrammingLanguage
                                Case enumProgrammingLanguage.clVisualBasic
                                    Txt1 = "#if true then"
                                Case enumProgrammingLanguage.clCSharp
                                    Txt1 = "#if true"
                            End Select
                        Else
                            Select Case MLProject.ProgrammingLanguage
                                Case enumProgrammingLanguage.clVisualBasic
                                    Txt1 = "#if false then"
                                Case enumProgrammingLanguage.clCSharp
                                    Txt1 = "#if false"
                            End Select
                        End If

                        Pe = CodeStart.CreateEditPoint
                        Pe.EndOfLine()
                        ' As in the select-language update, the file is only rewritten and saved
                        ' when the existing directive text differs from Txt1.
                        If CodeStart.GetText(Pe) <> Txt1 Then
                            TVW.ReplaceText(CodeStart, Pe, Txt1, 0)
                            TVW.SaveConditional()
                        End If

                    End If

                End Using

            End If

        End If


    End Sub


End Module
