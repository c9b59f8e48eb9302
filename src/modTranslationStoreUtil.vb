Option Explicit On
Option Strict On
Imports Microsoft.Win32

Module modTranslationStoreUtil
    Friend Sub CheckPreviousTextComment(ByVal TransStore As ITranslationStore, _
                                        ByVal StringID As Integer)
        Dim s As IStringID
        Dim Comment As String
        Dim Trans As ITranslation
        Dim DoCheck As Boolean = True
        s = TransStore.GetStringID(StringID)
        Comment = s.Comment
        ' The marker "Previous text:" and everything after it are cut from the string's comment.
        ' This happens only when no translation of that string is still out of date; a comment
        ' without the marker is left alone.
        Dim pindex As Integer = Comment.IndexOf("Previous text:")
        If pindex <> -1 Then
            For Each Trans In TransStore.TranslationsForID(StringID)
                If Trans.Status = ITranslation.enumTranslationStatus.tsOutOfDate Then
                    DoCheck = False
                    Exit For
                End If
            Next
            If DoCheck Then
                ' TrimEnd drops the space that sat before the marker. For example, "Button
                ' caption. Previous text: Old" is stored as "Button caption.".
                Comment = Comment.Substring(0, pindex).TrimEnd
                TransStore.SetComment(s, Comment)
            End If
        End If
    End Sub

End Module
