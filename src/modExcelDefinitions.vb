''' <summary>
''' The values of Excel's own enumerations that the package passes to Excel through late binding,
''' and the lookup of a worksheet by the code name its VBA project gives it.
''' </summary>
Friend Module modExcelDefinitions

    Friend Enum XlLineStyle
        xlContinuous = 1
    End Enum

    Friend Enum XlBordersIndex
        xlEdgeLeft = 7
        xlEdgeRight = 10
    End Enum

    Friend Enum XlBorderWeight
        xlMedium = -4138
    End Enum

    Friend Enum XlColorIndex
        xlColorIndexAutomatic = -4105
        xlColorIndexNone = -4142
    End Enum

    Friend Enum XlConstants
        xlNone = -4142
        xlTop = -4160
    End Enum

    Friend Enum XlHAlign
        xlHAlignLeft = -4131
    End Enum

    Friend Enum XlFileFormat
        xlExcel8 = 56
        xlWorkbookNormal = -4143
    End Enum

    Friend Enum XlWBATemplate
        xlWBATWorksheet = -4167
    End Enum

    Friend Enum XlSheetVisibility
        xlSheetVisible = -1
        xlSheetVeryHidden = 2
    End Enum

    Friend Enum XlFindLookIn
        xlValues = -4163
    End Enum

    Friend Enum XlLookAt
        xlWhole = 1
    End Enum

    ''' <summary>
    ''' The worksheet of Worksheets whose CodeName is CodeName (ignoring case), or Nothing. Unlike
    ''' the tab name, the code name stays when the user renames a sheet.
    ''' </summary>
    Friend Function GetSheetByCodeName(ByVal Worksheets As Object, ByVal CodeName As String) As Object
        For Each Sheet As Object In Worksheets
            If String.Compare(CStr(Sheet.CodeName), CodeName, StringComparison.OrdinalIgnoreCase) = 0 Then
                Return Sheet
            End If
        Next
        Return Nothing
    End Function

End Module
