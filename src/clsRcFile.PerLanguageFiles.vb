Option Explicit On
Option Strict On

Imports System.Text
Imports System.IO
Imports Microsoft.Win32
Imports System.Globalization
Imports System.Reflection
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports Wintellect.PowerCollections

Partial Friend Class clsRcFile

    'Create multiple new resource files (one per language) and fill them with the relevant resources
    'Remember original file can have different resources in each block.. (ifdef)
    Public Sub ConvertToMultipleRcFiles()
        ' Close the file in the editor first, so that it is not open while it is renamed and
        ' rewritten below.
        modVisualStudioSdkUtil.CloseRc(mFullPath)

        ' This runs before the line loop, which reads mBlockList by line number for this file.
        DetectConditionalCompilation(mFullPath)

        'Prepare the list of files we are going to process
        AllFiles.Clear()
        AllFiles.Add(mFullPath)

        Dim mydir As String = System.IO.Path.GetDirectoryName(mFullPath)

        ' The name of the input rc file is mFullPath.
        Dim rcFileNameNoExt As String = IO.Path.GetFileNameWithoutExtension(mFullPath)

        Dim files As New Dictionary(Of String, StreamWriter)()

        For Each lang As ILanguage In mMLProject.TranslationStore.ProjectLanguages

            ' Construct the output file name, which is the translated rc file.
            Dim rcOutFileName As String = IO.Path.Combine(mydir, rcFileNameNoExt & "_" & lang.IetfTag & ".rc")

            ' The file is listed even when no writer is created for it below.
            AllFiles.Add(rcOutFileName)

            ' Check out the translated rc file.
            If Not CheckOutAndCheckReadOnly(rcOutFileName) Then
                modVisualStudioSdkUtil.CloseRc(rcOutFileName)

                'Create the rc output file
                Try
                    Dim sw As StreamWriter
                    sw = New StreamWriter(rcOutFileName, False, Encoding.Unicode)
                    ' Writers are keyed by IetfTag but looked up by CultureInfo.Name, so a
                    ' language file only gets its block lines when the two strings are equal.
                    files.Add(lang.IetfTag, sw)

                Catch ex As Exception
                    Log("Failed to open output file {0}", rcOutFileName)
                    clsMessage.ShowMessage(String.Format(MLString.ml_string(1416, "Failed to open resource file {0}{1}{0}in order to update the resources"), vbCrLf, rcOutFileName), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                End Try
            End If
        Next

        Dim bakfile As String = Nothing

        ' The original is read back from the backup, so that mFullPath can be rewritten in place
        ' as the root file.
        If Not RenameFileToBackup(mFullPath, bakfile) Then
            For Each file As StreamWriter In files.Values
                file.Close()
                file.Dispose()
            Next
            files.Clear()
            Exit Sub
        End If

        Dim OriginalIetfTag As String = mMLProject.OriginalIetfTag

        Dim srA As StreamReader
        Dim swR As StreamWriter

        Try
            ' Encoding.Default is the ANSI code page, but a byte order mark in the file takes
            ' precedence over it.
            srA = New StreamReader(bakfile, Encoding.Default, True)
        Catch ex As Exception
            Log("Failed to open input file {0}", bakfile)
            clsMessage.ShowMessage(String.Format(MLString.ml_string(1417, "Failed to open (backup) file{0}{2}{0}in order to update the resource file{0}{1}"), vbCrLf, mFullPath, bakfile), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            srA = Nothing
        End Try

        Try
            swR = New StreamWriter(mFullPath, False, Encoding.Unicode)
        Catch ex As Exception
            Log("Failed to open output file {0}", mFullPath)
            clsMessage.ShowMessage(String.Format(MLString.ml_string(1416, "Failed to open resource file {0}{1}{0}in order to update the resources"), vbCrLf, mFullPath), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            swR = Nothing
        End Try

        If srA IsNot Nothing AndAlso swR IsNot Nothing Then
            Dim lineNo As Integer = 0
            Dim blockIdx As Integer = 0
            Dim ci As CultureInfo = Nothing
            Dim CiName As String = ""
            Dim rcOut As StreamWriter = Nothing

            ' Lines before the first block change go to the root file and to every language file.
            ' After the first culture change this stays False for the rest of the file.
            Dim IsCommonFile As Boolean = True

            Dim lineIn As String
            Do
                'Read the next line and see which block (and culture) it belongs to
                lineIn = srA.ReadLine()
                lineNo += 1
                Dim nextBlockIdx As Integer = blockIdx + 1 ' this is never the last block, so no overflow error
                ' Line numbers start at 1. The index moves at most one block per line, so
                ' mBlockList must be sorted by Line.
                If nextBlockIdx < mBlockList.Count AndAlso lineNo >= mBlockList(nextBlockIdx).Line Then
                    blockIdx = nextBlockIdx
                    ' This is a reference comparison, so consecutive blocks sharing one
                    ' CultureInfo object keep the current writer.
                    If ci IsNot mBlockList(blockIdx).ci Then

                        ci = mBlockList(blockIdx).ci
                        ' A block without a culture gets the name "", which normally matches no
                        ' language writer and so goes to the root file only.
                        If ci Is Nothing Then
                            CiName = ""
                        Else
                            CiName = ci.Name
                        End If
                        IsCommonFile = False
                        If files.ContainsKey(CiName) Then
                            rcOut = files.Item(CiName)
                        Else
                            rcOut = Nothing
                        End If
                    End If
                End If

                ' After end of file, the block check above has already run. Continue Do jumps to
                ' the loop test, which ends the loop without writing Nothing.
                If lineIn Is Nothing Then
                    Continue Do
                End If

                If IsCommonFile Then
                    ' everything goes into all output files
                    For Each rcOut1 As StreamWriter In files.Values
                        rcOut1.WriteLine(lineIn)
                    Next
                    swR.WriteLine(lineIn)
                Else
                    ' else to appropriate language file and root
                    If rcOut IsNot Nothing Then
                        rcOut.WriteLine(lineIn)
                    End If
                    ' The root file keeps the original-language blocks and the blocks without a
                    ' culture.
                    If CiName = OriginalIetfTag OrElse String.IsNullOrEmpty(CiName) Then
                        ' original language also goes to root
                        swR.WriteLine(lineIn)
                    End If
                End If
            Loop While lineIn IsNot Nothing

        End If

        ' Closing flushes the buffered lines. Until then the files may be incomplete.
        For Each file As StreamWriter In files.Values
            file.Close()
            file.Dispose()
        Next
        files.Clear()
        files = Nothing

        If swR IsNot Nothing Then
            swR.Close()
            swR.Dispose()
            swR = Nothing
        End If

        If srA IsNot Nothing Then
            srA.Close()
            srA.Dispose()
            srA = Nothing
        End If

    End Sub


    ' This is effectively ExportToRcFiles, but sharing the headers written to the .rg file
    Public Sub ExportRcStringsToMultipleFiles()
        modVisualStudioSdkUtil.CloseRc(mFullPath)

        DetectConditionalCompilation(mFullPath)

        GetTemplatesFromRcFile(mFullPath) ' This is the common code (not language dependent) in ExportToRcFiles

        ' Now handle the language dependent part
        ' Compared to ExportToRcFiles, add handling for WTabNode and AllStringsInStringTable

        'Get the list of used StringIDs for each language
        Dim UsedStringIDs As New List(Of Integer)
        Dim allLanguageRows As New List(Of clsLanguageGridRow)

        ' Add the values from the grid on the forms
        Dim AllDisabledStrings As New [Set](Of Integer)
        ' Control strings are included only when this setting is on. Source strings are always
        ' included.
        If CppMfcSettings.MfcAllStringsInStringTable Then
            GetEnabledNodesForProject(mMLProject, tgvControlsGlobal.Nodes, allLanguageRows)
        End If
        GetEnabledNodesForProject(mMLProject, tgvSourceGlobal.Nodes, allLanguageRows)

        GetTranslatableNodes(mMLProject.RootNodeResources.Nodes, allLanguageRows)

        For Each languageRow As clsLanguageGridRow In allLanguageRows
            Dim stringId As Integer = languageRow.StringId

            ' Only include stringIDs in the valid range specified
            If stringId >= mMinStringID AndAlso stringId <= mMaxStringID Then
                ' Several rows can share one string ID, and it is listed once.
                If Not UsedStringIDs.Contains(stringId) Then
                    UsedStringIDs.Add(stringId)
                End If
                ' One disabled row is enough to mark the ID disabled for every language.
                If Not languageRow.Enabled Then
                    AllDisabledStrings.Add(stringId)
                End If
            End If
        Next

        ' Every language is exported in ascending ID order.
        UsedStringIDs.Sort()

        ' Add non-existing Win32 constant declarations
        Dim NonExistingHSymbols As New List(Of Integer)
        For Each stringId As Integer In UsedStringIDs
            Dim st As IStringID = mMLProject.TranslationStore.GetStringID(stringId)
            ' Strings without a resource name get no symbol declaration.
            If Not String.IsNullOrEmpty(st.ResourceName) AndAlso Not mResourceHSymbols.ContainsKey(st.ResourceName) Then
                NonExistingHSymbols.Add(stringId)
            End If
        Next

        If NonExistingHSymbols.Count > 0 Then
            ' Create a clsResH instance which is pre-loaded with the existing win32 constants
            ' and contains the values from the .rg file
            Using ResH As New clsResH(mFileContainingNext, mHighestResourceIDName, mHighestResourceIDValue, mHighestControlIDName, mHighestControlIDValue)
                ' add the missing constants
                For Each StringId As Integer In NonExistingHSymbols
                    Dim st As IStringID = mMLProject.TranslationStore.GetStringID(StringId)
                    If Not String.IsNullOrEmpty(st.ResourceName) Then
                        ResH.NewStringID(st.ResourceName, StringId)
                        ' This keeps the in-memory symbol table in step with the header, so that a
                        ' later export does not declare the symbol again.
                        mResourceHSymbols.Add(st.ResourceName, StringId)
                    End If
                Next

                ' Save runs before the Using block disposes ResH.
                ResH.Save()
            End Using
        End If

        ' Original language
        ExportRcStringsCommon(mFullPath, mMLProject.OriginalCultureInfo, UsedStringIDs, AllDisabledStrings, False)

        ' Now other languages
        Dim fname As String = IO.Path.GetFileNameWithoutExtension(mFullPath)
        For Each mci As MyCultureInfo In mMLProject.Languages
            ' This must follow the same name_tag.rc pattern used when the files were split.
            Dim filename As String = IO.Path.Combine(IO.Path.GetDirectoryName(mFullPath), fname & "_" & mci.IetfTag & ".rc")
            ExportRcStringsCommon(filename, mci.CultureInfo, UsedStringIDs, AllDisabledStrings, False)
        Next

    End Sub


    'Create a new resource file with resources of just one language only and fill it with the relevant resources
    'Remember original file can have different resources in each block.. (ifdef)
    Public Sub ConvertToSingleRcFiles()

        Dim sw As StreamWriter = Nothing
        ' try to open the mFullPath
        Try
            ' Append mode keeps the original-language content already in the file. The added lines
            ' are UTF-16, matching how the split wrote this file.
            sw = New StreamWriter(mFullPath, True, Encoding.Unicode)

        Catch ex As Exception
            Log("Failed to open output file {0}", mFullPath)
            clsMessage.ShowMessage(String.Format(MLString.ml_string(1416, "Failed to open resource file {0}{1}{0}in order to update the resources"), vbCrLf, mFullPath), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            sw = Nothing
        End Try

        If sw IsNot Nothing Then

            ' That file already has resources for the original language, append the other lines from the 
            ' translated files
            ' e.g MyAppDialog_fr-ca.rc
            Dim fname As String = IO.Path.GetFileNameWithoutExtension(mFullPath)
            For Each mci As MyCultureInfo In mMLProject.Languages
                ' The original language is skipped because its lines are already in the root file.
                If mMLProject.OriginalCultureInfo.Name <> mci.IetfTag Then
                    ' Full path of resource file that will be appended
                    Dim filename As String = IO.Path.Combine(IO.Path.GetDirectoryName(mFullPath), fname & "_" & mci.IetfTag & ".rc")
                    AppendResourcesForSingleLanguageRcFile(filename, mci.IetfTag, sw)
                End If
            Next

            'Makes sure the new written language translated file lines are actually written to filestream
            sw.Close()
            sw.Dispose()
            sw = Nothing
        End If

        'Prepare the list of files we are terminating by doing the conversion
        AllFiles.Clear()
        ' After merging, only the root file remains in the list.
        AllFiles.Add(mFullPath)

    End Sub

    Private Sub AppendResourcesForSingleLanguageRcFile(ByVal RcFileName As String, ByVal IetfTag As String, ByVal sw As StreamWriter)

        modVisualStudioSdkUtil.CloseRc(RcFileName)
        ' The block list is rebuilt for this language file, replacing the one for any earlier
        ' file.
        DetectConditionalCompilation(RcFileName)

        Dim sr As StreamReader
        Try
            sr = New StreamReader(RcFileName, Encoding.Default, True)

        Catch ex As Exception
            Log("Failed to open input file {0}", RcFileName)
            clsMessage.ShowMessage(String.Format(MLString.ml_string(1656, "Failed to open file{0}{1}"), vbCrLf, RcFileName), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            sr = Nothing
        End Try

        If sr IsNot Nothing Then
            Dim lineNo As Integer = 0
            Dim blockIdx As Integer = 0
            Dim ci As CultureInfo = Nothing

            Dim write As Boolean = False

            Dim lineIn As String
            Do
                'Read the next line and see which block (and culture) it belongs to
                lineIn = sr.ReadLine()
                lineNo += 1
                Dim nextBlockIdx As Integer = blockIdx + 1 ' this is never the last block, so no overflow error
                If nextBlockIdx < mBlockList.Count AndAlso lineNo >= mBlockList(nextBlockIdx).Line Then
                    blockIdx = nextBlockIdx
                    ci = mBlockList(blockIdx).ci
                    ' Only blocks whose culture matches this language are copied. The leading
                    ' common lines and blocks without a culture are skipped, because the root file
                    ' already holds them.
                    write = (ci IsNot Nothing AndAlso ci.Name = IetfTag)

                End If
                If lineIn Is Nothing Then
                    Continue Do
                End If

                If write Then
                    ' output the line to file as is
                    sw.WriteLine(lineIn)
                End If
            Loop While lineIn IsNot Nothing

            sr.Close()
            sr.Dispose()
            sr = Nothing
        End If

    End Sub

End Class
