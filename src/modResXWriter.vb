Imports System.Reflection
Imports System.Resources
Imports System.Runtime.CompilerServices

''' <summary>
''' Mono's ResXResourceWriter opens its XML writer (and writes the resx header) only in the first
''' AddResource or AddMetadata, so Generate, and Close, on a writer that got nothing throw
''' NullReferenceException there, where .NET writes a resource file with no entries. Opening the
''' writer before Generate gives that empty file under Mono too; elsewhere it does nothing.
''' </summary>
Friend Module modResXWriter
    <Extension()>
    Friend Sub OpenIfEmpty(ByVal Writer As ResXResourceWriter)
        Dim XmlWriter As FieldInfo = GetType(ResXResourceWriter).GetField("writer", BindingFlags.Instance Or BindingFlags.NonPublic)
        Dim InitWriter As MethodInfo = GetType(ResXResourceWriter).GetMethod("InitWriter", BindingFlags.Instance Or BindingFlags.NonPublic)
        If XmlWriter IsNot Nothing AndAlso InitWriter IsNot Nothing AndAlso XmlWriter.GetValue(Writer) Is Nothing Then
            InitWriter.Invoke(Writer, Nothing)
        End If
    End Sub
End Module
