''' <summary>
''' One check box per translation status (and one for missing translations), saying which texts an
''' export filtered by status takes. LoadSettings shows the stored choice; StoreSettings keeps
''' the boxes' state in the settings the exports read.
''' </summary>
Friend Class ctlStatusSelection

    Public Sub New()
        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()

        ml_UpdateControls()
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    ''' <summary>
    ''' Each box shows one stored setting. Nothing is saved until StoreSettings is called.
    ''' </summary>
    Public Sub LoadSettings()
        cbMissing.Checked = AddInSettings.ExcelExportStatusMissing
        cbOriginal.Checked = AddInSettings.ExcelExportStatusOriginal
        cbEdited.Checked = AddInSettings.ExcelExportStatusEdited
        cbGlobalDB.Checked = AddInSettings.ExcelExportStatusGlobalDB
        cbExcelImport.Checked = AddInSettings.ExcelExportStatusExcelImp
        cbOnline.Checked = AddInSettings.ExcelExportStatusOnline
        cbImported.Checked = AddInSettings.ExcelExportStatusImported
        cbOutOfDate.Checked = AddInSettings.ExcelExportStatusOutOfDate
    End Sub

    ''' <summary>
    ''' All eight values are written first, so SaveToRegistry below stores one consistent set.
    ''' </summary>
    Public Sub StoreSettings()
        AddInSettings.ExcelExportStatusMissing = cbMissing.Checked
        AddInSettings.ExcelExportStatusOriginal = cbOriginal.Checked
        AddInSettings.ExcelExportStatusEdited = cbEdited.Checked
        AddInSettings.ExcelExportStatusGlobalDB = cbGlobalDB.Checked
        AddInSettings.ExcelExportStatusExcelImp = cbExcelImport.Checked
        AddInSettings.ExcelExportStatusOnline = cbOnline.Checked
        AddInSettings.ExcelExportStatusImported = cbImported.Checked
        AddInSettings.ExcelExportStatusOutOfDate = cbOutOfDate.Checked
        ' Without this call the choice would only last until the settings are loaded again.
        AddInSettings.SaveToRegistry()
    End Sub

    ''' <summary>
    ''' Runs once from the constructor and again on each LanguageChanged. Each text comes from
    ''' ml_string by its number, with the English text as the fallback.
    ''' </summary>
    Protected Overridable Sub ml_UpdateControls()
        cbMissing.Text = ml_string(9170, "Missing")
        cbOriginal.Text = ml_string(9171, "Original text")
        cbEdited.Text = ml_string(9172, "Edited")
        cbGlobalDB.Text = ml_string(9173, "Global database")
        cbExcelImport.Text = ml_string(9174, "Excel import")
        cbOnline.Text = ml_string(9175, "Online translation")
        cbImported.Text = ml_string(9176, "Imported")
        cbOutOfDate.Text = ml_string(9177, "Out of date")
    End Sub

    Private Sub ctlStatusSelection_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' The handler is removed on disposal, so the shared event no longer calls into this
        ' control.
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

End Class
