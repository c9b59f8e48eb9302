''' <summary>
''' Plain record of one control's names, index or count, scan ID and ProgID. The constructor starts
''' ControlsScanID at -1 and sets ProgID and CompilerName to empty strings.
''' </summary>
Friend Class ControlsNodeInfo
    Public SimpleName, CompilerName As String
    Public ArrayIndexOrCount, ControlsScanID As Int32
    Public ProgID As String

    Public Sub New()
        ControlsScanID = -1
        ProgID = ""
        CompilerName = ""
    End Sub
End Class
