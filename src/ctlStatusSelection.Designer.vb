<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlStatusSelection
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cbMissing As System.Windows.Forms.CheckBox
    Friend WithEvents cbOriginal As System.Windows.Forms.CheckBox
    Friend WithEvents cbEdited As System.Windows.Forms.CheckBox
    Friend WithEvents cbGlobalDB As System.Windows.Forms.CheckBox
    Friend WithEvents cbExcelImport As System.Windows.Forms.CheckBox
    Friend WithEvents cbOnline As System.Windows.Forms.CheckBox
    Friend WithEvents cbImported As System.Windows.Forms.CheckBox
    Friend WithEvents cbOutOfDate As System.Windows.Forms.CheckBox

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cbMissing = New System.Windows.Forms.CheckBox()
        Me.cbOriginal = New System.Windows.Forms.CheckBox()
        Me.cbEdited = New System.Windows.Forms.CheckBox()
        Me.cbGlobalDB = New System.Windows.Forms.CheckBox()
        Me.cbExcelImport = New System.Windows.Forms.CheckBox()
        Me.cbOnline = New System.Windows.Forms.CheckBox()
        Me.cbImported = New System.Windows.Forms.CheckBox()
        Me.cbOutOfDate = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'cbMissing
        '
        Me.cbMissing.Location = New System.Drawing.Point(4, 2)
        Me.cbMissing.Name = "cbMissing"
        Me.cbMissing.Size = New System.Drawing.Size(126, 19)
        Me.cbMissing.TabIndex = 0
        Me.cbMissing.Text = "Missing"
        '
        'cbOriginal
        '
        Me.cbOriginal.Location = New System.Drawing.Point(4, 21)
        Me.cbOriginal.Name = "cbOriginal"
        Me.cbOriginal.Size = New System.Drawing.Size(126, 19)
        Me.cbOriginal.TabIndex = 1
        Me.cbOriginal.Text = "Original text"
        '
        'cbEdited
        '
        Me.cbEdited.Location = New System.Drawing.Point(4, 40)
        Me.cbEdited.Name = "cbEdited"
        Me.cbEdited.Size = New System.Drawing.Size(126, 19)
        Me.cbEdited.TabIndex = 2
        Me.cbEdited.Text = "Edited"
        '
        'cbGlobalDB
        '
        Me.cbGlobalDB.Location = New System.Drawing.Point(4, 59)
        Me.cbGlobalDB.Name = "cbGlobalDB"
        Me.cbGlobalDB.Size = New System.Drawing.Size(126, 19)
        Me.cbGlobalDB.TabIndex = 3
        Me.cbGlobalDB.Text = "Global database"
        '
        'cbExcelImport
        '
        Me.cbExcelImport.Location = New System.Drawing.Point(132, 2)
        Me.cbExcelImport.Name = "cbExcelImport"
        Me.cbExcelImport.Size = New System.Drawing.Size(126, 19)
        Me.cbExcelImport.TabIndex = 4
        Me.cbExcelImport.Text = "Excel import"
        '
        'cbOnline
        '
        Me.cbOnline.Location = New System.Drawing.Point(132, 21)
        Me.cbOnline.Name = "cbOnline"
        Me.cbOnline.Size = New System.Drawing.Size(126, 19)
        Me.cbOnline.TabIndex = 5
        Me.cbOnline.Text = "Online translation"
        '
        'cbImported
        '
        Me.cbImported.Location = New System.Drawing.Point(132, 40)
        Me.cbImported.Name = "cbImported"
        Me.cbImported.Size = New System.Drawing.Size(126, 19)
        Me.cbImported.TabIndex = 6
        Me.cbImported.Text = "Imported"
        '
        'cbOutOfDate
        '
        Me.cbOutOfDate.Location = New System.Drawing.Point(132, 59)
        Me.cbOutOfDate.Name = "cbOutOfDate"
        Me.cbOutOfDate.Size = New System.Drawing.Size(126, 19)
        Me.cbOutOfDate.TabIndex = 7
        Me.cbOutOfDate.Text = "Out of date"
        '
        'ctlStatusSelection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.cbOutOfDate)
        Me.Controls.Add(Me.cbImported)
        Me.Controls.Add(Me.cbOnline)
        Me.Controls.Add(Me.cbExcelImport)
        Me.Controls.Add(Me.cbGlobalDB)
        Me.Controls.Add(Me.cbEdited)
        Me.Controls.Add(Me.cbOriginal)
        Me.Controls.Add(Me.cbMissing)
        Me.Name = "ctlStatusSelection"
        Me.Size = New System.Drawing.Size(264, 84)
        Me.ResumeLayout(False)

    End Sub

End Class
