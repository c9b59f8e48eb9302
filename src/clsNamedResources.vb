' Resolves a token from source code, possibly qualified by namespaces or an alias, to a resource
' string using a two-level map from namespace to token to resource. The map, an alias map and an
' ordered list of imported namespaces are supplied directly or built from a project, whose root
' namespace and optional project imports seed the list. The string overload of
' CheckForNamedResource does the lookups. The buffer overload reads further dotted parts from the
' buffer and passes the growing namespace back into the string overload. The first namespace in
' the using list that holds the token wins.
Imports System.Collections.Generic

Class clsNamedResources
    Private mNamespaceResMap As Dictionary(Of String, Dictionary(Of String, clsResourceString))
    Private mAliasMap As Dictionary(Of String, String)
    Private mUsingList As List(Of String)
    ''' <summary>
    ''' Only a null namespace map is replaced by an empty one; the alias map and using list are kept
    ''' exactly as passed.
    ''' </summary>
    Public Sub New(ByVal NamespaceResMap As Dictionary(Of String, Dictionary(Of String, clsResourceString)), ByVal AliasMap As Dictionary(Of String, String), ByVal UsingList As List(Of String))
        mNamespaceResMap = NamespaceResMap
        mAliasMap = AliasMap
        mUsingList = UsingList

        If mNamespaceResMap Is Nothing Then
            mNamespaceResMap = New Dictionary(Of String, Dictionary(Of String, clsResourceString))
        End If
    End Sub

    Public Sub New(ByVal MLProject As clsProject, ByVal UseProjectImports As Boolean)
        mNamespaceResMap = MLProject.NamespaceResourceMap
        mAliasMap = New Dictionary(Of String, String)
        mUsingList = New List(Of String)
        Dim RootNamespace As String
        If mNamespaceResMap Is Nothing Then
            mNamespaceResMap = New Dictionary(Of String, Dictionary(Of String, clsResourceString))
        End If

        RootNamespace = MLProject.RootNamespace
        ' The root namespace is added first, so unqualified lookups search it before any project
        ' import.
        If HasContent(RootNamespace) Then
            mUsingList.Add(RootNamespace)
        End If

        If UseProjectImports Then
            AddProjectImports(MLProject)
        End If
    End Sub

    ''' <summary>
    ''' Imports are appended without checking for duplicates, so calling this again repeats entries;
    ''' that only adds lookups, because the first match wins.
    ''' </summary>
    Public Sub AddProjectImports(ByVal MLProject As clsProject)
        Dim ProjectImports As VSLangProj.Imports = MLProject.ProjectImports
        If Not ProjectImports Is Nothing Then
            For Each ImportedNamespace As Object In ProjectImports
                mUsingList.Add(CStr(ImportedNamespace))
            Next
        End If
    End Sub

    Public ReadOnly Property NamespaceResMap As Dictionary(Of String, Dictionary(Of String, clsResourceString))
        Get
            Return mNamespaceResMap
        End Get
    End Property

    Public ReadOnly Property AliasMap As Dictionary(Of String, String)
        Get
            Return mAliasMap
        End Get
    End Property

    Public ReadOnly Property UsingList As List(Of String)
        Get
            Return mUsingList
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when no candidate namespace holds the token. NSpace is ByVal, so assigning
    ''' the matched namespace to it here does not reach the caller.
    ''' </summary>
    Public Function CheckForNamedResource(ByVal NSpace As String, ByVal Token As String) As clsResourceString
        Dim ResStruct As clsResourceString = Nothing

        ' With no namespace given, each imported namespace is tried in list order.
        If String.IsNullOrEmpty(NSpace) Then
            'Check each of our imported namespaces in turn
            For Each NS As String In mUsingList
                If mNamespaceResMap.ContainsKey(NS) Then
                    Dim ResStrDict As Dictionary(Of String, clsResourceString) = mNamespaceResMap.Item(NS)
                    If ResStrDict.ContainsKey(Token) Then
                        Log("Detected {0}.{1} = ""{2}""", NS, Token, ResStrDict.Item(Token).Text)
                        NSpace = NS
                        ResStruct = ResStrDict.Item(Token)
                        Exit For
                    End If
                End If
            Next

        ElseIf mNamespaceResMap.ContainsKey(NSpace) Then
            'Name space is fully qualified
            Dim ResStrDict2 As Dictionary(Of String, clsResourceString) = mNamespaceResMap.Item(NSpace)
            If ResStrDict2.ContainsKey(Token) Then
                Log("Detected {0}.{1} = ""{2}""", NSpace, Token, ResStrDict2.Item(Token).Text)
                ResStruct = ResStrDict2.Item(Token)
            End If

        Else
            'Name space was not found as stated; try an implicit approach
            For Each NS As String In mUsingList
                ' Example: with "App" in the using list and NSpace "Res", the key "App.Res" is
                ' tried.
                Dim ImplicitNSpace As String = NS & "." & NSpace
                If mNamespaceResMap.ContainsKey(ImplicitNSpace) Then
                    Dim ResStrDict As Dictionary(Of String, clsResourceString) = mNamespaceResMap.Item(ImplicitNSpace)
                    If ResStrDict.ContainsKey(Token) Then
                        Log("Detected {0}.{1} = ""{2}""", ImplicitNSpace, Token, ResStrDict.Item(Token).Text)
                        NSpace = ImplicitNSpace
                        ResStruct = ResStrDict.Item(Token)
                        Exit For
                    End If
                End If
            Next
        End If

        Return ResStruct
    End Function


    ''' <summary>
    ''' Example: for source "Res.Title" with "App" imported, "Res" is first looked up unqualified.
    ''' If that fails and a dot follows, the lookup becomes namespace "Res" and token "Title", which
    ''' also tries "App.Res". The next dotted part is added only if that still fails.
    ''' </summary>
    Public Function CheckForNamedResource(ByVal Token As String, ByVal CodeBuf As MyCodeBuffer) As clsResourceString
        Dim NSpace As String = Nothing
        Dim ResStruct As clsResourceString = Nothing
        ResStruct = CheckForNamedResource(NSpace, Token)

        ' AndAlso keeps the buffer from being checked when the plain token already matched.
        If ResStruct Is Nothing AndAlso CodeBuf.CheckNextChar("."c) Then
            'We may have a Namespace or an alias followed by a qualified name (ex.  NAMESPACE.QUALIFIER.TOKEN)
            If mAliasMap.ContainsKey(Token) Then
                'Namespace value was an alias
                Token = mAliasMap.Item(Token)
            End If

            'Go through the qualifiers at least one time
            Do
                'Imbed the existing Token as a namespace
                If String.IsNullOrEmpty(NSpace) Then
                    ' NSpace starts as Nothing, so the first pass through the loop takes this
                    ' branch.
                    NSpace = Token

                Else
                    NSpace &= "." & Token
                End If

                Token = CodeBuf.ExtractAlphaNumericToken()

                'Try the new name space and Token
                ResStruct = CheckForNamedResource(NSpace, Token)
            Loop While ResStruct Is Nothing AndAlso CodeBuf.CheckNextChar("."c)
        End If

        Return ResStruct
    End Function

End Class
