#If DEBUG Then
Option Explicit On
Option Strict On
#End If
Imports MultiLangUtil
Imports System.Text
Imports System.Text.RegularExpressions
Imports MultiLang.clsStringTables

Partial Class clsRcFile

#Region "members"


#End Region


#Region "Checking resources"


    ''' <summary>
    ''' Just goes through the C++ file and detects which resources there are and in which language they are
    ''' regardless if they appear in the DB or if they appear in the computed resource list
    ''' </summary>
    ''' <param name="FileName"></param>
    ''' <remarks></remarks>
    Private Sub CheckMissingLanguageResources(FileName As String)

        ' Language is _ALWAYS_ the one currently selected in the combo box.

        Dim str As String
        Dim WholeMissingResults As New vmMissingUnmanagedResources

        Dim ResDict As New SortedDictionary(Of String, List(Of Integer))

        Try
            ' Encoding.Default is used only when the file has no byte order mark, because
            ' detection is switched on.
            Using mReader As New IO.StreamReader(FileName, Encoding.Default, True)
                Dim IsCurrentLanguageID As Integer = -1
                Dim mCurrentLanguage As Globalization.CultureInfo = Nothing

                Dim BlockLevel As Integer = 0
                Dim ResourceText As String = ""

                Dim TestLine As MatchCollection = Nothing
                Dim LineNumber As Integer = 0
                Dim BlocksIndex As Integer = 0

                ' Only primary templates whose type gets a localized copy are checked.
                ' PrimaryTemplates is Nothing until CreatePhaseTwoLists has run, and using it
                ' earlier throws into the Catch below.
                For Each Res As String In mTemplateMap.PrimaryTemplates.Keys
                    If LocalizedCopyOf(mTemplateMap.PrimaryTemplates(Res).ResourceType) Then
                        Log("Checking resource {0}", Res)
                        ResDict.Add(Res, New List(Of Integer))
                    Else
                        Log("Not checking resource {0}", Res)
                    End If
                Next

                ' The last pass reads Nothing. It still advances LineNumber and may change
                ' block, but it parses no tokens.
                Do
                    str = mReader.ReadLine()
                    LineNumber += 1
                    ' Have we crossed a block line number?
                    Dim NextBlocksIndex As Integer = BlocksIndex + 1
                    ' The scan moves forward at most one block per line read, and only once
                    ' LineNumber reaches that block's start line, so mBlockList must be in
                    ' ascending Line order for languages to follow the file.
                    If NextBlocksIndex < mBlockList.Count AndAlso LineNumber >= mBlockList(NextBlocksIndex).Line Then

                        BlocksIndex = NextBlocksIndex

                        ' CultureInfo is compared by reference, so the LCID is recomputed only
                        ' when the block holds a different instance. A block with no culture
                        ' gives LCID 0, the same value AddTemplate uses for a template with no
                        ' culture.
                        If mCurrentLanguage IsNot mBlockList(BlocksIndex).ci Then
                            mCurrentLanguage = mBlockList(BlocksIndex).ci
                            IsCurrentLanguageID = If(mCurrentLanguage Is Nothing, 0, mCurrentLanguage.LCID)
                        End If
                    End If

                    If str IsNot Nothing Then
                        ' The first token is tested against block delimiters and the second
                        ' against resource type keywords. For example, "IDR_MAINFRAME MENU"
                        ' yields "IDR_MAINFRAME" followed by "MENU".
                        TestLine = RegExTokens.Matches(str)

                        If TestLine.Count >= 1 Then
                            Select Case TestLine(0).Value

                                Case "BEGIN", "{"
                                    BlockLevel += 1
                                Case "END", "}"
                                    ' The level never goes below zero, so a stray END cannot
                                    ' push later top-level resources out of the BlockLevel = 0
                                    ' test.
                                    If BlockLevel > 0 Then
                                        BlockLevel -= 1
                                    End If
                                Case Else

                                    If TestLine.Count >= 2 Then
                                        Select Case TestLine(1).Value

                                            Case "DIALOG", "DIALOGEX", "MENU", "MENUEX", "ACCELERATORS", "RCDATA", _
                                                     "TOOLBAR", "BITMAP", "CURSOR", "FONT", "HTML", "ICON", "MESSAGETABLE", _
                                                     "RT_RIBBON_XML", "28", "CODE", "TYPELIB", "FILE", "PNG", _
                                                     "RT_MANIFEST"
                                                ' I think ACCELERATORS is a resource linked to only one place and cannot be duplicated

                                                If BlockLevel = 0 Then
                                                    ' This key must have the same "TYPE:ID" form that
                                                    ' AddTemplate builds, or the ResDict lookup never
                                                    ' matches. For example, "IDD_ABOUT DIALOGEX 0, 0,
                                                    ' 200, 100" gives "DIALOGEX:IDD_ABOUT". Only lines
                                                    ' at block level 0 count, so tokens inside a
                                                    ' BEGIN/END body are not taken as resource headers.
                                                    Dim ResourceModule As String = String.Format("{0}:{1}", TestLine(1).Value, TestLine(0).Value)

                                                    ' Resources found while no language block is in
                                                    ' effect are not recorded for any language.
                                                    If mCurrentLanguage IsNot Nothing Then
                                                        If ResDict.ContainsKey(ResourceModule) Then
                                                            ' A resource that appears twice in one language is
                                                            ' recorded once, so the later missing-language check
                                                            ' sees each language at most once.
                                                            If Not ResDict(ResourceModule).Contains(IsCurrentLanguageID) Then
                                                                Log("Resource {0,40} Language {1,8} : Detected", ResourceModule, mCurrentLanguage.Name)
                                                                ResDict(ResourceModule).Add(IsCurrentLanguageID)
                                                            Else
                                                                Log("Resource {0,40} Language {1,8} : Already detected", ResourceModule, mCurrentLanguage.Name)
                                                            End If
                                                        Else
                                                            Log("Resource {0,40} not defined in ResourceLanguages table", ResourceModule)
                                                        End If
                                                    End If
                                                End If
                                        End Select
                                    End If

                            End Select

                        End If
                    End If
                Loop While str IsNot Nothing

                ' Every project language is checked against every recorded resource. With 3
                ' resources and 2 languages, a resource found only in one language adds one
                ' missing entry.
                For Each li As ILanguage In mMLProject.TranslationStore.ProjectLanguages
                    Dim LCID As Integer = li.LCID
                    For Each resource_lcid As KeyValuePair(Of String, List(Of Integer)) In ResDict
                        If Not resource_lcid.Value.Contains(LCID) Then

                            Log("Resource {0} language {1} missing", resource_lcid.Key, li.Name)

                            WholeMissingResults.MissingResources.Add(New ResourceAndLanguage With {.Resource = resource_lcid.Key, .Language = li.Name})
                        End If
                    Next
                Next

                ' Lets check if anything is missing.
                If WholeMissingResults.MissingResources.Count > 0 Then

                    ' launch dialog for input to missing resources.
                    modWpfWindows.ShowMissingUnmanagedResources(WholeMissingResults)

                    ' The project is marked changed only when the dialog leaves OK in the view
                    ' model's Result.
                    If WholeMissingResults.Result = DialogResult.OK Then
                        mMLProject.Dirty = True
                    End If

                End If

            End Using

        Catch ex As Exception
            ' Any exception raised anywhere in the procedure ends up here, not only a failure
            ' to open the file. It is logged with its message and not rethrown, so the scan goes on.
            Log("Failed to check resources in file {0}: {1}", FileName, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Tells whether a resource of the given type gets a localized copy for each language
    ''' </summary>
    ''' <param name="ResourceType"></param>
    ''' <remarks></remarks>
    Private Function LocalizedCopyOf(ResourceType As String) As Boolean
        Select Case ResourceType
            ' Dialogs and menus always get a localized copy and do not depend on any setting.
            Case "DIALOG", "DIALOGEX", "MENU", "MENUEX"
                Return True
            Case "ACCELERATORS"
                Return CppMfcSettings.mLocalizedCopyOf_ACCELERATORS
            Case "BITMAP"
                Return CppMfcSettings.mLocalizedCopyOf_BITMAP
            Case "CURSOR"
                Return CppMfcSettings.mLocalizedCopyOf_CURSOR
            Case "FONT"
                Return CppMfcSettings.mLocalizedCopyOf_FONT
            Case "HTML"
                Return CppMfcSettings.mLocalizedCopyOf_HTML
            Case "ICON"
                Return CppMfcSettings.mLocalizedCopyOf_ICON
            Case "MESSAGETABLE"
                Return CppMfcSettings.mLocalizedCopyOf_MESSAGETABLE
            ' The numeric type "28" is treated the same as RT_RIBBON_XML.
            Case "RT_RIBBON_XML", "28"
                Return CppMfcSettings.mLocalizedCopyOf_RT_RIBBON_XML
            Case "CODE"
                Return CppMfcSettings.mLocalizedCopyOf_CODE
            Case "TYPELIB"
                Return CppMfcSettings.mLocalizedCopyOf_TYPELIB
            Case "FILE"
                Return CppMfcSettings.mLocalizedCopyOf_FILE
            Case "PNG"
                Return CppMfcSettings.mLocalizedCopyOf_PNG
            Case "RCDATA"
                Return CppMfcSettings.mLocalizedCopyOf_RCDATA
            Case "RT_MANIFEST"
                Return CppMfcSettings.mLocalizedCopyOf_RT_MANIFEST
            Case "TOOLBAR"
                Return CppMfcSettings.mLocalizedCopyOf_TOOLBAR
            ' A type not listed here is treated as localized.
            Case Else
                Return True
        End Select
    End Function

#End Region

#Region "Lexical Analysis"


    ''' <summary>
    ''' Blocks are ifdefs to conditional compiling in the rc file
    ''' Their Line, Language, etc describes the NEXT section in the file
    ''' </summary>
    ''' <remarks></remarks>
    Private Class BlockInfo
        ''' <summary>
        ''' Type, ci and Level describe the section that starts at Line and runs until the next
        ''' block's Line.
        ''' </summary>
        Friend Type As BlockType
        Friend Line As Integer 'First line we belong to
        Friend ci As Globalization.CultureInfo
        Friend Level As Integer

        Friend LineText As String

        Friend Sub New(NewType As BlockType,
                       NewLine As Integer,
                       NewCi As Globalization.CultureInfo,
                       NewLevel As Integer, NewLineText As String)
            Type = NewType
            Line = NewLine
            ci = NewCi
            Level = NewLevel
            LineText = NewLineText
        End Sub
    End Class

#End Region

#Region "Resource Templates and Maps"

    Private Class ResourceTemplate
        Friend ResourceID As String 'unique resourceID
        Friend ResourceType As String ' this is a reference to the table ResourceTypes text "DIALOG"
        Friend Localizable As Boolean
        ' When Localizable, what is its culture
        Friend Template As String
        Friend ci As Globalization.CultureInfo

        Friend Sub New(NewResourceID As String,
                   NewResourceType As String,
                   NewLocalizable As Boolean,
                   NewTemplate As String,
                   NewCi As Globalization.CultureInfo)
            ResourceID = NewResourceID
            ResourceType = NewResourceType
            Localizable = NewLocalizable
            Template = NewTemplate
            ci = NewCi
        End Sub
    End Class

    Private Class LCIDTemplateMap
        Inherits Dictionary(Of Integer, ResourceTemplate)
        Public Sub New()
            MyBase.New()
        End Sub

    End Class

    Private Class KeyTemplateMap
        Inherits SortedDictionary(Of String, ResourceTemplate)
        Public Sub New()
            MyBase.New()
        End Sub
    End Class
    ''' <summary>
    ''' A map of maps. This class bundles and abstracts the double map away.
    ''' The hexadecimal resource number (as a key) ' directly gives a LCIDTemplateMap
    ''' From which each template can be reached by its LCID
    ''' Then, for convenience, a reverse is extracted with the default language, first LCID ' and all the others.
    ''' </summary>
    ''' <remarks></remarks>
    Private Class TwoLevelTemplateMap
        Inherits SortedDictionary(Of String, LCIDTemplateMap)
        Dim mMLProject As clsProject
        Dim PhaseTwo As Boolean = False
        Dim mPrimary As KeyTemplateMap = Nothing
        Dim mSecondary As List(Of ResourceTemplate) = Nothing
        ''' <summary>
        ''' This is phase one. We are just making sense of what exists in the RC file.
        ''' The idea is to eventually compact the lists into two lists:
        ''' 1) the default language for all resources
        ''' 2) the list of additional languages that must be passed through the existing file.
        ''' from this we can plan the actual generation of the RC file.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New(MLProject As clsProject)
            MyBase.New()
            mMLProject = MLProject
        End Sub

        ''' <summary>
        ''' This is Nothing until CreatePhaseTwoLists has been called.
        ''' </summary>
        ReadOnly Property PrimaryTemplates As KeyTemplateMap
            Get
                Return mPrimary
            End Get
        End Property

        ReadOnly Property SecondaryTemplates As List(Of ResourceTemplate)
            Get
                Return mSecondary
            End Get
        End Property

        ''' <summary>
        ''' The first template stored for a key and LCID is kept. Later duplicates are logged
        ''' and dropped.
        ''' </summary>
        Public Overloads Sub AddTemplate(Key As String, LCID As Integer, rt As ResourceTemplate)
            If Not MyBase.ContainsKey(Key) Then
                MyBase.Item(Key) = New LCIDTemplateMap
            End If
            ' it may not be correct to trust the file to not contain duplicated translations.
            If MyBase.Item(Key).ContainsKey(LCID) Then
                Log("Template already exists for Key {0} and LCID {1}", Key, LCID)
            Else
                MyBase.Item(Key).Item(LCID) = rt
            End If
        End Sub

        Public Overloads Sub AddTemplate(ResourceCulture As Globalization.CultureInfo,
                          ResourceID As String,
                          ResourceType As String,
                          Localizable As Boolean,
                          CurrentTemplate As String)
            Dim mkey As String = String.Format("{0}:{1}", ResourceType, ResourceID)
            ' A template with no culture is stored under LCID 0, which CreatePhaseTwoLists
            ' prefers as the default.
            Dim LCID As Integer = If(ResourceCulture Is Nothing, 0, ResourceCulture.LCID)

            Dim rt As New ResourceTemplate(ResourceID, ResourceType, Localizable, CurrentTemplate, ResourceCulture)
            AddTemplate(mkey, LCID, rt)
        End Sub

        Sub CreatePhaseTwoLists()
            mPrimary = New KeyTemplateMap
            mSecondary = New List(Of ResourceTemplate)
            For Each mKey As String In Me.Keys
                Dim pm As LCIDTemplateMap = MyBase.Item(mKey)
                ' select the default language that we will be using in the absence of this translation in the rest of the project:
                Dim defaultrt As ResourceTemplate = Nothing
                ' The default is chosen in this order: the language-neutral template (LCID 0),
                ' then the project's original language, then whichever template pm.Values
                ' yields first. pm is never empty, because AddTemplate always stores an entry
                ' right after creating the map.
                If pm.ContainsKey(0) Then
                    defaultrt = pm.Item(0)
                ElseIf pm.ContainsKey(mMLProject.OriginalLanguageID) Then
                    defaultrt = pm.Item(mMLProject.OriginalLanguageID)
                Else
                    defaultrt = pm.Values.First
                End If

                mPrimary.Add(mKey, defaultrt)
                ' And add everything else.
                mSecondary.AddRange(pm.Values.Where(Function(x) x IsNot defaultrt))
            Next
            ' Each call builds fresh primary and secondary lists from the current contents,
            ' replacing any lists from an earlier call.
            PhaseTwo = True
        End Sub
    End Class

#End Region

#Region "Enumerations"

    Private Enum enumSection As Integer
        Symbols = 0
        Dialog = 1
        None = 2
    End Enum

    Private Enum BlockType As Integer
        HashIf = 0
        HashEndIf = 1
        Language = 2
        Content = 3
        CommentsOnly = 4
        None = 5
    End Enum

#End Region


End Class
