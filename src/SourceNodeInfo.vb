''' <summary>
''' Holds one source-scan location: line, index on the line, scan ID, function name and relative
''' line. Each number starts at -1 and the name is empty.
''' </summary>
Class SourceNodeInfo
    Public LineNumber As Int32
    Public IndexOnLine As Int32
    Public SourceScanID As Int32
    Public FunctionName As String
    Public RelativeLineNumber As Int32
    Public Sub New()
        LineNumber = -1
        IndexOnLine = -1
        SourceScanID = -1
        FunctionName = ""
        RelativeLineNumber = -1
    End Sub
End Class
