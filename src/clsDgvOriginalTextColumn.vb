' Provides a text column that shows each row's original text, taken from the clsLanguageGridRow
' behind it. Formatting also writes that text back as the cell's value. It makes the cell
' read-only unless the node is translatable, and a flag stops that write from re-entering
' formatting. For source-code nodes, or any node in a project that is not managed code, the text
' is escaped for the project's language when the project is set to show escape sequences.
Imports System.ComponentModel
Imports System.Windows.Forms


Public Class clsDgvOriginalTextColumn
  Inherits DataGridViewTextBoxColumn


  '   ==================================================================================================


  Public Sub New()
    MyBase.New()

    MyBase.CellTemplate = New clsDgvOriginalTextCell()
  End Sub


  '   ==================================================================================================


  Public Overrides Function Clone() As Object

    Return DirectCast(MyBase.Clone(), clsDgvOriginalTextColumn)

  End Function 'Clone

End Class 'clsDgvOriginalTextColumn


Public Class clsDgvOriginalTextCell
  Inherits DataGridViewTextBoxCell


  '   ==================================================================================================


  Private mInternalUpdate As Boolean = False


  '   ==================================================================================================


  Public Overrides ReadOnly Property FormattedValueType As Type

    Get
      Return GetType(String)
    End Get

  End Property 'FormattedValueType


  '   ==================================================================================================


  Protected Overrides Function GetFormattedValue(value As Object,
                                                  rowIndex As Integer,
                                                  ByRef cellStyle As DataGridViewCellStyle,
                                                  valueTypeConverter As TypeConverter,
                                                  formattedValueTypeConverter As TypeConverter,
                                                  context As DataGridViewDataErrorContexts) As Object

    Dim TextManager As clsLanguageGridRow
    Dim Result = ""

    If rowIndex >= 0 Then
      TextManager = GetVirtualNode(Me.DataGridView, rowIndex)
      ' Defaults to read-only. Only translatable nodes clear it below.
      Dim ReadOnly_ = True

      If mInternalUpdate Then
        ' This branch is reached when SetValue or the ReadOnly change calls back into formatting.
        Result = Me.Value.ToString
      Else
        Try
          mInternalUpdate = True

          If TextManager IsNot Nothing _
          AndAlso IsTranslatable(TextManager.NodeType) Then
            Result = TextManager.OriginalText
            ReadOnly_ = False

            If TextManager.MLProject IsNot Nothing Then
              If IsSourceCodeInclRazor(TextManager.NodeType) _
              OrElse (TextManager.MLProject.ManagedCode = False) Then
                If TextManager.MLProject.ReallyShowEscapeSequences Then
                  Result = Escape(Result, TextManager.MLProject.ProgrammingLanguage, TextManager.IsVerbatim)
                End If
              End If
            End If
          End If  'IsTranslatable(.NodeType)

          ' VB's <> treats Nothing and an empty string as equal. Writing only on a change avoids
          ' raising a value change on every repaint.
          If Me.Value <> Result Then Me.SetValue(rowIndex, Result)

          If Me.ReadOnly <> ReadOnly_ Then Me.ReadOnly = ReadOnly_

        Finally
          ' The Finally block clears the flag even if escaping or SetValue throws, so later
          ' formatting does not keep returning the stored value.
          mInternalUpdate = False
        End Try
      End If 'mInternalUpdate

    End If  'rowIndex >= 0

    Return Result

  End Function 'GetFormattedValue

End Class 'clsDgvOriginalTextCell
