Option Explicit On

Friend Module modDbUtil

    Friend Function MakeAccessConnectionString(ByVal MdbFile As String) As String

        'This enables us to open the file in read/write or read-only mode while offline
        'The downside is that no-one on a network can then open it in read/write mode. 
        'This may be OK, but perhaps we should give both options.

        Dim CnStr As String

        ' Example: for C:\Data\X.mdb the string ends "Data Source=C:\Data\X.mdb;Jet OLEDB:Database
        ' Locking Mode=1;Mode=Share Deny None". The file path is inserted without quoting.
        CnStr = "Provider=Microsoft.Jet.OLEDB.4.0;" &
                    "Password="""";" &
                    "User ID=Admin;" &
                    "Data Source=" & MdbFile & ";" &
                    "Jet OLEDB:Database Locking Mode=1;" &
                    "Mode=Share Deny None"

        Return CnStr

    End Function

    Friend Function MakeReadOnlyAccessConnectionString(ByVal MdbFile As String) As String

        Dim CnStr As String

        ' The read-only form omits the locking mode and ends with ";Mode=Read".
        CnStr = "Provider=Microsoft.Jet.OLEDB.4.0;" &
                    "Password="""";" &
                    "User ID=Admin;" &
                    "Data Source=" & MdbFile &
                    ";Mode=Read"

        Return CnStr


    End Function

    Friend Function MakeSQLCompactConnectionString(ByVal SqlCompactFile As String) As String
        'This function returns a connection string that gives read-write access
        'Don't try to open a new database in read only mode because we can't create it
        Dim CnStr As String

        ' Only the data source is given, so no read-only mode is set.
        CnStr = "Data Source=" & SqlCompactFile

        Return CnStr

    End Function

    Friend Function MakeSQLiteConnectionString(ByVal SqlCompactFile As String) As String
        'This function returns a connection string that gives read-write access
        'Don't try to open a new database in read only mode because we can't create it
        Dim CnStr As String

        ' Example: a.db gives "Data Source=a.db; Version=3;".
        CnStr = "Data Source=" & SqlCompactFile & "; Version=3;"

        Return CnStr

    End Function

    Friend Function MakeReadOnlySQLCompactConnectionString(ByVal SqlCompactFile As String) As String
        'This function returns a connection string that gives read-only access
        'Don't try to open a new database in read only mode because we can't create it
        Dim CnStr As String

        CnStr = String.Format("Data Source={0};Mode=Read", SqlCompactFile)

        Return CnStr


    End Function

    ''' <summary>
    ''' Get a IControlProperty object associating a given
    ''' component with a given property
    ''' </summary>
    ''' <param name="CompName">Name of the component (control) whose name is required</param>
    ''' <param name="PropName">Name of the property</param>
    ''' <returns>IControlProperty object associating the component and the property 
    ''' with an associated ID for the text in the database.
    ''' Returns Nothing if no such row exists. In particular, returns Nothing if StringID = -1</returns>
    ''' <remarks>
    ''' In Visual Studio, resource names ending .Text should not be stored in the resx file because Vs
    ''' will store their value in the language-independent part of the designer file. Having detected
    ''' a field ending .Text we cannot again use it to set the Text property of the component or
    ''' control. Since VS2005, IComponent has a public event Disposed, and at shutdown we reload
    ''' the components [with property values from the current language] and dispose of them. This causes
    ''' the .Text property to appear in the .Designer file
    ''' For this reason, StringIDForProperty currently excludes the suffix .Text from the ControlName
    ''' if present and includes it as part of the PropName. This hack may need to be refreshed if
    ''' Microsoft make any change to the way they store the value of a Text property!
    ''' We also need to special case Label and StatusBar because the IControlProperty object cannot
    ''' be retrieved since the resource name suffix is Name rather than Text
    ''' </remarks>
    Friend Function GetPropertyRow(MLProject As clsProject, CompName As String, PropName As String) As IControlProperty

        ' The exact component and property lookup comes first; the resource-name search runs only
        ' when it finds nothing.
        GetPropertyRow = MLProject.ProjectInfo.FindProperty(CompName, PropName)

        If GetPropertyRow Is Nothing Then
            'If we have a  resource file rather than a designer, look for ResourceName rather
            'than Name. We prefer to use alias since some components such as Tab control
            'set name automatically and append sequence numbers to their alias
            If CompName.EndsWith(".resx", StringComparison.InvariantCultureIgnoreCase) Then
                For Each PropRow As IControlProperty In MLProject.ProjectInfo.PropertiesForComponent(CompName)
                    If PropRow.ResourceName = PropName Then
                        GetPropertyRow = PropRow
                        MLProject.ProjectInfo.SetName(GetPropertyRow, PropName)
                        Exit For
                    End If
                Next
            End If
        End If

    End Function


    ''' <summary>
    ''' The String local goes through VB's copy-in/copy-out conversion for the ByRef Integer
    ''' StringID. CInt then turns the written-back text, for example "-1", into the result.
    ''' </summary>
    Friend Function GetStringIDForProperty(MLProject As clsProject, CompName As String, PropName As String,
                                            ByRef Selected As Boolean,
                                            ByRef Hidden As Boolean,
                                            ByRef InProjectDB As Boolean) As Integer

        Dim str As String

        str = Nothing
        GetStringIDForProperty(MLProject, CompName, PropName, Selected, Hidden, InProjectDB, str)
        GetStringIDForProperty = CInt(str)

    End Function

    Friend Function GetStringIDForProperty(MLProject As clsProject, CompName As String, PropName As String,
                                            ByRef Selected As Boolean,
                                            ByRef Hidden As Boolean,
                                            ByRef InProjectDB As Boolean,
                                            ByRef StringID As Integer) As IControlProperty

        'Used to return the StringID of a property in the database. If the property isn't present in the database
        'InProjectDB is False and StringID = -1

        GetStringIDForProperty = GetPropertyRow(MLProject, CompName, PropName)

        ' Not found: InProjectDB, Selected and Hidden are False, StringID is -1, and the returned
        ' row is Nothing.
        If GetStringIDForProperty Is Nothing Then

            InProjectDB = False
            StringID = -1
            Selected = False
            Hidden = False

        Else
            InProjectDB = True
            StringID = GetStringIDForProperty.StringID
            Selected = GetStringIDForProperty.Selected
            Hidden = GetStringIDForProperty.Hidden

        End If

    End Function

    ''' <summary>
    ''' Update MLProject and associated object instances with the semantics that PropName
    ''' for component (or control) CompName has the specified StringID.
    ''' </summary>
    ''' <param name="MLProject">Project object where MLProject information is stored</param>
    ''' <param name="CompName">Name of component or control</param>
    ''' <param name="PropName">Name of property</param>
    ''' <param name="ResourceName">Name of resource or Nothing if control doesn't use one. 
    ''' If this is Nothing then count Nothing as a valid resource name!
    ''' </param>
    ''' <param name="OriginalText">Text (String) to store if ID doesn't already exist. If this
    ''' is the null string or Nothing then create an entry with status tsNEW
    ''' However StringID should not be -1. The value should be valid
    ''' </param>
    ''' <returns>StringID that will be used in the database. This is intended to allow the
    ''' form containing the control to update itself when the function returns.
    ''' </returns>
    ''' <remarks>If Text <> Nothing and there is no text of status tsORIGINALVALUE with the
    ''' value Text then a StringID is created corresponding to Text and given a status tsORIGINALTEXT.
    ''' If StringID is currently -1, a value is assigned to it. This new StringId is then used
    ''' as the ID for the control property.</remarks>
    Friend Function GetOrCreateStringIdForProperty(MLProject As clsProject, CompName As String, PropName As String,
                                            ResourceName As String, OriginalText As String) As Integer


        Dim PropRow As IControlProperty

        'First assume designer property
        'Note that "Add" sets NeverSelected = False if the property exists in the project database
        'and always has the same semantics whether the form or control is currently selected
        'or not.

        GetOrCreateStringIdForProperty = -1

        Try
            PropRow = GetPropertyRow(MLProject, CompName, PropName)

            ' A row whose StringID is -1 is handled like a missing row, but the existing row is
            ' updated below rather than a second one being added.
            If Not PropRow Is Nothing AndAlso PropRow.StringID <> -1 Then

                Return PropRow.StringID

            Else

                ' On a read-only store nothing is written and -1 is returned, even when a matching
                ' row exists.
                If MLProject.TranslationStore.IsReadOnly Then
                    'Hmm. What the heck do we want to do here?
                    'I really think we should crash but at the moment it opens a second connection for writing
                    'which works because the database is opened exclusive/offline by the existing connection
                    'and doesn't fail. But for SQLCE4 we are able to open for reading in two connections
                    'and the second connection fails here!
                    Log("Not adding property to read only database")
                    GetOrCreateStringIdForProperty = -1
                Else

                    ' The value passed here is still -1, set before the Try. The row gets StringID
                    ' -1 and is not selected, and no text is stored.
                    If HasContent(OriginalText) = False Then
                        'Assign a StringID of -1, but put an entry in the stringtable marked as new
                        If PropRow Is Nothing Then
                            PropRow = MLProject.ProjectInfo.AddProperty(CompName, PropName, GetOrCreateStringIdForProperty, False, ResourceName, False)
                            Log("Storing: Component={0}, Property={1}, ResourceName={2}, StringID={3}",
                                CompName, PropName, ResourceName, GetOrCreateStringIdForProperty)
                        Else
                            MLProject.ProjectInfo.SetStringID(PropRow, GetOrCreateStringIdForProperty)
                            MLProject.ProjectInfo.SetSelected(PropRow, False)
                        End If
                    Else

                        ' Text that already exists in the original language reuses its StringID,
                        ' so the same text is never stored twice.
                        GetOrCreateStringIdForProperty = GetExistingStringIdForText(MLProject, OriginalText)

                        If GetOrCreateStringIdForProperty = -1 Then
                            'Create a new id for this text
                            GetOrCreateStringIdForProperty = MLProject.GetNewStringIDValue(Nothing)
                            ' The new text is stored only in the original language, with status
                            ' tsOriginalText.
                            MLProject.StoreText(GetOrCreateStringIdForProperty, MLProject.OriginalLanguage, OriginalText, ITranslation.enumTranslationStatus.tsOriginalText)

                        End If

                        If PropRow Is Nothing Then
                            PropRow = MLProject.ProjectInfo.AddProperty(CompName, PropName, GetOrCreateStringIdForProperty, True, ResourceName, False)
                            Log("Storing: Component={0}, Property={1}, ResourceName={2}, StringID={3}",
                                CompName, PropName, ResourceName, GetOrCreateStringIdForProperty)
                        Else
                            MLProject.ProjectInfo.SetStringID(PropRow, GetOrCreateStringIdForProperty)
                        End If

                    End If
                End If
            End If
        Catch ex As Exception
            Using frm As New frmError
                frm.ShowError(ex, "Error in GetOrCreateStringIdForProperty()")
            End Using
        End Try


    End Function

    ''' <summary>
    ''' Return text of a particular StringID in a particular language
    ''' Can be the empty string if there is no text.
    ''' </summary>
    ''' <param name="ts">Translation store</param>
    ''' <param name="StringID">ID whose text we want</param>
    ''' <param name="IetfTag">Culture wanted</param>
    ''' <returns>text</returns>
    ''' <remarks></remarks>
    Friend Function GetLangTextForCtrl(ts As ITranslationStore, StringID As Integer, IetfTag As String) As String

        Dim lt As ITranslation

        ' -1 is answered without querying the store. A missing translation also gives "".
        If StringID = -1 Then
            GetLangTextForCtrl = ""
        Else
            lt = ts.TranslationForIDAndLang(StringID, IetfTag)
            If lt Is Nothing Then
                Return ""
            Else
                GetLangTextForCtrl = lt.Text
            End If
        End If

    End Function

    Friend Sub MarkDirtyLanguages(MLProject As clsProject, foc As clsFormOrControl, StringID As Integer)
        'Description
        '   For controls in web and C++ projects
        '   Mark dirty all languages which contain nonempty text for union of stringid properties of control

        If MLProject.WebProject OrElse (MLProject.ManagedCode AndAlso MLProject.NativeSupport) Then
            For Each L As ITranslation In MLProject.TranslationStore.TranslationsForID(StringID)
                foc.SetDirtyLanguage(L.IetfTag)
            Next
        End If

    End Sub

    Friend Function NewNamedResourcePropertyWithString(MLProject As clsProject, CompName As String, PropName As String,
                                           Text As String, ByRef ResourceName As String) As Integer

        'Make a property with associated text. Returns the StringID of existing text if found,
        'otherwise the new StringID, or -1 if Text has no content.
        'Also marks the text as a candidate for translation

        NewNamedResourcePropertyWithString = GetExistingStringIdForText(MLProject, Text)

        ' An existing StringID or empty Text skips creation. Empty Text yields -1, and the
        ' property is still added with -1.
        If NewNamedResourcePropertyWithString = -1 AndAlso HasContent(Text) Then
            'It doesn't exist but we have a string to translate so create one
            NewNamedResourcePropertyWithString = MLProject.GetNewStringIDValue(Nothing)
            MLProject.StoreText(NewNamedResourcePropertyWithString, MLProject.OriginalLanguage, Text, ITranslation.enumTranslationStatus.tsOriginalText)

            Dim newCtrl As clsFormOrControl
            ' The named-resources item is marked dirty only when new text was created, and only in
            ' the original language.
            newCtrl = MLProject.FormsAndControls.FindByInternalName(MLProject.FileForNamedResources)
            If Not newCtrl Is Nothing Then
                newCtrl.SetDirtyLanguage(MLProject.OriginalIetfTag)
            End If
        End If

        ' A resource name is obtained even when the ID is -1, and is returned to the caller
        ' through ResourceName.
        ResourceName = MLProject.GetOrFabricateResourceName(NewNamedResourcePropertyWithString, Text)
        AddPropertyWithExistingStringId(MLProject, CompName, PropName, ResourceName, NewNamedResourcePropertyWithString)

    End Function


    Friend Function NewPropertyWithString(MLProject As clsProject, CompName As String, PropName As String,
                                           ResourceName As String, Text As String) As Integer

        'For use when a property is added for a new resource name.
        'Make a property with associated text. Returns the StringID of existing text if 
        'found. Otherwise if Text has content create a new string in the database and return
        'its StringID. Return -1 if no string id was found and the Text has no content
        'The text is not added to more than one language in the database.

        NewPropertyWithString = GetExistingStringIdForText(MLProject, Text)

        ' And is not short-circuit, so HasContent also runs when an ID was found; the outcome
        ' matches AndAlso.
        If NewPropertyWithString = -1 And HasContent(Text) Then
            'It doesn't exist but we have a string to translate so create one
            NewPropertyWithString = MLProject.GetNewStringIDValue(Nothing)
            MLProject.StoreText(NewPropertyWithString, MLProject.OriginalLanguage, Text, ITranslation.enumTranslationStatus.tsOriginalText)
        End If

        AddPropertyWithExistingStringId(MLProject, CompName, PropName, ResourceName, NewPropertyWithString)

    End Function

    Friend Function SetPropertyWithString(MLProject As clsProject, PropRow As IControlProperty,
                                          ResourceName As String, Text As String) As Integer

        'Used to update a property with associated Text
        'Make a property with associated text. Returns the StringID 
        'Updates the information for this property
        ' The text is not added to more than one language in the database.

        SetPropertyWithString = GetExistingStringIdForText(MLProject, Text)

        If SetPropertyWithString = -1 And HasContent(Text) Then
            'It doesn't exist but we have a string to translate so create one
            SetPropertyWithString = MLProject.GetNewStringIDValue(Nothing)
            MLProject.StoreText(SetPropertyWithString, MLProject.OriginalLanguage, Text, ITranslation.enumTranslationStatus.tsOriginalText)
        End If

        ' The row is updated even when the result is -1. It always ends selected, not hidden, and
        ' carrying ResourceName.
        MLProject.ProjectInfo.SetStringID(PropRow, SetPropertyWithString)
        MLProject.ProjectInfo.SetSelected(PropRow, True)
        MLProject.ProjectInfo.SetHidden(PropRow, False)
        MLProject.ProjectInfo.SetResourceName(PropRow, ResourceName)


    End Function

    Friend Function GetExistingStringIdForText(MLProject As clsProject, Text As String) As Integer

        'Return existing StringID number for specified text, -1 if not found, with 
        'language = original language. Return -1 if Text = Nothing

        GetExistingStringIdForText = -1
        ' Nothing or empty text never reaches the store and gives -1. The lookup covers only the
        ' original language.
        If HasContent(Text) Then
            GetExistingStringIdForText = MLProject.TranslationStore.FindExistingId(Text, MLProject.OriginalIetfTag)
        End If

    End Function

    Friend Sub AddPropertyWithExistingStringId(MLProject As clsProject, CompName As String, PropName As String,
                                        ResourceName As String, StringID As Integer)
        Dim PropRow As IControlProperty

        'Update a control property. Works eg for Label. StringID can be -1 but should
        'not be Nothing

        'AddProperty ensures that NeverSelected = False
        PropRow = GetPropertyRow(MLProject, CompName, PropName)
        ' An existing row keeps its other settings and only takes the new StringID. A missing row
        ' is added already selected.
        If PropRow IsNot Nothing Then
            'Should be -1 here but won't crash even if it is invalid.
            MLProject.ProjectInfo.SetStringID(PropRow, StringID)
        Else
            PropRow = MLProject.ProjectInfo.AddProperty(CompName, PropName, StringID, True, ResourceName, False)
            Log("Storing: Component={0}, Property={1}, ResourceName={2}, StringID={3}",
                CompName, PropName, ResourceName, StringID)
        End If

        ' These run for new and existing rows alike, so the row always ends selected, not hidden,
        ' and with ResourceName, which may be Nothing.
        MLProject.ProjectInfo.SetSelected(PropRow, True)
        MLProject.ProjectInfo.SetHidden(PropRow, False)
        MLProject.ProjectInfo.SetResourceName(PropRow, ResourceName)

    End Sub

End Module
