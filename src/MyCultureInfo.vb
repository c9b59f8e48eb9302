' Wraps a CultureInfo with the per-language state the project keeps: how its name is shown, a
' display font, an Excel column, column visibility, selection and filter flags, a resx
' ResourceSet, global-database ids and translator support. The font and column visibility are kept
' in the current-user registry. The constructor reads both, and the Font and ColumnVisible setters
' write them back straight away. The Gdb id fields keep &H1000 until one of the Add…Gdb methods
' fetches rows from gdb. The translator fields are set by the Init methods from the MTIetfTags and
' GTLanguages lists. A ResourceSet opened here belongs to the instance and is released by
' CloseResourceSet or Dispose.
Imports Microsoft.Win32
Imports System.Globalization

Friend Class MyCultureInfo
    Implements IComparable
    Implements IDisposable

    ''' <summary>
    ''' Chooses which CultureInfo name ToString returns, through the shared mNameMode.
    ''' </summary>
    Public Enum enumCultureName As Int32
        cnSystem = 0
        cnEnglish = 1
        cnNative = 2
        cnRfc1766 = 3
    End Enum
    Private mCultureInfo As CultureInfo
    ''' <summary>
    ''' Starts at -1 in the constructor, meaning no column has been assigned yet.
    ''' </summary>
    Private mExcelColumn As Int32
    ''' <summary>
    ''' Holds either the shared DefaultFont or a Font built from the registry or passed to the Font
    ''' setter. Dispose relies on telling these apart.
    ''' </summary>
    Private mFont As System.Drawing.Font
    Private mResSet As Resources.ResourceSet
    ''' <summary>
    ''' A new instance starts unselected but filtered (mFiltered = True).
    ''' </summary>
    Private mSelected As Boolean
    Private mFiltered As Boolean
    ''' <summary>
    ''' This initial value is always replaced in the constructor by the registry lookup.
    ''' </summary>
    Private mColumnVisible As Boolean = True
    Private mDirty As Boolean = False
    Private mMicrosoftTranslatorSupport As Boolean = False
    ''' <summary>
    ''' The Init…TranslatorSupport methods fill this tag and the Google tag with the tag that
    ''' matched, or with the last tag they tried.
    ''' </summary>
    Private mMicrosoftTranslatorIetfTag As String = ""
    Private mGoogleTranslatorSupport As Boolean = False
    Private mGoogleTranslatorIetfTag As String = ""
    ''' <summary>
    ''' Both Gdb ids keep &amp;H1000 until AddToGdb, AddNeutralToGdb or AddSpecificAndNeutralToGDB
    ''' runs. Their getters assert in debug builds that the value is not zero.
    ''' </summary>
    Private mGdbLanguageId As Int32 = &H1000
    Private mGdbNeutralId As Int32 = &H1000
    ''' <summary>
    ''' Subkey of HKEY_CURRENT_USER. Its values are named by culture tag: the font name under the
    ''' tag, and the size under the tag with "size" appended.
    ''' </summary>
    Private Const RegLangFonts As String = "Software\Solritec\LanguageFonts"

    ''' <summary>
    ''' Shared by every instance, so changing it changes what ToString returns for all cultures at
    ''' once.
    ''' </summary>
    Public Shared mNameMode As enumCultureName = enumCultureName.cnSystem

    ''' <summary>
    ''' A single 8-point font shared by every instance that has no stored font. For this reason
    ''' Dispose never disposes it.
    ''' </summary>
    Private Shared DefaultFont As New System.Drawing.Font("MS Sans Serif", 8.0!, System.Drawing.FontStyle.Regular)

    ''' <summary>
    ''' Compares the tag case-insensitively with the names of all cultures the runtime knows, so
    ''' "FR-ca" matches "fr-CA".
    ''' </summary>
    Public Shared Function DoesCultureExist(IetfTag As String) As Boolean
        Return CultureInfo.GetCultures(CultureTypes.AllCultures).Any(Function(culture) [String].Equals(culture.Name, IetfTag, StringComparison.InvariantCultureIgnoreCase))
    End Function

    ''' <summary>
    ''' The order matters here. mFont must hold DefaultFont before GetStoredLanguageFont runs, so
    ''' that a missing registry entry leaves the default in place.
    ''' </summary>
    Sub New(ci As CultureInfo)
        mCultureInfo = ci
        mExcelColumn = -1
        mSelected = False
        mFiltered = True
        mFont = DefaultFont
        GetStoredLanguageFont()
        'AddLanguageColumn will only hide the column if required
        mColumnVisible = Not IsLanguageColumnHidden(mCultureInfo.Name)
    End Sub

    ''' <summary>
    ''' Releases the resource set and any font owned by this instance. The shared DefaultFont is
    ''' only dropped, never disposed, because other instances still use it.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If mResSet IsNot Nothing Then
            DirectCast(mResSet, IDisposable).Dispose()
            mResSet = Nothing
        End If
        If mFont IsNot Nothing Then
            If mFont IsNot DefaultFont Then DirectCast(mFont, IDisposable).Dispose()
            mFont = Nothing
        End If
    End Sub

    Public Property CultureInfo() As CultureInfo
        Get
            Return mCultureInfo
        End Get
        Set(ByVal Value As CultureInfo)
            mCultureInfo = Value
        End Set
    End Property

    ''' <summary>
    ''' The invariant culture always shows the localized "(Default)" text. Any other culture is
    ''' named by mNameMode: for fr-CA, cnRfc1766 gives "fr-CA" and cnEnglish gives "French
    ''' (Canada)".
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim mOut As String
        ' Equals is used instead of Is, so a separately created invariant CultureInfo also counts
        ' as the default.
        If mCultureInfo.Equals(CultureInfo.InvariantCulture) Then
            mOut = ml_string(356, "(Default)")
        Else
            Select Case mNameMode
                Case enumCultureName.cnEnglish
                    mOut = mCultureInfo.EnglishName
                Case enumCultureName.cnSystem
                    mOut = mCultureInfo.DisplayName
                Case enumCultureName.cnRfc1766
                    mOut = mCultureInfo.Name
                Case enumCultureName.cnNative
                    mOut = mCultureInfo.NativeName
                Case Else
                    mOut = "<error in MyCultureInfo.ToString()>"
            End Select
        End If
        Return mOut
    End Function

    Public Property ExcelColumn() As Int32
        Get
            Return mExcelColumn
        End Get
        Set(ByVal Value As Int32)
            mExcelColumn = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter writes the new font to the registry at once. Value must not be Nothing, because
    ''' StoreLanguageFont reads its Name and Size.
    ''' </summary>
    Public Property Font() As System.Drawing.Font
        Get
            Return mFont
        End Get
        Set(ByVal Value As System.Drawing.Font)
            mFont = Value
            StoreLanguageFont()
        End Set
    End Property

    ''' <summary>
    ''' Nothing until OpenResourceSet reads a resx file successfully, and again after
    ''' CloseResourceSet or Dispose.
    ''' </summary>
    Public ReadOnly Property ResourceSet() As Resources.ResourceSet
        Get
            Return mResSet
        End Get
    End Property

    ''' <summary>
    ''' Returns the raw LCID. For a culture whose LCID is &amp;H1000 this is not the id that
    ''' GetOrCreateIDForNewLangInProj assigns in the project.
    ''' </summary>
    Public ReadOnly Property ProjLanguageId() As Int32
        Get
            Return mCultureInfo.LCID
        End Get
    End Property

    Public Property GdbLanguageId() As Int32
        Get
            System.Diagnostics.Debug.Assert(mGdbLanguageId <> 0)
            Return mGdbLanguageId
        End Get
        Set(value As Int32)
            mGdbLanguageId = value
        End Set
    End Property

    ''' <summary>
    ''' AddNeutralToGdb sets this to -1 for the invariant culture.
    ''' </summary>
    Public Property GdbNeutralId() As Int32
        Get
            System.Diagnostics.Debug.Assert(mGdbNeutralId <> 0)
            Return mGdbNeutralId
        End Get
        Set(value As Int32)
            mGdbNeutralId = value
        End Set
    End Property

    Public Property Selected() As Boolean
        Get
            Return mSelected
        End Get
        Set(ByVal Value As Boolean)
            mSelected = Value
        End Set
    End Property

    Public Property Filtered() As Boolean
        Get
            Return mFiltered
        End Get
        Set(ByVal Value As Boolean)
            mFiltered = Value
        End Set
    End Property

    ''' <summary>
    ''' Every set stores the value in the registry. Hiding writes a DWord, and showing deletes the
    ''' value.
    ''' </summary>
    Public Property ColumnVisible() As Boolean
        Get
            Return mColumnVisible
        End Get
        Set(ByVal Value As Boolean)
            mColumnVisible = Value
            HideLanguageColumn(mCultureInfo.Name, Not mColumnVisible)
        End Set
    End Property

    Public Property Dirty() As Boolean
        Get
            Return mDirty
        End Get
        Set(ByVal Value As Boolean)
            mDirty = Value
        End Set
    End Property

    ''' <summary>
    ''' Always DisplayName, whatever mNameMode is set to.
    ''' </summary>
    Public ReadOnly Property VisibleName() As String
        Get
            Return mCultureInfo.DisplayName
        End Get
    End Property

    Public ReadOnly Property IetfTag() As String
        Get
            Return mCultureInfo.Name
        End Get
    End Property

    ''' <summary>
    ''' Returns the parent culture's tag for a specific culture, for example "fr" for "fr-CA". It
    ''' returns an empty string for a neutral culture or one whose parent is the invariant culture.
    ''' </summary>
    Public ReadOnly Property FallbackIetfTag() As String
        Get
            Dim sChild As String
            If mCultureInfo.IsNeutralCulture Then
                sChild = ""
            ElseIf mCultureInfo.Parent Is CultureInfo.InvariantCulture Then
                sChild = ""
            Else
                sChild = mCultureInfo.Parent.Name
            End If

            Return sChild
        End Get
    End Property

    ''' <summary>
    ''' Default property indexed by a project. It works like FallbackIetfTag but returns the parent
    ''' tag only when the project's languages already contain it (exact, case-sensitive match). So
    ''' "fr-CA" gives "fr" only if "fr" is in the project.
    ''' </summary>
    Default Public ReadOnly Property FallbackIetfTagInProject(MLProject As clsProject) As String
        Get
            Dim sChild As String
            If mCultureInfo.IsNeutralCulture Then
                sChild = ""
            ElseIf mCultureInfo.Parent Is CultureInfo.InvariantCulture Then
                sChild = ""
            Else
                Dim sParent As String = mCultureInfo.Parent.Name
                If MLProject.Languages.ExistsByIetfTag(sParent) Then
                    sChild = sParent
                Else
                    sChild = ""
                End If
            End If

            Return sChild
        End Get
    End Property

    Public Property MicrosoftTranslatorSupport() As Boolean
        Get
            Return mMicrosoftTranslatorSupport
        End Get
        Set(value As Boolean)
            mMicrosoftTranslatorSupport = value
        End Set
    End Property

    Public Property MicrosoftTranslatorIetfTag() As String
        Get
            Return mMicrosoftTranslatorIetfTag
        End Get
        Set
            mMicrosoftTranslatorIetfTag = Value
        End Set
    End Property

    Public Property GoogleTranslatorSupport() As Boolean
        Get
            Return mGoogleTranslatorSupport
        End Get
        Set(value As Boolean)
            mGoogleTranslatorSupport = value
        End Set
    End Property

    Public Property GoogleTranslatorIetfTag() As String
        Get
            Return mGoogleTranslatorIetfTag
        End Get
        Set
            mGoogleTranslatorIetfTag = Value
        End Set
    End Property

    ''' <summary>
    ''' Loads "&lt;base&gt;.&lt;tag&gt;.resx". For example, base "Form1" with culture fr-CA reads
    ''' "Form1.fr-CA.resx". A missing file or a read failure leaves ResourceSet as Nothing and
    ''' writes a log entry.
    ''' </summary>
    Public Sub OpenResourceSet(FileNameWithoutExtension As String, tr As System.ComponentModel.Design.ITypeResolutionService)
        Dim ResourceFilename As String
        ' Disposes any earlier set first, so reopening never leaks the old one.
        CloseResourceSet()
        ResourceFilename = FileNameWithoutExtension & "." & mCultureInfo.Name & ".resx"
        If System.IO.File.Exists(ResourceFilename) Then
            Using resxr As New System.Resources.ResXResourceReader(ResourceFilename, tr)
                If resxr IsNot Nothing Then
                    ' Relative file references inside the resx are resolved from the resx file's
                    ' own folder.
                    resxr.BasePath = System.IO.Path.GetDirectoryName(ResourceFilename)
                    Try
                        ' The ResourceSet constructor reads every entry from the reader, so the
                        ' Using block can close the reader afterwards.
                        mResSet = New Resources.ResourceSet(resxr)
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
    End Sub

    Public Sub CloseResourceSet()
        If mResSet IsNot Nothing Then
            mResSet.Dispose()
            mResSet = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Returns the culture's LCID unchanged unless it is &amp;H1000. In that case it makes a
    ''' synthetic id one above the highest project LCID, with &amp;H10000 as the minimum.
    ''' </summary>
    Public Function GetOrCreateIDForNewLangInProj(Store As ITranslationStore) As Int32
        Dim LCID As Int32

        LCID = Me.CultureInfo.LCID
        If LCID = &H1000 Then
            LCID = 0
            ' Scans all project languages for the largest LCID. An empty project leaves this at 0.
            For Each lem As ILanguage In Store.ProjectLanguages
                If lem.LCID > LCID Then LCID = lem.LCID
            Next
            ' Worked example: project LCIDs &H409, &H10000 and &H10003 give &H10004. LCIDs &H409
            ' and &H40C, both below &H10000, give &H10000.
            If LCID >= &H10000 Then
                LCID = LCID + 1
            Else
                LCID = &H10000
            End If
        End If
        Return LCID
    End Function

    ''' <summary>
    ''' Sets only the specific id and leaves GdbNeutralId unchanged. The invariant culture is
    ''' skipped, so its id stays at its current value.
    ''' </summary>
    Public Sub AddToGdb()
        Dim GdbRow As IGdbLanguagesRow

        If Me.CultureInfo IsNot CultureInfo.InvariantCulture Then
            GdbRow = gdb.AddCultureInfoToGlobalDb(Me.CultureInfo)
            mGdbLanguageId = GdbRow.LanguageID
        End If
    End Sub

    ''' <summary>
    ''' For the invariant culture the neutral id becomes -1. A neutral culture, or one directly
    ''' under the invariant culture, records itself. Otherwise the parent culture is added, so
    ''' "de-AT" records the row for "de".
    ''' </summary>
    Public Sub AddNeutralToGdb()
        Dim GdbRow As IGdbLanguagesRow

        If Me.CultureInfo Is CultureInfo.InvariantCulture Then
            mGdbNeutralId = -1
        Else
            If Me.CultureInfo.IsNeutralCulture OrElse Me.CultureInfo.Parent Is CultureInfo.InvariantCulture Then
                GdbRow = gdb.AddCultureInfoToGlobalDb(Me.CultureInfo)
                mGdbNeutralId = GdbRow.LanguageID
            Else
                GdbRow = gdb.AddCultureInfoToGlobalDb(Me.CultureInfo.Parent)
                mGdbNeutralId = GdbRow.LanguageID
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets both ids in one pass and reuses the specific id as the neutral id when no separate
    ''' parent row is needed. So "fr" gets the same id twice, while "fr-CA" gets a second row for
    ''' "fr".
    ''' </summary>
    Public Sub AddSpecificAndNeutralToGDB()
        Dim GdbRow As IGdbLanguagesRow

        ' When gdb has not been created yet, both ids keep their current values, starting at
        ' &H1000.
        If gdb Is Nothing Then
            'At the GDB opening stage of a project load.
        Else
            If Me.CultureInfo IsNot CultureInfo.InvariantCulture Then
                GdbRow = gdb.AddCultureInfoToGlobalDb(Me.CultureInfo)
                mGdbLanguageId = GdbRow.LanguageID
                If Me.CultureInfo.IsNeutralCulture OrElse Me.CultureInfo.Parent Is CultureInfo.InvariantCulture Then
                    mGdbNeutralId = mGdbLanguageId
                Else
                    GdbRow = gdb.AddCultureInfoToGlobalDb(Me.CultureInfo.Parent)
                    mGdbNeutralId = GdbRow.LanguageID
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Looks first for the exact culture tag (case-sensitive) in MTIetfTags, then for the parent
    ''' tag from FallbackIetfTag. Both fields are always assigned. If the service is unavailable,
    ''' support is False and the tag is the culture's own name. If nothing matches, the tag is the
    ''' fallback, which may be empty. Example: "fr-CA" missing but "fr" listed gives True and "fr".
    ''' </summary>
    Public Sub InitMicrosoftTranslatorSupport()
        Dim TagToCheck As String = mCultureInfo.Name
        Dim HasMicrosoftSupport As Boolean = False
        Dim mtTag As String

        If MTStatus = enumMtStatus.mtAvailable Then
            For Each mtTag In MTIetfTags
                If mtTag = TagToCheck Then
                    HasMicrosoftSupport = True
                    Exit For
                End If
            Next
            If Not HasMicrosoftSupport Then
                TagToCheck = Me.FallbackIetfTag
                If TagToCheck.Length > 0 Then
                    For Each mtTag In MTIetfTags
                        If mtTag = TagToCheck Then
                            HasMicrosoftSupport = True
                            Exit For
                        End If
                    Next
                End If
            End If
        End If
        mMicrosoftTranslatorSupport = HasMicrosoftSupport
        mMicrosoftTranslatorIetfTag = TagToCheck
    End Sub

    ''' <summary>
    ''' Works like InitMicrosoftTranslatorSupport but matches against the Code of each entry in
    ''' GTLanguages. Unlike the Microsoft version, it changes neither field when GTStatus is not
    ''' mtAvailable, so earlier values remain.
    ''' </summary>
    Public Sub InitGoogleTranslatorSupport()
        Dim TagToCheck As String = mCultureInfo.Name
        Dim HasGoogleSupport As Boolean = False
        Dim gtLang As Google.Cloud.Translation.V2.Language

        If GTStatus = enumMtStatus.mtAvailable Then
            ' The "fil" and "fil-PH" tags are matched as "tl", and "he" and "he-IL" as "iw". Only
            ' the first attempt uses the remapped code, and the fallback lookup uses
            ' FallbackIetfTag unchanged.
            If TagToCheck = "fil" OrElse TagToCheck = "fil-PH" Then
                TagToCheck = "tl"
            ElseIf TagToCheck = "he" OrElse TagToCheck = "he-IL" Then
                TagToCheck = "iw"
            End If
            For Each gtLang In GTLanguages
                If gtLang.Code = TagToCheck Then
                    HasGoogleSupport = True
                    Exit For
                End If
            Next
            If Not HasGoogleSupport Then
                TagToCheck = Me.FallbackIetfTag
                If TagToCheck.Length > 0 Then
                    For Each gtLang In GTLanguages
                        If gtLang.Code = TagToCheck Then
                            HasGoogleSupport = True
                            Exit For
                        End If
                    Next
                End If
            End If
            ' When neither lookup matches, the stored tag is the fallback tag, which is empty for
            ' neutral cultures.
            mGoogleTranslatorSupport = HasGoogleSupport
            mGoogleTranslatorIetfTag = TagToCheck
        End If
    End Sub

    Private Sub StoreLanguageFont()
        'Stores the language font in the user profile registry with the Iso639
        'as the key.  It allows for errors when the non unicode version of
        'the language font is not stored on the machine.  Two values are
        'stored; the font name is stored with the Iso639 language code as
        'the label, and the size is stored with the Iso639 code appended with
        'size.
        Dim ValueName As String
        Dim ValueFont As String
        Dim ValueSize As Int32
        Dim Reg As RegistryKey

        'Write the font values into the registry
        ValueName = mCultureInfo.Name
        ValueFont = mFont.Name
        ' CreateSubKey opens the key, or creates it if it does not exist yet.
        Reg = Registry.CurrentUser.CreateSubKey(RegLangFonts)
        Reg.SetValue(ValueName, ValueFont)
        ' CInt rounds to the nearest whole point, so 8.25 is stored as 8 and 9.75 as 10.
        ' Fractional sizes do not survive a save and reload.
        ValueSize = CInt(mFont.Size)
        Reg.SetValue(ValueName & "size", ValueSize)
        Reg.Close()
    End Sub

    Private Sub GetStoredLanguageFont()
        'Reads the language font from the user profile registry with the Iso639
        'as the key.  It allows for errors when the non unicode version of
        'the language font is not stored on the machine.  If no font information is
        'found, then mFont is not altered, Else mFont becomes the font from the
        'registry.  If the font is not found on the machine, then the MS Sans Serif
        'font will be used.
        Dim sCultureName, sLcid As String
        Dim lLcid As Int32
        Dim ValueName As String
        Dim FontName As String
        Dim FontSize As Object
        Dim FontHeight As Int32
        Dim Reg As RegistryKey

        sCultureName = mCultureInfo.Name
        lLcid = mCultureInfo.LCID
        sLcid = CStr(lLcid)

        ' The name is looked up first. If it is absent and the LCID is not &H1000, the decimal
        ' LCID string is used instead; for example, LCID 1036 reads values "1036" and "1036size".
        Reg = Registry.CurrentUser.CreateSubKey(RegLangFonts)
        FontName = CStr(Reg.GetValue(sCultureName))
        If FontName Is Nothing Then
            'For backward compatibility
            If lLcid <> &H1000 Then FontName = CStr(Reg.GetValue(sLcid))
        End If
        If FontName IsNot Nothing Then
            'If the font name is present in the registry, then lets see if the
            'size is available.
            FontHeight = 8
            FontSize = Reg.GetValue(sCultureName & "size")
            If FontSize Is Nothing Then
                'For backward compatibility
                If lLcid <> &H1000 Then FontSize = Reg.GetValue(sLcid & "size")
            End If
            ' IsNumeric accepts numeric strings as well as integers. If the conversion fails, the
            ' exception is swallowed and FontHeight stays 8.
            If IsNumeric(FontSize) Then
                Try
                    FontHeight = FontSize
                Catch
                End Try
            End If
            ' A font is built only when a name was found. Without one, mFont keeps whatever the
            ' constructor assigned.
            mFont = New System.Drawing.Font(FontName, FontHeight)
        End If
        Reg.Close()
    End Sub

    Private Function IsLanguageColumnHidden(IetfTag As String) As Boolean
        'Returns True if the column is marked as hidden in the registry.
        'Must check AddInSettings first since this routine 
        'can be called when the validate routine is checking the integrity of
        'the project.

        If AddInSettings Is Nothing Then
            Return False
        Else
            ' The value is a DWord set to 1 by HideLanguageColumn. A missing value reads as the
            ' default 0, so CBool gives False and the column is shown.
            Using Reg As RegistryKey = Registry.CurrentUser.CreateSubKey(AddInSettings.RegKeySettings & "\HiddenLanguageColumns")
                Return CBool(Reg.GetValue(IetfTag, 0))
            End Using
        End If
    End Function

    Private Sub HideLanguageColumn(IetfTag As String, HideColumn As Boolean)
        'Changes the hidden setting in the registry
        'for the column with
        'IetfTag
        Dim Reg As RegistryKey

        If AddInSettings Is Nothing Then
            'Do nothing
        Else
            Reg = Registry.CurrentUser.CreateSubKey(AddInSettings.RegKeySettings & "\HiddenLanguageColumns")
            ' Showing deletes the value rather than writing 0. Passing False means no error occurs
            ' if the value is already absent.
            If HideColumn Then
                Reg.SetValue(IetfTag, 1, RegistryValueKind.DWord)
            Else
                Reg.DeleteValue(IetfTag, False)
            End If
            Reg.Close()
        End If
    End Sub

    ''' <summary>
    ''' Orders instances by DisplayName using String.CompareTo, which is a current-culture
    ''' comparison. A default sort of these objects therefore sorts by display name. obj is expected
    ''' to be a MyCultureInfo.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Dim ci As MyCultureInfo
        ci = obj
        Return mCultureInfo.DisplayName.CompareTo(ci.CultureInfo.DisplayName)
    End Function
End Class
