' Holds the per-project localization settings and state for one project and opens the store behind
' them. Most setters follow one pattern: they compare with the backing field, store the new value,
' write it to mProjectInfo as a named attribute unless mEditMode is set, and then raise
' PropertyChanged for the property and for every derived property whose getter reads the same
' field. Derived read-only properties such as GenerateMultilangResx, ProjectType and the *Enabled
' flags are computed from the project-kind fields (managed, WPF, web, Windows Store) each time
' they are read. OpenDataStore finds or creates the store and assigns mProjectInfo and
' mTranslationStore. Most persisting setters use mProjectInfo without a null check, so they expect
' OpenDataStore to have run first.
Option Strict On
Option Explicit On

Imports System.ComponentModel

Imports EnvDTE
Imports EnvDTE80

Imports MultiLangUtil

Partial Friend Class clsProject
    Implements IDisposable, INotifyPropertyChanged, IEditableObject

#Region "*** Properties ***"

#Region "*** Properties - introduced by MultiLang  ***"

    ''' <summary>
    ''' Loads the original culture on first read by calling GetOriginalLanguage, then returns the
    ''' cached mOriginalCulture on later reads. OriginalLanguageID and OriginalCultureInfo read the
    ''' same field but do not trigger this load.
    ''' </summary>
    Public ReadOnly Property OriginalLanguage() As MyCultureInfo
        Get
            '---------------------------------------------------------------------
            '   Set an empty option 
            '---------------------------------------------------------------------
            If (mOriginalCulture Is Nothing) Then
                ' Receives the second result of GetOriginalLanguage, which this getter does not
                ' use.
                Dim bDummy As Boolean = False

                ' After this call the field is returned as it is, so the result can still be
                ' Nothing if the call did not set it.
                Me.GetOriginalLanguage(False, bDummy)
            End If
            '---------------------------------------------------------------------
            '   Return the CultureInfo class responsible for this LanguageGridRow
            '---------------------------------------------------------------------
            Return mOriginalCulture

        End Get
    End Property

    ''' <summary>
    ''' An explicitly assigned CultureInfo takes precedence over the one held by mOriginalCulture.
    ''' When neither is available the getter returns Nothing. Assigning Nothing brings back the
    ''' fallback to mOriginalCulture.
    ''' </summary>
    Public Property OriginalCultureInfo As System.Globalization.CultureInfo
        Get
            If Not (mOriginalCultureInfo Is Nothing) Then
                Return mOriginalCultureInfo
            ElseIf Not (mOriginalCulture Is Nothing) Then
                Return mOriginalCulture.CultureInfo
            Else
                Return Nothing
            End If
        End Get
        Set(value As System.Globalization.CultureInfo)
            mOriginalCultureInfo = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the project language ID of the original language
    ''' </summary>
    ''' <value>Project language ID of the original language</value>
    Public ReadOnly Property OriginalLanguageID() As Integer
        Get
            ' Reads mOriginalCulture directly, with no on-demand load. It therefore depends on
            ' that field already being set, for example by an earlier read of OriginalLanguage.
            Return mOriginalCulture.ProjLanguageId
        End Get
    End Property

    ''' <summary>
    ''' Gets the ietf tag of the original language
    ''' </summary>
    ''' <value>ietf tag of the original language</value>
    Public ReadOnly Property OriginalIetfTag() As String
        Get
            Return mOriginalIetfTag
        End Get
    End Property
    ''' <summary>
    ''' Gets the property, if the original language is already defined
    ''' </summary>
    ''' <value>true, if original language is defined, else false</value>
    Public ReadOnly Property OriginalLanguageDefined() As Boolean
        Get
            ' The answer depends only on the IETF tag field, not on mOriginalCulture. Both Nothing
            ' and an empty tag count as "not defined".
            Return Not String.IsNullOrEmpty(mOriginalIetfTag)
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the value of 'Dirty'
    ''' </summary>
    ''' <value>new 'Dirty' value</value>
    Public Property Dirty() As Boolean
        Get
            Return mDirty
        End Get
        Set(ByVal value As Boolean)
            ' Unlike most setters here, Dirty writes its attribute even while mEditMode is set. It
            ' raises no PropertyChanged.
            If (Me.mDirty <> value) Then
                Me.mDirty = value
                mProjectInfo.SetBooleanAttribute("Dirty", mDirty)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the Hide Comment Strings
    ''' </summary>
    ''' <value>new Hide Comment Strings</value>
    Public Property MlHideCommentString() As String
        Get
            Return mMlHideString
        End Get
        Set(value As String)
            ' Visual Basic string equality treats Nothing and "" as equal. Assigning "" while the
            ' field is Nothing is therefore a no-op, and nothing is persisted.
            If value = mMlHideString Then
                Return
            Else
                mMlHideString = value
                ' While mEditMode is set, the new value stays only in the field and is not written
                ' to the project info store here.
                If Not mEditMode Then
                    mProjectInfo.SetStringAttribute("MlHideCommentString", mMlHideString)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Raises PropertyChanged only on a real change, so assigning the current value again neither
    ''' persists nor notifies.
    ''' </summary>
    Public Property SupportControls() As Boolean
        Get
            Return mSupportControls
        End Get
        Set(ByVal value As Boolean)
            If (mSupportControls <> value) Then
                mSupportControls = value
                If Not mEditMode Then
                    mProjectInfo.SetBooleanAttribute("SupportControls", mSupportControls)
                End If

                Me.NotifyPropertyChanged("SupportControls")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the value of 'SupportSourceCode'
    ''' </summary>
    ''' <value>new 'SupportSourceCode' value</value>
    Public Property SupportSourceCode() As Boolean
        Get
            Return mSupportSourceCode
        End Get
        Set(ByVal value As Boolean)
            If (mSupportSourceCode <> value) Then
                mSupportSourceCode = value
                If Not mEditMode Then
                    ' The attribute is named "SupportSource", not "SupportSourceCode". Any code
                    ' that reads it back must use this key.
                    mProjectInfo.SetBooleanAttribute("SupportSource", mSupportSourceCode)
                End If
                Me.NotifyPropertyChanged("SupportSourceCode")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the value of 'AlwaysRescanControls'
    ''' </summary>
    ''' <value>new 'AlwaysRescanControls' value</value>
    Public Property AlwaysRescanControls() As Boolean
        Get
            Return Me.mAlwaysRescanControls
        End Get
        Set(ByVal value As Boolean)
            ' The rescan flags persist like the other settings but raise no PropertyChanged, so
            ' bound views are not told of changes made from code.
            If (Me.mAlwaysRescanControls <> value) Then
                mAlwaysRescanControls = value
                If Not mEditMode Then
                    mProjectInfo.SetBooleanAttribute("AlwaysRescanControls", mAlwaysRescanControls)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the value of 'AlwaysRescanSource'
    ''' </summary>
    ''' <value>new 'AlwaysRescanSource' value</value>
    Public Property AlwaysRescanSource() As Boolean
        Get
            Return Me.mAlwaysRescanSource
        End Get
        Set(ByVal value As Boolean)
            If (Me.mAlwaysRescanSource <> value) Then
                Me.mAlwaysRescanSource = value
                If Not mEditMode Then
                    mProjectInfo.SetBooleanAttribute("AlwaysRescanSource", mAlwaysRescanSource)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Besides its own name, this setter notifies GenerateMultilangResx and
    ''' GenerateMultilangResxEnabled, because both getters branch on mAlternativeSupport.
    ''' </summary>
    Public Property AlternativeSupport() As Boolean
        Get
            Return mAlternativeSupport
        End Get

        Set(value As Boolean)
            If (mAlternativeSupport <> value) Then
                mAlternativeSupport = value
                If Not mEditMode Then
                    mProjectInfo.SetBooleanAttribute("AlternativeSupport", mAlternativeSupport)
                End If
                NotifyPropertyChanged("AlternativeSupport")
                NotifyPropertyChanged("GenerateMultilangResx")
                NotifyPropertyChanged("GenerateMultilangResxEnabled")
            End If
        End Set
    End Property

    ''' <summary>
    ''' NativeSupport has no field of its own. It is the inverse of mAlternativeSupport, so setting
    ''' it goes through AlternativeSupport's persistence and notifications.
    ''' </summary>
    Public Property NativeSupport() As Boolean
        Get
            Return Not mAlternativeSupport
        End Get
        Set(value As Boolean)
            AlternativeSupport = Not value
        End Set
    End Property


    Public Property RuntimeSwitching() As Boolean
        Get
            Return Me.mRuntimeSwitching
        End Get
        Set(ByVal value As Boolean)
            ' This flag, like UsesInfragistics, UsesTelerik and UsesJavaScript, is written to
            ' mProjectInfo whether or not mEditMode is set.
            If (mRuntimeSwitching <> value) Then
                Me.mRuntimeSwitching = value
                mProjectInfo.SetBooleanAttribute("RuntimeSwitching", mRuntimeSwitching)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The getter returns False whatever is stored. The setter still updates mScanInitComp and,
    ''' outside edit mode, the "ScanInitializeComponents" attribute.
    ''' </summary>
    Public Property ScanInitializeComponents() As Boolean
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
            '-----------------------------------------------------------------------
            '   We always use implicit scan
            '-----------------------------------------------------------------------
            If (mScanInitComp <> value) Then
                mScanInitComp = value
                If Not mEditMode Then
                    mProjectInfo.SetBooleanAttribute("ScanInitializeComponents", mScanInitComp)
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the value of 'MfcSatelliteDlls'
    ''' </summary>
    ''' <value>new 'MfcSatelliteDlls' value</value>
    Public Property MfcSatelliteDlls() As Boolean
        Get
            Return mMfcSatelliteDlls
        End Get
        Set(ByVal value As Boolean)
            If (mMfcSatelliteDlls <> value) Then
                mMfcSatelliteDlls = value
                If Not mEditMode Then
                    mProjectInfo.SetBooleanAttribute("MfcSatelliteDlls", mMfcSatelliteDlls)
                End If
                Me.NotifyPropertyChanged("MfcSatelliteDlls")
            End If
        End Set
    End Property

    Public Property GenerateMfcSatelliteDlls() As Boolean
        Get
            Return mGenerateMfcSatelliteDlls
        End Get
        Set(value As Boolean)
            ' Raises PropertyChanged after persisting, so listeners see the stored value.
            If (value <> mGenerateMfcSatelliteDlls) Then
                mGenerateMfcSatelliteDlls = value
                If Not mEditMode Then
                    mProjectInfo.SetBooleanAttribute("GenerateMfcSatelliteDlls", mGenerateMfcSatelliteDlls)
                End If
                Me.NotifyPropertyChanged("GenerateMfcSatelliteDlls")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Persists without raising PropertyChanged.
    ''' </summary>
    Public Property MfcPerLanguageRcFile() As Boolean
        Get
            Return mMfcPerLanguageRcFile
        End Get
        Set(value As Boolean)
            If (value <> mMfcPerLanguageRcFile) Then
                mMfcPerLanguageRcFile = value
                If Not mEditMode Then
                    mProjectInfo.SetBooleanAttribute("MfcPerLanguageRcFile", mMfcPerLanguageRcFile)
                End If
            End If
        End Set
    End Property

    Public Property UsesInfragistics() As Boolean
        Get
            Return mUsesInfragistics
        End Get
        Set(ByVal value As Boolean)
            ' Persisted even in edit mode.
            If (mUsesInfragistics <> value) Then
                mUsesInfragistics = value
                mProjectInfo.SetBooleanAttribute("UsesInfragistics", mUsesInfragistics)
            End If
        End Set
    End Property

    Public Property UsesTelerik() As Boolean
        Get
            Return mUsesTelerik
        End Get
        Set(ByVal value As Boolean)
            ' Persisted even in edit mode.
            If (mUsesTelerik <> value) Then
                mUsesTelerik = value
                mProjectInfo.SetBooleanAttribute("UsesTelerik", mUsesTelerik)
            End If
        End Set
    End Property

    Public Property UsesJavaScript() As Boolean
        Get
            Return mUsesJavaScript
        End Get
        Set(ByVal value As Boolean)
            ' Persisted even in edit mode.
            If (mUsesJavaScript <> value) Then
                mUsesJavaScript = value
                mProjectInfo.SetBooleanAttribute("UsesJavaScript", mUsesJavaScript)
            End If
        End Set
    End Property

    Public Property ResxForOriginalLang() As Boolean
        Get
            Return mResxForOriginalLang
        End Get
        Set(value As Boolean)
            ' Persists only outside edit mode and raises no PropertyChanged.
            If (value <> mResxForOriginalLang) Then
                mResxForOriginalLang = value
                If Not mEditMode Then
                    mProjectInfo.SetBooleanAttribute("ResxForOriginalLang", mResxForOriginalLang)
                End If
            End If
        End Set
    End Property

    Public Property MfcSatForOriginalLang() As Boolean
        Get
            Return mMfcSatForOriginalLang
        End Get
        Set(value As Boolean)
            If (value <> mMfcSatForOriginalLang) Then
                mMfcSatForOriginalLang = value
                If Not mEditMode Then
                    mProjectInfo.SetBooleanAttribute("MfcSatForOriginalLang", mMfcSatForOriginalLang)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only managed projects can change ResxForOriginalLang. ManagedCode's setter notifies this
    ''' property when mManagedCode changes.
    ''' </summary>
    Public ReadOnly Property ResxForOriginalLangEnabled As Boolean
        Get
            If mManagedCode Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' The checks run in order and the first match wins. For example, a Windows Store app gives
    ''' False even with named resources. A WPF project with NamedResources gives True before the
    ''' managed check is reached.
    ''' </summary>
    Public Property GenerateMultilangResx() As Boolean
        Get
            If mWindowsStoreApp Then
                Return False

            ElseIf mWPFProject AndAlso mSourceCodeSupport = enumSourceCodeSupport.NamedResources Then
                Return True

            ElseIf Not mManagedCode Then
                Return False

            ElseIf mAlternativeSupport Then
                ' Alternative support forces .resx generation for managed projects, whatever the
                ' stored flag says.
                Return True

            ElseIf mSourceCodeSupport = enumSourceCodeSupport.NamedResources Then
                Return True

            Else
                ' Only here does the stored flag matter. Example: a managed Windows Forms project
                ' with MLString support and native support returns mGenerateMultilangResx as
                ' stored.
                Return mGenerateMultilangResx

            End If
        End Get
        Set(value As Boolean)
            ' The comparison is against the stored field, not the getter's result. Assigning while
            ' a forced case applies still stores and persists the value, and it takes effect once
            ' the forcing condition no longer holds.
            If (mGenerateMultilangResx <> value) Then
                mGenerateMultilangResx = value
                If Not mEditMode Then
                    mProjectInfo.SetBooleanAttribute("GenerateMultilangResx", mGenerateMultilangResx)
                End If
                NotifyPropertyChanged("GenerateMultilangResx")
            End If
        End Set
    End Property

    ''' <summary>
    ''' False for WPF, unmanaged, alternative-support and named-resource projects, so only the
    ''' remaining managed projects may edit the stored flag. WPF is disabled even in the cases where
    ''' the getter falls through to the stored value.
    ''' </summary>
    Public ReadOnly Property GenerateMultilangResxEnabled() As Boolean
        Get
            If mWPFProject Then
                Return False

            ElseIf Not mManagedCode Then
                Return False

            ElseIf mAlternativeSupport Then
                Return False

            ElseIf mSourceCodeSupport = enumSourceCodeSupport.NamedResources Then
                '-------------------------------------------------------------------
                '   For 'Named Resources' GenerateMultilangResx  is always TRUE
                '-------------------------------------------------------------------
                Return False

            Else
                Return True

            End If
        End Get
    End Property

    Public ReadOnly Property WebProject() As Boolean
        Get
            Return mWebProject
        End Get
    End Property

    Public ReadOnly Property WebSite() As Boolean
        Get
            Return mWebSite
        End Get
    End Property

    Public ReadOnly Property WebAppCommon() As Boolean
        Get
            Return mWebAppCommon
        End Get
    End Property

    Public ReadOnly Property WebApplication() As Boolean
        Get
            Return mWebApplication
        End Get
    End Property

    Public ReadOnly Property AspNetCore() As Boolean
        Get
            Return mAspNetCore
        End Get
    End Property

    ''' <summary>
    ''' The setter can only switch WPF on: assigning False leaves mWPFProject unchanged. Nothing is
    ''' persisted or notified.
    ''' </summary>
    Public Property WPFProject() As Boolean
        Get
            Return mWPFProject
        End Get
        Set(value As Boolean)
            If value Then
                mWPFProject = True
            End If
        End Set
    End Property

    Public ReadOnly Property SilverlightProject() As Boolean
        Get
            Return mSilverlightProject
        End Get
    End Property

    Public ReadOnly Property WindowsStoreApp() As Boolean
        Get
            Return mWindowsStoreApp
        End Get
    End Property

    ''' <summary>
    ''' True for WPF projects that are not Windows Store apps. Both flags come from fields, not from
    ''' setters with side effects.
    ''' </summary>
    Public ReadOnly Property WPFProjectNotWinStore() As Boolean
        Get
            Return mWPFProject AndAlso Not mWindowsStoreApp
        End Get
    End Property

    Public Property WPFLocalizedResources() As Boolean
        Get
            Return mWPFLocalizedResources
        End Get
        Set(value As Boolean)
            mWPFLocalizedResources = value
        End Set
    End Property

    ''' <summary>
    ''' The setter is ignored unless the project is C++/CLI. For every other project, mManagedCode
    ''' keeps the value it already had.
    ''' </summary>
    Public Property ManagedCode() As Boolean
        Get
            Return mManagedCode
        End Get
        Set(ByVal value As Boolean)
            If mCppCli Then
                If mManagedCode <> value Then
                    mManagedCode = value
                    If Not mEditMode Then
                        ' Stored under the key "HandleCppCliAsManaged", which differs from the
                        ' property name.
                        mProjectInfo.SetBooleanAttribute("HandleCppCliAsManaged", mManagedCode)
                    End If
                    ' These four notifications cover every getter here that reads mManagedCode and
                    ' is bound by name: GenerateMultilangResx, its Enabled flag and
                    ' ResxForOriginalLangEnabled.
                    Me.NotifyPropertyChanged("ManagedCode")
                    Me.NotifyPropertyChanged("GenerateMultilangResx")
                    Me.NotifyPropertyChanged("GenerateMultilangResxEnabled")
                    Me.NotifyPropertyChanged("ResxForOriginalLangEnabled")
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' The inverse of ManagedCode. Setting it goes through the C++/CLI check, so it has no effect
    ''' on other project kinds.
    ''' </summary>
    Public Property NativeCode() As Boolean
        Get
            Return Not ManagedCode
        End Get
        Set(value As Boolean)
            ManagedCode = Not value
        End Set
    End Property

    Public ReadOnly Property CppCli() As Boolean
        Get
            Return mCppCli
        End Get
    End Property

    Public ReadOnly Property ResourceDll() As Boolean
        Get
            Return mResourceDll
        End Get
    End Property

    ''' <summary>
    ''' A project counts as Windows Forms only if it is managed and is neither web nor WPF.
    ''' Silverlight and Windows Store flags are not checked here.
    ''' </summary>
    Public ReadOnly Property WindowsForms() As Boolean
        Get
            Return mManagedCode AndAlso Not mWebProject AndAlso Not mWPFProject
        End Get
    End Property

    Public Property BaseDirectory() As String
        Get
            Return mBaseDirectory
        End Get
        Set(ByVal value As String)
            mBaseDirectory = value
        End Set
    End Property

    Public Property DataDirectory() As String
        Get
            Return mDataDirectory
        End Get
        Set(ByVal value As String)
            mDataDirectory = value
        End Set
    End Property

    Public Property CodeDirectory() As String
        Get
            Return mCodeDirectory
        End Get
        Set(ByVal value As String)
            mCodeDirectory = value
        End Set
    End Property

    Public Property GlobalResxDirectory() As String
        Get
            Return mGlobalResxDirectory
        End Get
        Set(ByVal value As String)
            mGlobalResxDirectory = value
        End Set
    End Property

    Public ReadOnly Property AspNetCoreResourceDirectory() As String
        Get
            Return mAspNetCoreResourceDirectory
        End Get
    End Property

    Public Property NamedResxDirectory() As String
        Get
            Return mNamedResxDirectory
        End Get
        Set(ByVal value As String)
            mNamedResxDirectory = value
        End Set
    End Property

    Public Property ProjectName() As String
        Get
            Return mProjectName
        End Get
        Set(ByVal value As String)
            mProjectName = value
        End Set
    End Property

    ''' <summary>
    ''' The order decides the label when several flags are set. A web project that is also flagged
    ''' WPF reports "Web", and a WPF project reports "WPF" even if mManagedCode is False.
    ''' </summary>
    Public ReadOnly Property ProjectType() As String
        Get
            If mWebProject Then
                Return "Web"

            ElseIf mSilverlightProject Then
                Return "Silverlight"

            ElseIf mWPFProject Then
                Return "WPF"

            ElseIf Not mManagedCode Then
                Return "MFC/Unmanaged C++"

            Else
                Return "Windows Forms"

            End If
        End Get
    End Property


    ''' <summary>
    ''' Gets the Name of the tiny module needed to implement MlString
    ''' </summary>
    ''' <value>project dependent</value>
    ''' <remarks>
    ''' The tiny module with the implementation for MlString  will be generated only
    ''' one time per project. 
    ''' </remarks>
    Public ReadOnly Property MlStringModuleName() As String
        Get
            ' The kind string is upper-cased so that the comparisons with the upper-case GUID
            ' literals below match regardless of the case the project returns.
            Dim sKind As String = mProj.Kind.ToUpper
            Dim sModuleName As String = Nothing
            Select Case sKind

                Case "{F184B08F-C81C-45F6-A57F-5ABD9991F28F}"
                    '--- VB project
                    sModuleName = "MlString.vb"
                Case "{CB4CE8C6-1BDB-4DC7-A4D3-65A1999772F8}"
                    '--- VB web project
                    sModuleName = "MlString.vb"
                Case "{FAE04EC0-301F-11D3-BF4B-00C04F79EFBC}"
                    '--- C# project
                    sModuleName = "MlString.cs"
                Case "{20D4826A-C6FA-45DB-90F4-C717570B9F32}"
                    '--- C# web project
                    sModuleName = "MlString.cs"

                ' For the kind the code labels as C++, the file extension follows mManagedCode: .h
                ' when managed, .cpp when native.
                Case "{8BC9CEB8-8B4A-11D0-8D11-00A0C91BC942}"
                    '--- C++ project
                    If mManagedCode Then
                        sModuleName = "MlString.h"
                    Else
                        sModuleName = "MlString.cpp"
                    End If
                ' For a web site the first project item that has a recognised code model language
                ' decides the extension. Until one is found, the C# default set below stands.
                Case "{E24C65DC-7377-472B-9ABA-BC803B73C61A}"
                    '--- Web site
                    '--- Project is either C# or VB. F.e. a VB web site may contain ASPX (C#) files 
                    sModuleName = "MlString.cs"  '---   in an emergency, C# is the more safe bet.
                    ' Iterates all project items except .resx files, in the order given by
                    ' clsProjectItemArray. That order therefore decides which language wins in a
                    ' mixed site.
                    For Each oProjectItem As ProjectItem In New clsProjectItemArray(mProj, clsProjectItemArray.enumFilter.AllExceptResX)
                        ' ComputerLanguage returns the code model language GUID of the item. Items
                        ' whose GUID matches neither case are skipped.
                        Dim sProjectItemKind As String = ComputerLanguage(oProjectItem)
                        Select Case sProjectItemKind
                            '------------------------------------------------------------------------
                            '  The project item code model language is Visual Basic.
                            '------------------------------------------------------------------------

                            Case "{B5E9BD33-6D3E-4B5D-925E-8A43B79820B4}"
                                sModuleName = "MlString.vb"
                                ' Exit For stops at the first matching item. Example: if a VB item
                                ' comes before a C# item, the result is MlString.vb.
                                Exit For

                            Case "{B5E9BD34-6D3E-4B5D-925E-8A43B79820B4}"
                                sModuleName = "MlString.cs"
                                Exit For

                        End Select
                    Next

                ' Any kind not listed, including unknown ones, falls back to the C# file name.
                Case Else
                    '------------------------------------------------------------------------
                    '   Other kind (e.g. C# / VB)
                    '------------------------------------------------------------------------
                    sModuleName = "MlString.cs"

            End Select
            Return sModuleName
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the ProgrammingLanguage changed for this project
    ''' </summary>
    ''' <value>enumProgrammingLanguage value>
    Public Property ProgrammingLanguage() As enumProgrammingLanguage
        Get
            Return mProgrammingLanguage
        End Get
        Set(ByVal value As enumProgrammingLanguage)
            mProgrammingLanguage = value
        End Set
    End Property

    ''' <summary>
    ''' On first read the cache is filled by GetSourceScanResults. The getter then assumes
    ''' mSourceResultsSet is set and dereferences it.
    ''' </summary>
    Public ReadOnly Property SourceScanResults() As SourceScanResultsCache.SourceScanResultsDataTable
        Get
            '-------------------------------------------------------------------------------
            '   Makes sure that results cache is availbale
            '-------------------------------------------------------------------------------
            If (mSourceResultsSet Is Nothing) Then
                Me.GetSourceScanResults()
            End If

            Return mSourceResultsSet.SourceScanResults
        End Get
    End Property

    ''' <summary>
    ''' Unlike SourceScanResults, this getter never loads the cache. It returns Nothing until
    ''' mControlsResultsSet has been assigned elsewhere.
    ''' </summary>
    Public ReadOnly Property ControlsScanResults() As ControlsScanResultsCache.ControlsScanResultsDataTable
        Get
            If (mControlsResultsSet Is Nothing) Then
                Return Nothing
            Else
                Return mControlsResultsSet.ControlsScanResults
            End If
        End Get
    End Property

    Public ReadOnly Property ProjectStorage() As enumProjectStorage
        Get
            Return mProjectStorage
        End Get
    End Property

    Public ReadOnly Property RootNamespace() As String
        Get
            Dim sVal As String = Nothing

            ' Any failure, such as a missing "RootNamespace" property or a value CStr cannot
            ' convert, is swallowed, and the getter returns Nothing.
            Try
                sVal = CStr(mProj.Properties.Item("RootNamespace").Value)
            Catch ex As Exception

            End Try

            Return sVal
        End Get
    End Property

    Public ReadOnly Property AssemblyName() As String
        Get
            Dim sVal As String = Nothing

            ' Same pattern as RootNamespace: Nothing is returned when the "AssemblyName" property
            ' cannot be read or converted.
            Try
                sVal = CStr(mProj.Properties.Item("AssemblyName").Value)
            Catch ex As Exception

            End Try

            Return sVal
        End Get
    End Property

    Public ReadOnly Property ReallyShowEscapeSequences() As Boolean
        Get
            ' The global setting is consulted only for languages other than Visual Basic. VB
            ' projects always get False.
            If mProgrammingLanguage = enumProgrammingLanguage.clVisualBasic Then
                '-------------------------------------------------------------------
                '   For VB projects all strings with Unicode characters
                '   or escape sequences are replaced by lightweight functions.
                '   --> escape sequences are never displayed for VB projects
                '       (there are no escape seqeunces in the sources)
                '-------------------------------------------------------------------
                Return False
            End If
            '-------------------------------------------------------------------
            '   For all other programming languages: 
            '   -> use AddInSettings
            '-------------------------------------------------------------------
            Return (AddInSettings.ShowEscapeSequences _
                        = clsAddInSettings.DisplayEscapeSequences.EscapeSequences)
        End Get
    End Property

    Public ReadOnly Property ResXUtil() As clsResXUtil
        Get
            Return mResXUtil
        End Get
    End Property
    Public ReadOnly Property RcUtil() As clsRcUtil
        Get
            Return mRcUtil
        End Get
    End Property

    ''' <summary>
    ''' Gets the list with all forms, user controls or web pages in this project
    ''' with ist associated control resources
    ''' </summary>
    ''' <value>all forms/documents with their resources</value>
    Public ReadOnly Property FormsAndControls() As clsFormsAndControls
        Get
            Return mFacs
        End Get
    End Property

    Public Property RootNodeControls() As clsLanguageGridRow
        Set(ByVal value As clsLanguageGridRow)
            mRootNodeControls = value
        End Set
        Get
            Return mRootNodeControls
        End Get
    End Property

    Public Property RootNodeSource() As clsLanguageGridRow
        Set(ByVal value As clsLanguageGridRow)
            mRootNodeSource = value
        End Set
        Get
            Return mRootNodeSource
        End Get
    End Property

    Public Property RootNodeResources() As clsLanguageGridRow
        Set(ByVal value As clsLanguageGridRow)
            mRootNodeResources = value
        End Set
        Get
            Return mRootNodeResources
        End Get
    End Property

    Public ReadOnly Property ProjectInitState() As clsProject.ProjectInitialisationState
        Get
            Return mProjectInitState
        End Get
    End Property

    Public ReadOnly Property TypeResolver() As System.ComponentModel.Design.ITypeResolutionService
        Get
            Return mTypeResolver
        End Get
    End Property

    Public ReadOnly Property NamespaceResourceMap() As Dictionary(Of String, Dictionary(Of String, clsResourceString))
        Get
            Return mNSResMap
        End Get
    End Property

    ''' <summary>
    ''' Windows Store apps always report NamedResources, whatever is stored in mSourceCodeSupport.
    ''' </summary>
    Public Property SourceCodeSupport() As enumSourceCodeSupport
        Get
            If mWindowsStoreApp Then
                Return enumSourceCodeSupport.NamedResources
            Else
                Return mSourceCodeSupport
            End If
        End Get
        Set(value As enumSourceCodeSupport)
            ' The requested value is coerced before the comparison. Example: a C++ project asked
            ' for NamedResources fails UseNamedResourcesEnabled and is stored as MLString. A
            ' Windows Store app is always stored as NamedResources.
            If mWindowsStoreApp Then
                value = enumSourceCodeSupport.NamedResources

            ElseIf Not Me.UseNamedResourcesEnabled _
                    AndAlso value = enumSourceCodeSupport.NamedResources Then
                value = enumSourceCodeSupport.MLString

            End If
            ' Because the change test runs after coercion, a request that coerces to the current
            ' mode persists nothing and raises no notifications.
            If (value <> mSourceCodeSupport) Then
                mSourceCodeSupport = value
                ' Unlike most setters, this one checks mProjectInfo for Nothing, so it can be
                ' assigned before OpenDataStore has created the store.
                If Not mEditMode AndAlso Not mProjectInfo Is Nothing Then
                    mProjectInfo.SetIntegerAttribute("SourceCodeSupport", CInt(mSourceCodeSupport))
                End If
                ' Notifies the three Use* flags and both GenerateMultilangResx properties, because
                ' all of their getters depend on the source code support mode.
                Me.NotifyPropertyChanged("SourceCodeSupport")
                Me.NotifyPropertyChanged("UseMlString")
                Me.NotifyPropertyChanged("UseNamedResources")
                Me.NotifyPropertyChanged("UseLocalizer")
                Me.NotifyPropertyChanged("GenerateMultilangResx")
                Me.NotifyPropertyChanged("GenerateMultilangResxEnabled")

            End If
        End Set
    End Property

    ''' <summary>
    ''' Named resources can be chosen only for C# and Visual Basic. For Windows Store apps this
    ''' returns False, because the mode is already fixed there and cannot be chosen.
    ''' </summary>
    Public ReadOnly Property UseNamedResourcesEnabled As Boolean
        Get
            If mWindowsStoreApp Then
                '-----------------------------------------------------------------------
                '   Windows Store App supports only 'named resources'
                '-----------------------------------------------------------------------
                Return False

            Else
                Select Case Me.mProgrammingLanguage
                    Case enumProgrammingLanguage.clCSharp, enumProgrammingLanguage.clVisualBasic
                        Return True

                    Case Else
                        Return False
                End Select
            End If

        End Get
    End Property

    Public ReadOnly Property UseMLStringEnabled As Boolean
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property UseLocalizerEnabled As Boolean
        Get
            ' Only ASP.NET Core projects may select the string localizer mode.
            Return mAspNetCore
        End Get
    End Property

    ''' <summary>
    ''' Each of the three Use* setters acts only on True, so clearing one flag, as happens when
    ''' another becomes set, changes nothing. Their getters go through SourceCodeSupport, so the
    ''' Windows Store override applies to them too.
    ''' </summary>
    Public Property UseMlString() As Boolean
        Get
            Return Me.SourceCodeSupport = enumSourceCodeSupport.MLString
        End Get
        Set(value As Boolean)
            If value Then
                ' Goes through the SourceCodeSupport setter, which persists the mode and notifies
                ' every Use* flag.
                Me.SourceCodeSupport = enumSourceCodeSupport.MLString
            End If
        End Set
    End Property

    Public Property UseNamedResources() As Boolean
        Get
            Return Me.SourceCodeSupport = enumSourceCodeSupport.NamedResources
        End Get
        Set(value As Boolean)
            If value Then
                ' May be coerced to MLString by the SourceCodeSupport setter when named resources
                ' are not enabled. UseNamedResources then reads False.
                Me.SourceCodeSupport = enumSourceCodeSupport.NamedResources
            End If
        End Set
    End Property


    Public Property UseLocalizer() As Boolean
        Get
            Return Me.SourceCodeSupport = enumSourceCodeSupport.StringLocalizer
        End Get
        Set(value As Boolean)
            If value Then
                ' Not coerced here even when UseLocalizerEnabled is False. The SourceCodeSupport
                ' setter only rewrites NamedResources requests.
                Me.SourceCodeSupport = enumSourceCodeSupport.StringLocalizer
            End If
        End Set
    End Property


    Public Property FileForNamedResources() As String
        Get
            Return mFileForNamedResources
        End Get
        Set(value As String)
            mFileForNamedResources = value
        End Set
    End Property

    Public Property HtmlLocalization() As clsAddInSettings.PlainHtmlLocalization
        Get
            Return mHtmlLocalization
        End Get
        Set(value As clsAddInSettings.PlainHtmlLocalization)
            If mHtmlLocalization <> value Then
                mHtmlLocalization = value
                ' Like SourceCodeSupport, this setter tolerates a missing mProjectInfo.
                If Not mEditMode AndAlso Not mProjectInfo Is Nothing Then
                    mProjectInfo.SetIntegerAttribute("HtmlLocalization",
                                                     CInt(mHtmlLocalization))
                End If
                Me.NotifyPropertyChanged("HtmlLocalization")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Maps the two-way HTML choice onto a Boolean: True selects an ASP literal and False selects a
    ''' global resource. Either assignment goes through HtmlLocalization, so it persists and
    ''' notifies.
    ''' </summary>
    Public Property HtmlTextUseAspLiteral As Boolean
        Get
            Return mHtmlLocalization = clsAddInSettings.PlainHtmlLocalization.UseAspLiteral
        End Get
        Set(value As Boolean)
            If value Then
                HtmlLocalization = clsAddInSettings.PlainHtmlLocalization.UseAspLiteral
            Else
                HtmlLocalization = clsAddInSettings.PlainHtmlLocalization.UseGlobalResource
            End If
        End Set
    End Property

    ''' <summary>
    ''' Exposes the same choice as a String. CStr of a Boolean gives "True" or "False", and the
    ''' setter parses the string with CBool. A string CBool cannot convert raises
    ''' InvalidCastException.
    ''' </summary>
    Public Property HtmlTextUseGlobalResource As String
        Get
            Return CStr(mHtmlLocalization = clsAddInSettings.PlainHtmlLocalization.UseGlobalResource)
        End Get
        Set(value As String)
            If CBool(value) Then
                HtmlLocalization = clsAddInSettings.PlainHtmlLocalization.UseGlobalResource
            Else
                HtmlLocalization = clsAddInSettings.PlainHtmlLocalization.UseAspLiteral
            End If
        End Set
    End Property

    Public Property NamespaceForNamedResources() As String
        Get
            Return mNamespaceForNamedResources
        End Get
        Set(ByVal value As String)
            mNamespaceForNamedResources = value
        End Set
    End Property

    Public ReadOnly Property KeyForNamespaceForNamedResources As String
        Get
            ' Windows Store apps always use the fixed key ":strings". Other projects use the
            ' configured namespace, which may be Nothing.
            If mWindowsStoreApp Then
                Return ":strings"
            Else
                Return mNamespaceForNamedResources
            End If
        End Get
    End Property

    Public ReadOnly Property FuntionsInSourceFile() As Dictionary(Of String, clsFileCodeInfo)
        Get
            Return mFuntionsInSourceFile
        End Get
    End Property

    Public ReadOnly Property MetaData() As clsMetaData
        Get
            Return mMetaData
        End Get
    End Property

    ''' <summary>
    ''' Every assignment persists outside edit mode, with no change check, so setting the same
    ''' number again still writes the attribute.
    ''' </summary>
    Public Property MaxMLIdForXaml() As Integer
        Get
            Return mMaxMLIdForXaml
        End Get
        Set(ByVal value As Integer)
            mMaxMLIdForXaml = value

            If Not mEditMode Then
                mProjectInfo.SetIntegerAttribute("MaxMLIdForXaml", mMaxMLIdForXaml)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Each read increments the counter and persists it immediately, even in edit mode. Example:
    ''' with a stored maximum of 41, a read returns 42 and stores 42, and the next read returns 43.
    ''' </summary>
    Public ReadOnly Property NextMLIdForXaml() As Integer
        Get
            mMaxMLIdForXaml += 1
            mProjectInfo.SetIntegerAttribute("MaxMLIdForXaml", mMaxMLIdForXaml)
            Return mMaxMLIdForXaml
        End Get
    End Property

    Public ReadOnly Property DuplicateTrans_CI() As IEnumerable(Of Integer)
        Get
            Return mDuplicateTrans_CI
        End Get
    End Property

    Public ReadOnly Property DuplicateTrans_CS() As IEnumerable(Of Integer)
        Get
            Return mDuplicateTrans_CS
        End Get
    End Property

    Public ReadOnly Property DirtyAspCoreLanguages() As Wintellect.PowerCollections.MultiDictionary(Of String, String)
        Get
            Return mDirtyAspCoreLanguages
        End Get
    End Property

    Public ReadOnly Property DeletedAspCoreResources() As Wintellect.PowerCollections.MultiDictionary(Of String, String)
        Get
            Return mDeletedAspCoreResources
        End Get
    End Property

    Public ReadOnly Property SuppportModeInClass() As Dictionary(Of String, enumSourceCodeSupport)
        Get
            Return mSuppportModeInClass
        End Get
    End Property
    Public ReadOnly Property StringIDIndex() As Wintellect.PowerCollections.MultiDictionary(Of Integer, clsLanguageGridRow)
        Get
            Return mStringIDIndex
        End Get
    End Property

    Public Property RescanControlsAction() As enumScanRestore
        Get
            Return mRescanControlsAction
        End Get
        Set(ByVal value As enumScanRestore)

            ' Notifies on every assignment, even when the value is the same. The three Boolean
            ' views are notified as well, because they are computed from this value.
            mRescanControlsAction = value
            NotifyPropertyChanged("RescanControlsAction")
            NotifyPropertyChanged("RescanControlsAction_Rescan")
            NotifyPropertyChanged("RescanControlsAction_Restore")
            NotifyPropertyChanged("RescanControlsAction_NoAction")

        End Set
    End Property

    Public Property RescanSourceAction() As enumScanRestore
        Get
            Return mRescanSourceAction
        End Get
        Set(ByVal value As enumScanRestore)

            ' Same pattern as RescanControlsAction: no change check, and each Boolean view is
            ' notified.
            mRescanSourceAction = value
            NotifyPropertyChanged("RescanSourceAction")
            NotifyPropertyChanged("RescanSourceAction_Rescan")
            NotifyPropertyChanged("RescanSourceAction_Restore")
            NotifyPropertyChanged("RescanSourceAction_NoAction")
        End Set
    End Property

    ''' <summary>
    ''' The six Boolean views act only on True, so clearing one of them never changes the action.
    ''' Only setting another one does.
    ''' </summary>
    Public Property RescanControlsAction_Rescan() As Boolean
        Get
            Return RescanControlsAction = enumScanRestore.Rescan
        End Get
        Set(ByVal value As Boolean)
            If value Then
                RescanControlsAction = enumScanRestore.Rescan
            End If
        End Set
    End Property

    Public Property RescanControlsAction_Restore() As Boolean
        Get
            Return RescanControlsAction = enumScanRestore.Restore
        End Get
        Set(ByVal value As Boolean)
            If value Then
                RescanControlsAction = enumScanRestore.Restore
            End If
        End Set
    End Property

    Public Property RescanControlsAction_NoAction() As Boolean
        Get
            Return RescanControlsAction = enumScanRestore.NoAction
        End Get
        Set(ByVal value As Boolean)
            If value Then
                RescanControlsAction = enumScanRestore.NoAction
            End If
        End Set
    End Property

    Public Property RescanSourceAction_Rescan() As Boolean
        Get
            Return RescanSourceAction = enumScanRestore.Rescan
        End Get
        Set(ByVal value As Boolean)
            If value Then
                RescanSourceAction = enumScanRestore.Rescan
            End If
        End Set
    End Property

    Public Property RescanSourceAction_Restore() As Boolean
        Get
            Return RescanSourceAction = enumScanRestore.Restore
        End Get
        Set(ByVal value As Boolean)
            If value Then
                RescanSourceAction = enumScanRestore.Restore
            End If
        End Set
    End Property

    Public Property RescanSourceAction_NoAction() As Boolean
        Get
            Return RescanSourceAction = enumScanRestore.NoAction
        End Get
        Set(ByVal value As Boolean)
            If value Then
                RescanSourceAction = enumScanRestore.NoAction
            End If
        End Set
    End Property

#End Region


#End Region 'Properties

#Region "*** Routines - introduced by MultiLang  ***"


    ''' <summary>
    ''' Chooses the store by precedence: the XML project-info/translation pair, then a single XML
    ''' file, then Access, then SQL Compact, and otherwise a new store of the configured default
    ''' kind. It assigns mProjectInfo and mTranslationStore, sets the init state on success, and
    ''' finally loads Dirty and the hide string from the project info.
    ''' </summary>
    Public Function OpenDataStore() As System.Windows.Forms.DialogResult
        Dim sXmlFilePath As String = Nothing
        Dim bXmlFileFound As Boolean = False
        Dim sAccessFilePath As String = Nothing
        Dim bAccessFileFound As Boolean = False
        Dim sSqlCompactFilePath As String = Nothing
        Dim bSqlCompactFileFound As Boolean = False
        Dim sXmlProjectInfoName As String = Nothing
        Dim sXmlTranslationStoreName As String = Nothing
        Dim bXmlFilePairFound As Boolean = False
        Dim bStoreOK As Boolean = False
        Dim bProjectOk As Boolean = False
        ' Starts as OK and becomes Cancel only if either InitForProject call fails.
        Dim oDs As System.Windows.Forms.DialogResult = DialogResult.OK

        '-----------------------------------------------------------------------
        '  Create a 'ML DataStore'. If it does not exist, ask for permission
        '-----------------------------------------------------------------------
        Me.FindDataStore(sXmlFilePath, bXmlFileFound, sAccessFilePath,
                         bAccessFileFound, sSqlCompactFilePath, bSqlCompactFileFound, sXmlProjectInfoName, sXmlTranslationStoreName, bXmlFilePairFound)

        ' The solution-level XML pair is tested first, so it wins over any XML, Access or SQL
        ' Compact path that FindDataStore also reported. Each project gets its own
        ' PdbXml_ProjectInfo for project info. The translation store is shared by all projects
        ' through SolutionLevelTS.
        If bXmlFilePairFound Then
            '-----------------------------------------------------------------------
            '   A project level XML file is used.
            '
            '   First check, whether a solution level file has already been created.
            '   If 'yes' re-use the store (pdfXML file might contain data from
            '   several projects), else create the store.
            '-----------------------------------------------------------------------
            mProjectStorage = enumProjectStorage.SolutionLevelXML
            ' Each project gets its own project-info object for the pair file. Only the
            ' translation store can be shared.
            mProjectInfo = New PdbXml_ProjectInfo()
            bProjectOk = mProjectInfo.InitForProject(mProj, oDte, False, sXmlProjectInfoName)

            ' Later projects reuse the store already opened for the solution, so their
            ' InitForProject is not called again and bStoreOK is set directly.
            If Not SolutionLevelTS Is Nothing Then
                mTranslationStore = SolutionLevelTS
                bStoreOK = True

            Else
                '-------------------------------------------------------------------
                '   For the first project: create a 'TS reader/writer' to access
                '-------------------------------------------------------------------
                mTranslationStore = New PdbXml_TranslationStore()
                bStoreOK = mTranslationStore.InitForProject(mProj, oDte, False, sXmlTranslationStoreName)

                ' SolutionLevelTS is assigned only after a successful init. A failed first attempt
                ' therefore leaves it Nothing, and the next project tries again.
                If bStoreOK Then
                    '---------------------------------------------------------------
                    '   Save as 'solution level store'
                    '---------------------------------------------------------------               
                    SolutionLevelTS = mTranslationStore
                End If
            End If

        ElseIf bXmlFileFound Then
            mProjectStorage = enumProjectStorage.SingleXML
            ' The single XML file is handled by MdbTranslationStore too. One object serves as both
            ' project info and translation store.
            mProjectInfo = New MdbTranslationStore
            mTranslationStore = CType(mProjectInfo, ITranslationStore)
            bProjectOk = mProjectInfo.InitForProject(mProj, oDte, False, sXmlFilePath)

            ' InitForProject is called a second time on the same object, through its translation
            ' store interface, with the same file path.
            bStoreOK = mTranslationStore.InitForProject(mProj, oDte, False, sXmlFilePath)

        ElseIf bAccessFileFound Then
            mProjectStorage = enumProjectStorage.AccessDatabase
            ' As in the XML case, one object is cast to ITranslationStore and initialised twice
            ' against the same file.
            mProjectInfo = New MdbTranslationStore
            mTranslationStore = CType(mProjectInfo, ITranslationStore)
            bProjectOk = mProjectInfo.InitForProject(mProj, oDte, False, sAccessFilePath)
            bStoreOK = mTranslationStore.InitForProject(mProj, oDte, False, sAccessFilePath)

        ElseIf bSqlCompactFileFound Then
            '-----------------------------------------------------------------------
            '   A project level SQL Server Compact Edition database is used.
            '-----------------------------------------------------------------------
            mProjectStorage = enumProjectStorage.SqlCompactDatabase
            mProjectInfo = New PdbSqlCompact
            mTranslationStore = CType(mProjectInfo, ITranslationStore)
            bProjectOk = mProjectInfo.InitForProject(mProj, oDte, False, sSqlCompactFilePath)

            bStoreOK = mTranslationStore.InitForProject(mProj, oDte, False, sSqlCompactFilePath)

        Else
            '-----------------------------------------------------------------------
            '   Create a new store. Obey the default setting in AddInSettings.
            '-----------------------------------------------------------------------
            mProjectStorage = AddInSettings.DefaultProjectStorage
            ' The new file goes into mDataDirectory and is named after the project plus an
            ' extension chosen by storage kind. Example: project "App" with Access storage gives
            ' "<DataDirectory>\App_ml.mlb". The variable sAccessFilePath holds the path for all
            ' three kinds.
            Select Case mProjectStorage
                Case enumProjectStorage.AccessDatabase
                    sAccessFilePath = (mDataDirectory & "\" &
                                       mProjectName & "_ml.mlb")

                Case enumProjectStorage.SingleXML
                    sAccessFilePath = (mDataDirectory & "\" &
                                       mProjectName & "_ml.xml")

                Case enumProjectStorage.SqlCompactDatabase
                    sAccessFilePath = (mDataDirectory & "\" &
                                       mProjectName & "_ml.mlsdf")

                Case Else
                    '-----------------------------------------------------------------------
                    '   Set a default, use XML.
                    '   Should never happen, in case 'AddInSettings.DefaultProjectStorage'
                    '   doe not deliver a correct value. 
                    '-----------------------------------------------------------------------
                    mProjectStorage = enumProjectStorage.SingleXML
                    ' Because mProjectStorage is reset to SingleXML here, the Select that follows
                    ' always finds a matching case, so mProjectInfo is assigned before its
                    ' InitForProject call.
                    sAccessFilePath = (mDataDirectory & "\" &
                                       mProjectName & "_ml.xml")
            End Select
            ' Picks the class per kind: both Access and single XML use MdbTranslationStore, and
            ' SQL Compact uses PdbSqlCompact.
            Select Case mProjectStorage
                Case enumProjectStorage.AccessDatabase
                    '---------------------------------------------------------------
                    '   A project level MDB database is used.
                    '---------------------------------------------------------------
                    mProjectInfo = New MdbTranslationStore
                    mTranslationStore = CType(mProjectInfo, ITranslationStore)

                Case enumProjectStorage.SingleXML
                    '---------------------------------------------------------------
                    '   A project level XML file is used.
                    '---------------------------------------------------------------
                    mProjectInfo = New MdbTranslationStore
                    mTranslationStore = CType(mProjectInfo, ITranslationStore)

                Case enumProjectStorage.SqlCompactDatabase
                    '---------------------------------------------------------------
                    '   A project level SQL compact database is used.
                    '---------------------------------------------------------------
                    mProjectInfo = New PdbSqlCompact
                    mTranslationStore = CType(mProjectInfo, ITranslationStore)
            End Select

            ' Only this branch passes True as the third argument. All the branches that found an
            ' existing file pass False.
            bProjectOk = mProjectInfo.InitForProject(mProj, oDte, True, sAccessFilePath)

            bStoreOK = mTranslationStore.InitForProject(mProj, oDte, True, sAccessFilePath)

            ' These assignments go through the property setters, so with mProjectInfo now
            ' initialised they persist their attributes (unless in edit mode) and raise
            ' PropertyChanged.
            If Not mManagedCode Then
                '-------------------------------------------------------------------
                '   Native projects: set 'satellite default value from 'options'
                '-------------------------------------------------------------------
                Me.MfcSatelliteDlls = CppMfcSettings.MfcSatelliteDllDefault
                Me.GenerateMfcSatelliteDlls = CppMfcSettings.GenerateMfcSatelliteDllsDefault
            End If
            If mManagedCode Then
                ' Persisted through the setter only if the field was True. If it is already False,
                ' nothing is written.
                Me.ResxForOriginalLang = False
            End If

            If mManagedCode Then
                '-------------------------------------------------------------------
                '   Make sure that the 'Dirty' flag is set'
                '-------------------------------------------------------------------
                mProjectInfo.SetBooleanAttribute("Dirty", True)
            End If

        End If

        ' Both inits must succeed. On failure mProjectInitState is left unchanged and the caller
        ' receives Cancel.
        If bStoreOK AndAlso bProjectOk Then
            mProjectInitState = clsProject.ProjectInitialisationState.InitialisedActive
        Else
            oDs = DialogResult.Cancel
        End If

        ' Runs whether or not the store opened successfully, and goes through the TranslationStore
        ' property rather than the field.
        If Not IsLicensed Then
            '-----------------------------------------------------------------------
            '   Force a recalculation of existing transltions.
            '-----------------------------------------------------------------------
            TranslationStore.CheckHashAttribute()

        End If

        ' These run on every path, including failure, so mProjectInfo must have been assigned in
        ' every branch above. Assigning the fields directly avoids the setters, so nothing is
        ' written back and no notification is raised.
        mDirty = mProjectInfo.GetBooleanAttribute("Dirty", False)
        ' When no hide string is stored, the default "MLHIDE" is used.
        mMlHideString = mProjectInfo.GetStringAttribute("MlHideCommentString", "MLHIDE")
        Return oDs
    End Function


#End Region  'Routines - introduced by MultiLang

End Class
