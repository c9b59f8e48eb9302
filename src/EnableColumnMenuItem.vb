''' <summary>
''' Menu item captioned with a culture's display name and exposing that MyCultureInfo through mci.
''' Its check mark copies ColumnVisible once, at construction, and does not follow later changes.
''' </summary>
Friend Class EnableColumnMenuItem
    Inherits ToolStripMenuItem
    Private mmci As MyCultureInfo

    Public Sub New(ByVal mci As MyCultureInfo)
        MyBase.New(mci.CultureInfo.DisplayName)
        Me.Checked = mci.ColumnVisible
        mmci = mci
    End Sub

    Public ReadOnly Property mci() As MyCultureInfo
        Get
            Return mmci
        End Get
    End Property
End Class
