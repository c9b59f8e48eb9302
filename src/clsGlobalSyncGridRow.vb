' Holds one row of a tree grid comparing a language's global and project texts, with the sync
' action chosen for it; it carries data only and has no logic of its own.
Option Strict On
Imports TreeGridViewVirtual

Friend Class clsGlobalSyncGridRow
  Inherits TreeGridNode

  Public Enum enumAction
    actionNone
    actionNotEqual
    actionToGlobal
    actionToProject
    actionAlternative
    actionNewAlternative
    actionNewDisabled
    actionSame
    actionNull
  End Enum

  ''' <summary>
  ''' IDs and accelerator positions start at -1 and Action starts at actionNull until the row is
  ''' filled.
  ''' </summary>
  Public GlobalLangID As Integer = -1
  Public IetfTag As String = ""
  Public GlobalTextID As Integer = -1
  Public ProjectAccelPos As Integer = -1
  Public GlobalAccelPos As Integer = -1
  Public Action As enumAction = enumAction.actionNull

  Public GlobalLangName As String = ""
  Public ProjectLangName As String = ""
  Public GlobalText As String = ""
  Public ProjectText As String = ""
  Public FontName As String = ""
  Public FontSize As Integer = 8
End Class
