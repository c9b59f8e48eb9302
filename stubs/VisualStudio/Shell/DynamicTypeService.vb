' Stand-in for Microsoft.VisualStudio.Shell.Design.DynamicTypeService (Visual Studio's Shell.Design):
' hands out a type resolution service for a project, used to read .resx files whose entries name types.
' Types resolve from the assemblies loaded in the host and those the runtime can load by name.
Imports System.ComponentModel.Design
Imports System.Reflection
Imports Microsoft.VisualStudio.Shell.Interop

Namespace Microsoft.VisualStudio.Shell.Design

    Public Class DynamicTypeService

        ''' <summary>
        ''' The hierarchy is ignored, and each call returns a new resolver over the host's loaded
        ''' assemblies, while Visual Studio's service resolves against that project's references.
        ''' </summary>
        Public Function GetTypeResolutionService(hierarchy As IVsHierarchy) As ITypeResolutionService
            Return New LoadedTypeResolutionService()
        End Function

        ''' <summary>Resolves type and assembly names against the host's loaded assemblies.</summary>
        Private NotInheritable Class LoadedTypeResolutionService
            Implements ITypeResolutionService

            Public Function GetAssembly(name As AssemblyName) As Assembly Implements ITypeResolutionService.GetAssembly
                Return GetAssembly(name, False)
            End Function

            Public Function GetAssembly(name As AssemblyName, throwOnError As Boolean) As Assembly Implements ITypeResolutionService.GetAssembly
                Dim loaded = AppDomain.CurrentDomain.GetAssemblies().FirstOrDefault(Function(a) AssemblyName.ReferenceMatchesDefinition(name, a.GetName()))
                If loaded IsNot Nothing Then Return loaded
                Try
                    Return Assembly.Load(name)
                Catch ex As Exception When Not throwOnError
                    Return Nothing
                End Try
            End Function

            Public Overloads Function [GetType](name As String) As Type Implements ITypeResolutionService.GetType
                Return [GetType](name, False, False)
            End Function

            Public Overloads Function [GetType](name As String, throwOnError As Boolean) As Type Implements ITypeResolutionService.GetType
                Return [GetType](name, throwOnError, False)
            End Function

            Public Overloads Function [GetType](name As String, throwOnError As Boolean, ignoreCase As Boolean) As Type Implements ITypeResolutionService.GetType
                Dim found = Type.GetType(name, False, ignoreCase)
                If found Is Nothing Then
                    Dim typeName = name.Split(","c)(0).Trim()
                    For Each a In AppDomain.CurrentDomain.GetAssemblies()
                        found = a.GetType(typeName, False, ignoreCase)
                        If found IsNot Nothing Then Exit For
                    Next
                End If
                If found Is Nothing AndAlso throwOnError Then Throw New TypeLoadException(name)
                Return found
            End Function

            ''' <summary>
            ''' Only loads the assembly where it can, and adds no reference for later lookups.
            ''' </summary>
            Public Sub ReferenceAssembly(name As AssemblyName) Implements ITypeResolutionService.ReferenceAssembly
                GetAssembly(name, False)
            End Sub

            Public Function GetPathOfAssembly(name As AssemblyName) As String Implements ITypeResolutionService.GetPathOfAssembly
                Dim a = GetAssembly(name, False)
                Return If(a Is Nothing, Nothing, a.Location)
            End Function
        End Class
    End Class

End Namespace
