' Tree-grid node for one translation-memory row; -1 in its numeric fields marks a value not yet
' set.
Option Explicit On
Imports TreeGridViewVirtual

Friend Class clsTransMemoryGridItem : Inherits TreeGridNode

    Public NumberOfWords As Integer
    Public TextIDInTargetLanguage As Integer
    Public StringID As Integer
    Public OriginalText As String
    Public Translation As String

    Public Sub New()
        NumberOfWords = -1
        TextIDInTargetLanguage = -1
        StringID = -1
    End Sub
    ' Sort the root nodes in descending order.
    Public Shared Function CompareNumberOfWordsDesc(ByVal n1 As TreeGridNode, ByVal n2 As TreeGridNode) As Integer
        Dim rowItem1 As clsTransMemoryGridItem = CType(n1, clsTransMemoryGridItem)
        Dim rowItem2 As clsTransMemoryGridItem = CType(n2, clsTransMemoryGridItem)

        ' The result is positive when n2 has more words, so n2 sorts first: 5 words against 12
        ' gives 7. Both nodes must be clsTransMemoryGridItem, or CType throws.
        Return (rowItem2.NumberOfWords - rowItem1.NumberOfWords)
    End Function
End Class
