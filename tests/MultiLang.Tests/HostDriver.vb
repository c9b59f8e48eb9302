Imports System.IO

''' <summary>What the tests that work on a copy of a solution share.</summary>
Friend Module HostDriver

    ''' <summary>Copies a folder of the repository (given from its root) with all its files into Target.</summary>
    Friend Sub CopyFromRepository(ByVal RelativePath As String, ByVal Target As String)
        Dim Source As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../..", RelativePath))
        For Each f In Directory.GetFiles(Source, "*", SearchOption.AllDirectories)
            Dim FileTarget = Path.Combine(Target, f.Substring(Source.Length + 1))
            Directory.CreateDirectory(Path.GetDirectoryName(FileTarget))
            File.Copy(f, FileTarget)
        Next
    End Sub
End Module
