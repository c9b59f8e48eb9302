' Holds the project's languages as a List of MyCultureInfo and keeps them in step with an
' ITranslationStore and the global database. AddToPdb writes the store row, then the Gdb ids, then
' the list entry. RemoveFromPdb removes a language from both the store and the list, and
' InitFromDatabase rebuilds the list from the store's languages. The collection also owns the
' neutral "<base>.resx" ResourceSet and opens or closes it together with each member's
' culture-specific set.
Imports System.IO
Imports System.Resources
Imports System.Globalization
Imports Wintellect.PowerCollections

Friend Class MyCultureInfoCollection
    Inherits List(Of MyCultureInfo)
    Implements IDisposable

    ''' <summary>
    ''' The neutral-language set read from "&lt;base&gt;.resx". Member sets are kept by each
    ''' MyCultureInfo.
    ''' </summary>
    Private mResSet As ResourceSet
    Sub New()
    End Sub

    ''' <summary>
    ''' Disposes only the collection's own neutral set. It does not dispose the member objects.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If mResSet IsNot Nothing Then
            DirectCast(mResSet, IDisposable).Dispose()
            mResSet = Nothing
        End If
    End Sub

    Public ReadOnly Property ResourceSet() As ResourceSet
        Get
            Return mResSet
        End Get
    End Property

    ''' <summary>
    ''' Does nothing when the tag is already present (exact match). It also does nothing when the
    ''' LCID is already present, unless that LCID is &amp;H1000, since several such cultures can
    ''' coexist.
    ''' </summary>
    Public Sub AddToPdb(ByVal mci As MyCultureInfo, Store As ITranslationStore)
        Dim TagToAdd As String

        TagToAdd = mci.CultureInfo.Name
        If Not Me.ExistsByIetfTag(TagToAdd) Then
            If mci.CultureInfo.LCID = &H1000 OrElse Not Me.ExistsByLCID(mci.CultureInfo.LCID) Then
                Dim LCID As Int32
                Dim DisplayName As String

                'First add to summary table
                LCID = mci.GetOrCreateIDForNewLangInProj(Store)
                DisplayName = mci.CultureInfo.DisplayName
                ' The last argument is the current number of project languages, so the new
                ' language goes after the existing ones.
                Store.AddLanguage(TagToAdd, LCID, DisplayName, Store.ProjectLanguages.Count)

                'Now add specific and neutral GDB languages
                mci.AddSpecificAndNeutralToGDB()

                MyBase.Add(mci)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns an existing member matched case-insensitively, or else creates and appends one. An
    ''' unknown tag makes the CultureInfo constructor throw, which is swallowed, so the result is
    ''' Nothing. The store is never touched here.
    ''' </summary>
    Public Function AddIetfTag(ByVal IetfTag As String) As MyCultureInfo
        'Adds the specified culture info to the project
        Dim mci As MyCultureInfo

        mci = Me.GetByIetfTag(IetfTag)
        If mci Is Nothing Then
            Try
                mci = New MyCultureInfo(New CultureInfo(IetfTag))
                MyBase.Add(mci)
            Catch ex As Exception
            End Try
        End If
        Return mci
    End Function

    ''' <summary>
    ''' Returns the first match in list order. AddToPdb lets several members share LCID &amp;H1000.
    ''' </summary>
    Public Function GetByLCID(ByVal LCID As Int32) As MyCultureInfo
        For Each mci As MyCultureInfo In Me
            If mci.CultureInfo.LCID = LCID Then
                Return mci
            End If
        Next mci
        Return Nothing
    End Function

    ''' <summary>
    ''' Case-insensitive, unlike ExistsByIetfTag and RemoveByIetfTag, which need an exact match.
    ''' </summary>
    Public Function GetByIetfTag(ByVal IetfTag As String) As MyCultureInfo
        For Each mci As MyCultureInfo In Me
            If String.Compare(mci.CultureInfo.Name, IetfTag, True) = 0 Then
                Return mci
            End If
        Next mci
        Return Nothing
    End Function

    Public Function ExistsByLCID(ByVal LCID As Int32) As Boolean
        For Each mci As MyCultureInfo In Me
            If mci.CultureInfo.LCID = LCID Then
                Return True
            End If
        Next mci
        Return False
    End Function

    Public Function ExistsByIetfTag(ByVal IetfTag As String) As Boolean
        For Each mci As MyCultureInfo In Me
            If mci.CultureInfo.Name = IetfTag Then
                Return True
            End If
        Next mci
        Return False
    End Function

    Public Sub RemoveByIetfTag(ByVal IetfTag As String)
        Dim MyCI As MyCultureInfo

        MyCI = Nothing
        ' The loop only finds the member and exits, and the removal happens after it ends.
        ' Removing inside the For Each would invalidate the list enumerator.
        For Each mci As MyCultureInfo In Me
            If mci.CultureInfo.Name = IetfTag Then
                MyCI = mci
                Exit For
            End If
        Next mci
        If MyCI IsNot Nothing Then MyBase.Remove(MyCI)
    End Sub

    ''' <summary>
    ''' The store row is removed only if the store knows the tag. The list entry is removed in
    ''' either case.
    ''' </summary>
    Public Sub RemoveFromPdb(TransStore As ITranslationStore, IetfTag As String)
        Dim lang As ILanguage

        lang = TransStore.GetLanguage(IetfTag)
        If lang IsNot Nothing Then
            TransStore.RemoveLanguage(lang)
        End If
        RemoveByIetfTag(IetfTag)
    End Sub

    ''' <summary>
    ''' Uses AddIetfTag, not AddToPdb, so nothing is written back to the store. Tags the runtime
    ''' cannot resolve are skipped. The logged id is the store's value in eight hex digits, for
    ''' example 00010000.
    ''' </summary>
    Public Sub InitFromDatabase(Store As ITranslationStore)
        Dim mci As MyCultureInfo
        Dim LCID As Int32

        Log("Initialising languages collection from project database")
        For Each lang As ILanguage In Store.ProjectLanguages
            mci = Me.AddIetfTag(lang.IetfTag)
            If mci Is Nothing Then Continue For
            LCID = lang.LCID
            mci.AddSpecificAndNeutralToGDB()
            Log("Language={0}, IetfTag {1}, ProjectLanguageID={2:X8}", _
                mci.CultureInfo.DisplayName, lang.IetfTag, LCID)
        Next
    End Sub

    ''' <summary>
    ''' Opens the neutral "&lt;base&gt;.resx" into this collection, then has every member open
    ''' "&lt;base&gt;.&lt;tag&gt;.resx". A member without a file, or one that fails to load, simply
    ''' has no set.
    ''' </summary>
    Public Sub OpenResourceSet(FileNameWithoutExtension As String, tr As System.ComponentModel.Design.ITypeResolutionService)
        'This routine assumes that FileNameWithoutExtension contains the
        'complete path for the English resx file that is the first member
        'of the group.
        Dim ResourceFilename As String
        CloseResourceSet()
        ResourceFilename = FileNameWithoutExtension & ".resx"
        If System.IO.File.Exists(ResourceFilename) Then
            Using resxr As New Resources.ResXResourceReader(ResourceFilename, tr)
                If resxr IsNot Nothing Then
                    resxr.BasePath = System.IO.Path.GetDirectoryName(ResourceFilename)
                    Try
                        mResSet = New ResourceSet(resxr)
                        Log("Resx file opened: {0}", ResourceFilename)
                    Catch ex As Exception
                        mResSet = Nothing
                        Log("Exception reading resx file: {0}", ResourceFilename)
                        Log(ex.GetType.ToString)
                        Log(ex.Message)
                        Log(ex.StackTrace)
                    End Try
                Else
                    Log("Failed to open resx file: {0}", ResourceFilename)
                End If
            End Using
        Else
            Log("Resx file not present: {0}", ResourceFilename)
        End If
        For Each mci As MyCultureInfo In Me
            mci.OpenResourceSet(FileNameWithoutExtension, tr)
        Next
    End Sub

    ''' <summary>
    ''' Closes the neutral set and each member's set, so no ResourceSet stays open afterwards.
    ''' </summary>
    Public Sub CloseResourceSet()
        If mResSet IsNot Nothing Then
            mResSet.Dispose()
            mResSet = Nothing
        End If
        For Each mci As MyCultureInfo In Me
            mci.CloseResourceSet()
        Next
    End Sub

    Public Function AnySelected() As Boolean
        'This function simply determines if any the languages are selected
        For Each mci As MyCultureInfo In Me
            If mci.Selected Then Return True
        Next mci
        Return False
    End Function

    ''' <summary>
    ''' Despite the comment above, this returns the parent tag of the given member, and only when
    ''' that parent is itself in the collection. "pt-BR" gives "pt" only if "pt" is present. The
    ''' result is empty when the tag is absent, the culture is neutral, or its parent is the
    ''' invariant culture.
    ''' </summary>
    Public Function FallBackIetfTag(IetfTag As String) As String
        'Given a parent language ietf tag, this routine finds the 
        'first child language in the project.  If there are no children
        'languages, the empty string is returned.  Note the language
        'corresponding to IetfTag may or may not be present in the 
        'project.
        Dim mci As MyCultureInfo
        Dim ci As CultureInfo
        Dim sParent As String
        Dim sChild As String

        sChild = ""
        mci = Me.GetByIetfTag(IetfTag)
        If mci IsNot Nothing Then
            ci = mci.CultureInfo
            If ci.IsNeutralCulture OrElse ci.Parent Is CultureInfo.InvariantCulture Then
                sChild = ""
            Else
                sParent = mci.CultureInfo.Parent.Name
                If Me.ExistsByIetfTag(sParent) Then sChild = sParent
            End If
        End If
        Return sChild
    End Function

    ''' <summary>
    ''' Collects member tags into a set, so duplicate tags appear only once.
    ''' </summary>
    Public Function TagArray() As [Set](Of String)
        Dim setTags As New Wintellect.PowerCollections.Set(Of String)
        For Each mci As MyCultureInfo In Me
            setTags.Add(mci.IetfTag)
        Next
        Return setTags
    End Function
End Class
