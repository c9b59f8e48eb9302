Option Explicit On
Imports System.ComponentModel
Imports Wintellect.PowerCollections

Partial Public Class MdbTranslationStore
    Inherits DataSet
    Implements ITranslationStore, IProjectInfo

#Region "Private data members"
    'Has the data store been initialised?
    Private mInitialised As Boolean
    'possible format of data store
    Private mStorageMode As enumStorageMode
    'name of database file
    Private mMdbFileName As String
    'is database file read-only?
    Private mPdbReadOnly As Boolean
    'connection string used when accessing the database directly
    Private mConnectionString As String
    'Ado.Net connection to database used also when reading into datatables
    Private mPdbAdoNetConnection As Data.OleDb.OleDbConnection
    'will this dataset be updated with translations in a bulk manner?
    Private mBulkUpdateTS As Boolean
    'will this dataset be updated with changes to component properties in a bulk manner?
    Private mBulkUpdatePI As Boolean
#End Region

#Region "IProjectInfo implementation"

    Private Function InitForProjectInfo(ByVal Project As EnvDTE.Project, _
                                        ByVal VisStudioDTE As EnvDTE.DTE, _
                                        ByVal CreateNewStore As Boolean, _
                                        ByVal AdditionalInfo As String) As Boolean _
                                    Implements IProjectInfo.InitForProject
        Try
            'Switch on bulk-update mode
            mBulkUpdatePI = True
            Dim result As Boolean = CommonInitForProject(Project, VisStudioDTE, CreateNewStore, AdditionalInfo)

            If mStorageMode = enumStorageMode.AccessDatabase Then
                'fill some tables NOT fetched by ITranslationStore.InitForProject
                'in clearbeforefill=false - mode to prevent resetting extended properties
                Dim GeneralAttributesAdapter As New MultiLang.MdbTranslationStoreTableAdapters.GeneralAttributesTableAdapter
                With GeneralAttributesAdapter
                    .Connection = mPdbAdoNetConnection
                    .ClearBeforeFill = False
                    .Fill(Me.GeneralAttributes)
                    .Connection = Nothing
                    .Dispose()
                End With
                Dim IgnoredModulesAdapter As New MultiLang.MdbTranslationStoreTableAdapters.IgnoredModulesTableAdapter
                With IgnoredModulesAdapter
                    .Connection = mPdbAdoNetConnection
                    .ClearBeforeFill = False
                    .Fill(Me.IgnoredModules)
                    .Connection = Nothing
                    .Dispose()
                End With
            End If

            Return result
        Catch theError As Exception
            Using FormToShow As New frmError()
                FormToShow.ShowError(theError, "Error initialising project-info store")
            End Using
            Return False
        End Try
    End Function

    Private Function AddProperty(ByVal Component As String, _
                                 ByVal Name As String, _
                                 ByVal StringID As Integer, _
                                 ByVal Selected As Boolean, _
                                 ByVal ResourceName As String, _
                                 ByVal Hidden As Boolean) As IControlProperty Implements IProjectInfo.AddProperty
        Dim grow As GeneralIdsRow
        If StringID = -1 Then
            grow = Nothing
        Else
            grow = Me.GeneralIds.FindByStringID(StringID)
            If grow Is Nothing Then
                Log("StringID {0} not found in GeneralIDs DataTable in function AddProperty().", StringID)
            End If
        End If
        Dim prow As PropertiesRow = Me.Properties.FindByComponentName(Component, Name)
        If prow Is Nothing Then
            prow = Me.Properties.AddPropertiesRow(Component, Name, grow, Selected, ResourceName, Hidden)
        Else
            prow.SetParentRow(grow)
            prow.Selected = Selected
            prow.ResourceName = ResourceName
            prow.Hidden = Hidden
        End If
        If IsNullOrEmpty(ResourceName) Then
            prow.SetResourceNameNull()
        End If
        prow.Detected = True
        SavePropertiesIfNotBulkUpdate()
        Return prow
    End Function

    Private Function FindProperty(Component As String, Name As String) As IControlProperty Implements IProjectInfo.FindProperty
        Dim prow As PropertiesRow = Me.Properties.FindByComponentName(Component, Name)
        If prow IsNot Nothing AndAlso prow.RowState = System.Data.DataRowState.Deleted Then
            prow = Nothing
        End If
        If prow IsNot Nothing Then
            'Indicate that this property is still in use
            prow.Detected = True
        End If
        Return prow
    End Function

    Private Sub IProjectInfo_SaveProperty(PropRow As IControlProperty) Implements IProjectInfo.SaveProperty
        If mPdbReadOnly Then
            Log("Not storing StringID for property in read only database")
            Exit Sub
        End If
        If mStorageMode = enumStorageMode.AccessDatabase Then
            'Store changes in property row in database
            Dim pdbAdoNetConnection As New Data.OleDb.OleDbConnection(mConnectionString)
            Dim pdbPropsTableAdapter As New MultiLang.MdbTranslationStoreTableAdapters.PropertiesTableAdapter
            Try
                pdbAdoNetConnection.Open()
                pdbPropsTableAdapter.Connection = pdbAdoNetConnection
                pdbPropsTableAdapter.Update(DirectCast(PropRow, PropertiesRow))
            Finally
                pdbPropsTableAdapter.Connection = Nothing
                pdbPropsTableAdapter.Dispose()
                pdbAdoNetConnection.Close()
                pdbAdoNetConnection.Dispose()
            End Try
            pdbAdoNetConnection = Nothing
            Return
        End If
        'Update these changes to XML
        InternalWriteXmlIfNotBulkUpdate()
    End Sub

    Private Sub SaveProperties() Implements IProjectInfo.SaveProperties
        If mStorageMode = enumStorageMode.AccessDatabase Then
            Dim pdbAdoNetConnection As New Data.OleDb.OleDbConnection(mConnectionString)
            Try
                pdbAdoNetConnection.Open()
                Dim pdbTableAdapter As New MultiLang.MdbTranslationStoreTableAdapters.PropertiesTableAdapter
                pdbTableAdapter.Connection = pdbAdoNetConnection
                pdbTableAdapter.ContinueUpdateOnError = True
                Dim RowCount As Integer = pdbTableAdapter.Update(Properties)
                Log("Update Properties table. {0} records updated.", RowCount)
                pdbTableAdapter.Connection = Nothing
                pdbTableAdapter.Dispose()
                pdbTableAdapter = Nothing
                pdbAdoNetConnection.Close()
                pdbAdoNetConnection.Dispose()
                pdbAdoNetConnection = Nothing
            Catch ex As Data.DBConcurrencyException
                Dim RowArray As Array = Array.CreateInstance(GetType(Data.DataRow), ex.RowCount)
                ex.CopyToRows(DirectCast(RowArray, Data.DataRow()))
                For Each RowInError As Data.DataRow In RowArray
                    Dim properow As PropertiesRow = TryCast(RowInError, PropertiesRow)
                    If properow IsNot Nothing Then
                        Log("Concurrency violation updating properties row: Component={0}, Name={1}", properow.Component, properow.Name)
                    End If
                Next
            Finally
                If pdbAdoNetConnection IsNot Nothing Then pdbAdoNetConnection.Dispose()
            End Try
            Return
        End If
        'Update these changes to XML
        InternalWriteXmlIfNotBulkUpdate()
    End Sub

    Private Sub IProjectInfo_RemoveProperties(ByVal Component As String, ByVal ControlName As String) Implements IProjectInfo.RemoveProperties
        Dim rows() As PropertiesRow = DirectCast(Properties.Select(String.Format("Component = '{0}' AND Name LIKE '{1}.%'", Component, ControlName)), mdbTranslationStore.PropertiesRow())
        For Each row As mdbTranslationStore.PropertiesRow In rows
            row.Delete()
        Next
        SavePropertiesIfNotBulkUpdate()
    End Sub

    Private Sub RemoveSingleProperty(ByVal Component As String, ByVal PropertyName As String) Implements IProjectInfo.RemoveSingleProperty
        Dim rows() As PropertiesRow = DirectCast(Properties.Select(String.Format("Component = '{0}' AND Name = '{1}'", Component, PropertyName)), mdbTranslationStore.PropertiesRow())
        For Each row As mdbTranslationStore.PropertiesRow In rows
            row.Delete()
        Next
        SavePropertiesIfNotBulkUpdate()
    End Sub

    Private Sub IProjectInfo_RemoveComponent(ByVal Component As String) Implements IProjectInfo.RemoveComponent
        Dim rows() As PropertiesRow = DirectCast(Properties.Select(String.Format("Component = '{0}'", Component)), mdbTranslationStore.PropertiesRow())
        For Each row As mdbTranslationStore.PropertiesRow In rows
            row.Delete()
        Next
        SavePropertiesIfNotBulkUpdate()
    End Sub


    Private Function IProjectInfo_PropertiesForComponent(Component As String) As System.Collections.Generic.ICollection(Of IControlProperty) Implements IProjectInfo.PropertiesForComponent
        Return DirectCast(Properties.Select(String.Format("Component = '{0}'", Component)), ICollection(Of IControlProperty))
    End Function

    Public Function Components() As ICollection(Of String) Implements IProjectInfo.Components
        Dim NameSet As New [Set](Of String)
        For Each properow As PropertiesRow In Properties
            If properow.RowState <> DataRowState.Deleted Then
                NameSet.Add(properow.Component)
            End If
        Next
        Return NameSet
    End Function

    Private Function GetBooleanAttribute(Name As String, Optional DefaultValue As Boolean = False) As Boolean Implements IProjectInfo.GetBooleanAttribute
        Dim arow As GeneralAttributesRow = GeneralAttributes.FindByName(Name)
        If arow Is Nothing Then
            Log("Attribute {0} not present.", Name)
            Return DefaultValue
        End If
        If arow.IsNumValueNull Then
            Log("Attribute {0} is NULL.", Name)
            Return False
        End If
        GetBooleanAttribute = (arow.NumValue <> 0)
        Log("Attribute {0} = {1}", Name, GetBooleanAttribute)
    End Function

    Private Function GetIntegerAttribute(Name As String, Optional DefaultValue As Integer = 0) As Integer Implements IProjectInfo.GetIntegerAttribute
        Dim arow As GeneralAttributesRow = GeneralAttributes.FindByName(Name)
        If arow Is Nothing Then
            Log("Attribute {0} not present.", Name)
            Return DefaultValue
        End If
        If arow.IsNumValueNull Then
            Log("Attribute {0} is NULL.", Name)
            Return 0
        End If
        GetIntegerAttribute = arow.NumValue
        Log("Attribute {0} = {1}", Name, GetIntegerAttribute)
    End Function

    Private Function GetStringAttribute(Name As String, Optional DefaultValue As String = "") As String Implements IProjectInfo.GetStringAttribute
        Dim arow As GeneralAttributesRow = GeneralAttributes.FindByName(Name)
        If arow Is Nothing Then
            Log("Attribute {0} not present.", Name)
            Return DefaultValue
        End If
        If arow.IsTextValueNull Then
            Log("Attribute {0} is NULL.", Name)
            Return ""
        End If
        GetStringAttribute = arow.TextValue
        Log("Attribute {0} = {1}", Name, GetStringAttribute)
    End Function

    Private Sub SaveAttribute(Name As String, TextVal As String, NumVal As Integer)
        Dim arow As GeneralAttributesRow = GeneralAttributes.FindByName(Name)
        If arow Is Nothing Then
            arow = GeneralAttributes.AddGeneralAttributesRow(Name, TextVal, NumVal)
        Else
            arow.TextValue = TextVal
            arow.NumValue = NumVal
        End If
        If mBulkUpdatePI Then
            Exit Sub
        ElseIf mStorageMode = enumStorageMode.AccessDatabase Then
            'Store changes in property row in database
            Dim pdbAdoNetConnection As New Data.OleDb.OleDbConnection(mConnectionString)
            Dim pdbAttributesTableAdapter As New MultiLang.MdbTranslationStoreTableAdapters.GeneralAttributesTableAdapter
            Try
                pdbAdoNetConnection.Open()
                pdbAttributesTableAdapter.Connection = pdbAdoNetConnection
                pdbAttributesTableAdapter.Update(arow)
            Finally
                pdbAttributesTableAdapter.Connection = Nothing
                pdbAttributesTableAdapter.Dispose()
                pdbAdoNetConnection.Close()
                pdbAdoNetConnection.Dispose()
            End Try
            pdbAdoNetConnection = Nothing
            Return
        End If
        'Update these changes to XML
        InternalWriteXmlIfNotBulkUpdate()
    End Sub

    Private Sub SetBooleanAttribute(Name As String, NewValue As Boolean) Implements IProjectInfo.SetBooleanAttribute
        SaveAttribute(Name, If(NewValue, "True", "False"), (If(NewValue, 1, 0)))
    End Sub

    Private Sub SetIntegerAttribute(Name As String, NewValue As Integer) Implements IProjectInfo.SetIntegerAttribute
        SaveAttribute(Name, NewValue.ToString, NewValue)
    End Sub

    Private Sub SetStringAttribute(Name As String, NewValue As String) Implements IProjectInfo.SetStringAttribute
        SaveAttribute(Name, NewValue, 0)
    End Sub

    Private Sub RemoveAttribute(Name As String) Implements IProjectInfo.RemoveAttribute
        Dim arow As GeneralAttributesRow = GeneralAttributes.FindByName(Name)
        If arow Is Nothing Then
            Exit Sub
        End If
        arow.Delete()
        If mBulkUpdatePI Then
            Exit Sub
        ElseIf mStorageMode = enumStorageMode.AccessDatabase Then
            'Store changes in property row in database
            Dim pdbAdoNetConnection As New Data.OleDb.OleDbConnection(mConnectionString)
            Dim pdbAttributesTableAdapter As New MultiLang.MdbTranslationStoreTableAdapters.GeneralAttributesTableAdapter
            Try
                pdbAdoNetConnection.Open()
                pdbAttributesTableAdapter.Connection = pdbAdoNetConnection
                pdbAttributesTableAdapter.Update(arow)
            Finally
                pdbAttributesTableAdapter.Connection = Nothing
                pdbAttributesTableAdapter.Dispose()
                pdbAdoNetConnection.Close()
                pdbAdoNetConnection.Dispose()
            End Try
            pdbAdoNetConnection = Nothing
            Return
        End If
        'Update these changes to XML
        InternalWriteXmlIfNotBulkUpdate()
    End Sub

    Private Function IsIgnoredModule(ModuleName As String) As Boolean Implements IProjectInfo.IsIgnoredModule
        Return IgnoredModules.FindByModuleName(ModuleName) IsNot Nothing
    End Function

#Disable Warning BC42105,BC42106
    Private Sub IgnoreModule(ModuleName As String, Ignore As Boolean) Implements IProjectInfo.IgnoreModule
        Dim iRow As IgnoredModulesRow = IgnoredModules.FindByModuleName(ModuleName)
        Dim mustProcess As Boolean = False
        If Ignore AndAlso (iRow Is Nothing) Then
            iRow = IgnoredModules.AddIgnoredModulesRow(ModuleName)
            mustProcess = True
        ElseIf Not Ignore AndAlso (iRow IsNot Nothing) Then
            iRow.Delete()
            mustProcess = True
        End If
        If Not mBulkUpdatePI AndAlso mustProcess Then
            If mStorageMode = enumStorageMode.AccessDatabase Then
                'Store changes in property row in database
                Dim pdbAdoNetConnection As New Data.OleDb.OleDbConnection(mConnectionString)
                Try
                    pdbAdoNetConnection.Open()
                    Using pdbModulesTableAdapter As New MultiLang.MdbTranslationStoreTableAdapters.IgnoredModulesTableAdapter
                        pdbModulesTableAdapter.Connection = pdbAdoNetConnection
                        pdbModulesTableAdapter.Update(iRow)
                        pdbModulesTableAdapter.Connection = Nothing
                    End Using
                Finally
                    pdbAdoNetConnection.Close()
                    pdbAdoNetConnection.Dispose()
                End Try
                pdbAdoNetConnection = Nothing
            Else
                InternalWriteXmlIfNotBulkUpdate()
            End If
        End If
    End Sub
#Enable Warning BC42105,BC42106

    'The dataset may contain the IgnoredModules table. Make accessing it more convenient
    Public Function IgnoredModuleNames() As ICollection(Of String) Implements IProjectInfo.IgnoredModules
        Dim mrow As IgnoredModulesRow
        Dim NameSet As New [Set](Of String)
        For Each mrow In Me.IgnoredModules.Rows
            If mrow.RowState <> DataRowState.Deleted Then
                NameSet.Add(mrow.ModuleName)
            End If
        Next
        Return NameSet
    End Function

    ''' <summary>
    ''' Set the StringID of a property, under bulk-update control
    ''' </summary>
    Private Sub IProjectInfo_SetStringID(ByVal PropRow As IControlProperty, _
                                         ByVal StringID As Integer) _
                                        Implements IProjectInfo.SetStringID
        Dim properow As PropertiesRow = DirectCast(PropRow, PropertiesRow)
        If Not Object.ReferenceEquals(properow, Nothing) Then
            If StringID = -1 Then
                properow.SetStringIDNull()
            Else
                properow.StringID = StringID
            End If
        End If
        SavePropertiesIfNotBulkUpdate()
    End Sub

    ''' <summary>
    ''' Set the value of the Selected field of the table Properties row 
    ''' associated with the given control property information.
    ''' </summary>
    Private Sub IProjectInfo_SetSelected(ByVal PropRow As IControlProperty, _
                                         ByVal Selected As Boolean) _
                                        Implements IProjectInfo.SetSelected
        Dim properow As PropertiesRow = DirectCast(PropRow, PropertiesRow)
        If Not Object.ReferenceEquals(properow, Nothing) Then
            properow.Selected = Selected
            If Selected Then properow.Hidden = False
        End If
        SavePropertiesIfNotBulkUpdate()
    End Sub

    ''' <summary>
    ''' Set the value of the ResourceName field of the table Properties row 
    ''' associated with the given control property information.
    ''' </summary>
    Private Sub IProjectInfo_SetResourceName(ByVal PropRow As IControlProperty, _
                                             ByVal ResourceName As String) _
                                            Implements IProjectInfo.SetResourceName
        Dim properow As PropertiesRow = DirectCast(PropRow, PropertiesRow)
        If Not Object.ReferenceEquals(properow, Nothing) Then
            If String.IsNullOrEmpty(ResourceName) Then
                properow.SetResourceNameNull()
            Else
                properow.ResourceName = ResourceName
            End If
        End If
        SavePropertiesIfNotBulkUpdate()
    End Sub

    ''' <summary>
    ''' Set the value of the Hidden field of the table Properties row 
    ''' associated with the given control property information.
    ''' </summary>
    Private Sub IProjectInfo_SetHidden(ByVal PropRow As IControlProperty, _
                                       ByVal Hidden As Boolean) _
                                      Implements IProjectInfo.SetHidden
        Dim properow As PropertiesRow = DirectCast(PropRow, PropertiesRow)
        If Not Object.ReferenceEquals(properow, Nothing) Then
            properow.Hidden = Hidden
            If Hidden Then
                properow.Selected = False
                properow.SetStringIDNull()
            End If
        End If
        SavePropertiesIfNotBulkUpdate()
    End Sub

    ''' <summary>
    ''' Change the Name field of the table Properties row 
    ''' associated with the given control property information.
    ''' </summary>
    Private Sub IProjectInfo_SetName(ByVal PropRow As IControlProperty, _
                                     ByVal Name As String) _
                                    Implements IProjectInfo.SetName
        Dim properow As PropertiesRow = DirectCast(PropRow, PropertiesRow)
        If Not Object.ReferenceEquals(properow, Nothing) Then
            properow.Name = Name
        End If
        SavePropertiesIfNotBulkUpdate()
    End Sub

    Public Sub RenameComponent(ByVal OldName As String, _
                               ByVal NewName As String) Implements IProjectInfo.RenameComponent
        Dim rows() As PropertiesRow = DirectCast(Properties.Select(String.Format("Component = '{0}'", OldName)), mdbTranslationStore.PropertiesRow())
        For Each oldProperty As PropertiesRow In rows
            If oldProperty.RowState <> DataRowState.Deleted AndAlso _
               oldProperty.RowState <> DataRowState.Detached Then
                'Remove any existing copy of the new property
                Dim oldProperInterface As IControlProperty = oldProperty
                RemoveSingleProperty(NewName, oldProperInterface.Name)
                'Create the new property
                Dim newProperty As PropertiesRow = DirectCast(Properties.NewRow, PropertiesRow)
                newProperty.Component = NewName
                newProperty.Name = oldProperty.Name
                newProperty.Detected = oldProperty.Detected
                If oldProperty.IsHiddenNull Then
                    newProperty.SetHiddenNull()
                Else
                    newProperty.Hidden = oldProperty.Hidden
                End If
                If oldProperty.IsResourceNameNull Then
                    newProperty.SetResourceNameNull()
                Else
                    newProperty.ResourceName = oldProperty.ResourceName
                End If
                If oldProperty.IsSelectedNull Then
                    newProperty.SetSelectedNull()
                Else
                    newProperty.Selected = oldProperty.Selected
                End If
                If oldProperty.IsStringIDNull Then
                    newProperty.SetStringIDNull()
                Else
                    newProperty.StringID = oldProperty.StringID
                End If
                'Add it to the table - Properties.AddPropertiesRow does not set the default fields
                Properties.Rows.Add(newProperty)
                'Remove the old property
                RemoveSingleProperty(OldName, oldProperty.Name)
            End If
        Next
        SavePropertiesIfNotBulkUpdate()
    End Sub

    Public Sub RenameControl(Component As String, ByVal OldName As String, _
                             ByVal NewName As String) Implements IProjectInfo.RenameControl
        Dim rows() As PropertiesRow = DirectCast(Properties.Select(String.Format("Component = '{0}' AND Name LIKE '{1}.%'", Component, OldName)), mdbTranslationStore.PropertiesRow())
        For Each oldProperty As PropertiesRow In rows
            Dim oldFullName As String = oldProperty.Name
            Dim dotPos As Integer = oldFullName.IndexOf("."c)
            If dotPos > 0 Then
                Dim newFullName As String = NewName & oldFullName.Substring(dotPos)

                'Remove any existing copy of the new property
                RemoveSingleProperty(Component, newFullName)
                'Create the new property
                Dim newProperty As PropertiesRow = DirectCast(Properties.NewRow, PropertiesRow)
                newProperty.Component = oldProperty.Component
                newProperty.Name = newFullName
                newProperty.Detected = oldProperty.Detected
                If oldProperty.IsHiddenNull Then
                    newProperty.SetHiddenNull()
                Else
                    newProperty.Hidden = oldProperty.Hidden
                End If
                If oldProperty.IsResourceNameNull Then
                    newProperty.SetResourceNameNull()
                Else
                    newProperty.ResourceName = oldProperty.ResourceName
                End If
                If oldProperty.IsSelectedNull Then
                    newProperty.SetSelectedNull()
                Else
                    newProperty.Selected = oldProperty.Selected
                End If
                If oldProperty.IsStringIDNull Then
                    newProperty.SetStringIDNull()
                Else
                    newProperty.StringID = oldProperty.StringID
                End If
                'Add it to the table - Properties.AddPropertiesRow does not set the default fields
                Properties.Rows.Add(newProperty)
                'Remove the old property
                RemoveSingleProperty(Component, oldProperty.Name)
            End If
        Next
        SavePropertiesIfNotBulkUpdate()
    End Sub

#End Region

#Region "Common initialisation steps"

    Private Function CommonInitForProject(ByVal Project As EnvDTE.Project, _
                                          ByVal VisStudioDTE As EnvDTE.DTE, _
                                          ByVal CreateNewStore As Boolean, _
                                          ByVal AdditionalInfo As String) As Boolean
        Try
            Dim OK As DialogResult = System.Windows.Forms.DialogResult.OK
            CommonInitForProject = False
            If mInitialised Then
                If mMdbFileName <> AdditionalInfo Then
                    clsMessage.ShowMessage(String.Format("Inconsistent file name provided for IProjectInfo {0} and ITranslationStore {1}", AdditionalInfo, mMdbFileName), _
                                           MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1)
                Else
                    CommonInitForProject = True
                End If
                Exit Function
            Else
                mMdbFileName = AdditionalInfo
                If IO.Path.GetExtension(mMdbFileName).ToLower = ".xml" Then
                    mStorageMode = enumStorageMode.XML
                Else
                    mStorageMode = enumStorageMode.AccessDatabase
                End If
                'Abuse if statement to create XML-file case
                If Not CreateNewStore AndAlso Not IO.File.Exists(mMdbFileName) Then
                    CreateNewStore = True
                End If
                If mStorageMode = enumStorageMode.AccessDatabase Then
                    If CreateNewStore Then
                        'Create a new mdb (database file) and add it to the project
                        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(mMdbFileName))
                        If IO.File.Exists(mMdbFileName) Then
                            Log("Project database file " & mMdbFileName & " already exists. This file will be added to the project.")
                            clsMessage.ShowMessage(MLString.ml_string(228, "Project Database File") & vbNewLine & _
                                        mMdbFileName & vbNewLine & _
                                        MLString.ml_string(229, "already exists.") & vbNewLine & _
                                        MLString.ml_string(230, "This file will be used."), _
                                        MessageBoxButtons.OK, MessageBoxIcon.Information, _
                                        MessageBoxDefaultButton.Button1)
                            OK = System.Windows.Forms.DialogResult.OK
                        ElseIf Not IO.File.Exists(AddInSettings.PdbTemplate) Then
                            Log("Template database does not exist: " & AddInSettings.PdbTemplate)
                            clsMessage.ShowMessage(MLString.ml_string(215, "Project Database Template") & vbNewLine & _
                                        AddInSettings.PdbTemplate & vbNewLine & _
                                        MLString.ml_string(231, "does not exist.") & vbNewLine & _
                                        MLString.ml_string(3864, "The path to this file can be configured in the set-up dialog."), _
                                        MessageBoxButtons.OK, MessageBoxIcon.Information, _
                                        MessageBoxDefaultButton.Button1)
                            OK = System.Windows.Forms.DialogResult.Cancel
                        Else
                            Log("Copying template database")
                            Log("From: " & AddInSettings.PdbTemplate)
                            Log("To:   " & mMdbFileName)
                            IO.File.Copy(AddInSettings.PdbTemplate, mMdbFileName)
                            OK = System.Windows.Forms.DialogResult.OK
                        End If
                        If OK = System.Windows.Forms.DialogResult.OK Then
                            Log("Adding file to project: " & mMdbFileName)
                            Project.ProjectItems.AddFromFile(mMdbFileName)
                        Else
                            Exit Function
                        End If
                    End If
                    CheckOutFile(mMdbFileName)
                    mPdbReadOnly = CBool(IO.File.GetAttributes(mMdbFileName) And IO.FileAttributes.ReadOnly)
                    If mPdbReadOnly Then
                        Log("Project database is read-only")
                        clsMessage.ShowMessage(MLString.ml_string(377, "Project database is read only.") & vbNewLine & _
                                    MLString.ml_string(378, "Please remove the write protection and then select the project again."), _
                                    MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                        mConnectionString = MakeReadOnlyAccessConnectionString(mMdbFileName)
                    Else
                        mConnectionString = MakeAccessConnectionString(mMdbFileName)
                    End If
                    mPdbAdoNetConnection = New Data.OleDb.OleDbConnection(mConnectionString)
                    mPdbAdoNetConnection.Open()
                    mInitialised = True
                    'all that remains to be done is to check the version stored in the database
                    CheckDatabaseVersion()
                    CommonInitForProject = True
                Else
                    If IO.File.Exists(mMdbFileName) Then
                        CheckOutFile(mMdbFileName)
                        mPdbReadOnly = CBool(IO.File.GetAttributes(mMdbFileName) And IO.FileAttributes.ReadOnly)
                    End If
                    Try
                        If CreateNewStore Then
                            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(mMdbFileName))
                            If IO.File.Exists(mMdbFileName) Then
                                ReadXml(mMdbFileName)
                            Else
                                'Construct dataset and then write to XML file
                                'This leaves an easy to read empty database
                                InternalWriteXml()
                            End If
                            Log("Adding file to project: " & mMdbFileName)
                            Project.ProjectItems.AddFromFile(mMdbFileName)
                        Else
                            'Read from XML file
                            ReadXml(mMdbFileName)
                        End If
                    Catch exMDB As System.Data.ConstraintException
                        'This will occur if the XML file does not contain definitions ensuring
                        'the uniqueness of the ModuleName and StringValue fields of the GeneralIDs table.
                        'Provide these definitions and then retry.
                        FixConstraints()
                    End Try
                    'detect and fix weird situation that AutoIncrement loses its settings
                    GeneralIds.StringIDColumn.AutoIncrementStep = 1
                    If Me.GeneralIds.Rows.Count = 0 Then
                        GeneralIds.StringIDColumn.AutoIncrementSeed = 1
                    Else
                        GeneralIds.StringIDColumn.AutoIncrementSeed = CLng(Me.GeneralIds.Compute("Max(StringID)", String.Empty) + 1)
                    End If
                    mInitialised = True
                    CommonInitForProject = True
                End If
            End If

        Catch theError As Exception
            Using FormToShow As New frmError()
                FormToShow.ShowError(theError, "Unhandled reading dataset")
            End Using
            Return False
        End Try

    End Function

    Private Sub SavePropertiesIfNotBulkUpdate()
        If mBulkUpdatePI Then
            Exit Sub
        Else
            SaveProperties()
        End If
    End Sub

    Protected Overridable Sub InternalWriteXml()
        Try
            WriteXml(mMdbFileName)
        Catch ioex As UnauthorizedAccessException
            'Let the user know that something is wrong, but do not shot an exception.
            clsMessage.ShowMessage(String.Format("{1}{0}{2}", vbNewLine, ioex.GetType.ToString, ioex.Message), _
                                   MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
        Catch oops As Exception
            Using FormToShow As New frmError()
                FormToShow.ShowError(oops, "Error saving XML project database")
            End Using
        End Try
    End Sub

    Private Sub InternalWriteXmlIfNotBulkUpdate()
        If (mBulkUpdateTS OrElse mBulkUpdatePI) Then
            Exit Sub
        Else
            InternalWriteXml()
        End If
    End Sub

#End Region

End Class
