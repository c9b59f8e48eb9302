Imports System.Drawing

''' <summary>
''' Fonts made from a name and a size, each made once and kept until Dispose. The grids that show
''' every text in its language's font use it, so a repaint makes no new font.
''' </summary>
Friend Class clsFontCache
    Implements IDisposable

    Private mFonts As New Dictionary(Of String, Font)

    Friend Function GetFont(ByVal FontName As String, ByVal FontSize As Single) As Font
        Dim Key As String = FontName & "|" & FontSize.ToString()
        Dim F As Font = Nothing
        If Not mFonts.TryGetValue(Key, F) Then
            F = New Font(FontName, FontSize)
            mFonts.Add(Key, F)
        End If
        Return F
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each F As Font In mFonts.Values
            F.Dispose()
        Next
        mFonts.Clear()
    End Sub
End Class
