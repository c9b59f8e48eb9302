' Holds a namespace name together with where it is read from: either an assembly whose types are
' loaded once at construction, or a metadata scope kept as given.
Imports System.Reflection

Public Class clsClrNamespace
  Private mNameSpace As String
  Private mAssembly As Assembly
  Private mTypeArray As Type() = Nothing

  Public Sub New(ByVal NamespaceParam As String, ByVal AssemblyParam As Assembly)
    mNameSpace = NamespaceParam
    mAssembly = AssemblyParam

    If mAssembly Is Nothing Then
      mTypeArray = Nothing
      Exit Sub
    End If

    ' GetTypes can throw when some types fail to load; Types is then Nothing, the same as for a
    ' missing assembly, so callers must check for Nothing.
    Try ' Could be ReflectionTypeLoadException
      mTypeArray = AssemblyParam.GetTypes
    Catch ex As Exception
      mTypeArray = Nothing
    End Try
  End Sub

  Public ReadOnly Property Name_Space() As String
    Get
      Return mNameSpace
    End Get
  End Property

  Public ReadOnly Property AssemblyObject() As Assembly
    Get
      Return mAssembly
    End Get
  End Property

  Public ReadOnly Property Types() As Type()
    Get
      Return mTypeArray
    End Get
  End Property

End Class

''' <summary>
''' Unlike clsClrNamespace, this class loads nothing; it only stores the name and scope.
''' </summary>
Public Class clsClrNamespace2
  Private mNameSpace As String
  Private mScope As MetaDataUtilCLR.MetaDataScope

  Public Sub New(ByVal NamespaceParam As String, ByVal Scope As MetaDataUtilCLR.MetaDataScope)
    mNameSpace = NamespaceParam
    mScope = Scope
  End Sub

  Public ReadOnly Property Name_Space() As String
    Get
      Return mNameSpace
    End Get
  End Property

  Public ReadOnly Property Scope() As MetaDataUtilCLR.MetaDataScope
    Get
      Return mScope
    End Get
  End Property

End Class
