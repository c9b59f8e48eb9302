' Provides an image cell that stacks 16-pixel flag icons vertically, one for each flag on the
' row's clsLanguageGridRow: line break, verbatim, interpolated string, attribute, and either
' case-sensitive or case-insensitive duplicate. GetPreferredSize counts these flags to tell the
' grid how tall the row needs to be. Paint draws the icons top to bottom in the same order, but
' only for translatable nodes of a project with a translation store. Image bitmaps and offsets
' come from the owning clsDvgFlagIconsColumn.
Imports System.ComponentModel
Imports System.Windows.Forms


Public Class clsDvgFlagIconsCell

  Inherits DataGridViewImageCell



  '   ==================================================================================================


  'Properties::

  Protected Overrides Function GetPreferredSize(graphics As Graphics, cellStyle As DataGridViewCellStyle, rowIndex As Integer, constraintSize As Size) As Size


    ' Starts at 0, so a negative row index or a missing node gives the minimum height of 3.
    Dim NrOfImages As Integer
    Dim ReqHeight As Integer

    If rowIndex >= 0 Then
      Dim Column = Me.OwningColumn
      Dim Flgcell = DirectCast(GetVirtualNode(DataGridView, rowIndex), clsLanguageGridRow)
      Dim SourceNode = TryCast(Flgcell, clsSourceNode)

      If Flgcell IsNot Nothing Then
        If Flgcell.ContainsLineBreak Then NrOfImages += 1
        If Flgcell.IsVerbatim Then NrOfImages += 1
        If SourceNode IsNot Nothing _
        AndAlso SourceNode.IsInterpolatedString Then NrOfImages += 1
        If IsAttribute(Flgcell.NodeType) Then NrOfImages += 1
        ' Only one duplicate icon is counted, and the case-sensitive flag takes precedence over
        ' the case-insensitive one, as in Paint.
        If Flgcell.TextIsDuplicate_CS Then
          NrOfImages += 1
        ElseIf Flgcell.TextIsDuplicate_CI Then
          NrOfImages += 1
        End If
      End If
    End If

    ' For example, a verbatim text that is also an attribute parameter needs 3 + 16×2 = 35 px. The
    ' width is fixed at 18.
    ReqHeight = 3 + 16 * NrOfImages   '5 images each 16 pixel high + 3 pixel border
    Return New Size(18, ReqHeight)

  End Function 'GetPreferredSize



  '   ==================================================================================================


  'Public Functions:

  Protected Overrides Sub Paint(graphics As Graphics, _
                                clipBounds As Rectangle, _
                                cellBounds As Rectangle, _
                                rowIndex As Integer, _
                                elementState As DataGridViewElementStates, _
                                value As Object, _
                                formattedValue As Object, _
                                errorText As String, _
                                cellStyle As DataGridViewCellStyle, _
                                advancedBorderStyle As DataGridViewAdvancedBorderStyle, _
                                paintParts As DataGridViewPaintParts)


    If rowIndex >= 0 Then

      Dim StateSave = graphics.BeginContainer() 'save the original state of the graphics object  

      'Only (? The description does not seem to spend the whole cell) this part of the image
      graphics.SetClip(cellBounds)

      If (elementState And DataGridViewElementStates.Selected) <> DataGridViewElementStates.None Then
        graphics.Clear(cellStyle.SelectionBackColor)
      Else
        graphics.Clear(cellStyle.BackColor)
      End If

      ' Unlike the sun-moon-stars and tick columns, this cell keeps all four borders.
      PaintBorder(graphics, clipBounds, cellBounds, cellStyle, advancedBorderStyle)

      Dim Column = TryCast(OwningColumn, clsDvgFlagIconsColumn)

      Dim Flgcell = DirectCast(GetVirtualNode(DataGridView, rowIndex), clsLanguageGridRow)

      Dim SourceNode = TryCast(Flgcell, clsSourceNode)

      If Flgcell IsNot Nothing _
      AndAlso Flgcell.MLProject IsNot Nothing _
      AndAlso Flgcell.MLProject.TranslationStore IsNot Nothing Then

        ' Icon positions are offsets from the cell's top-left corner, taken from the owning
        ' column.
        Dim ImageLeft = cellBounds.X + Column.ImageLeft
        Dim ImageTop = cellBounds.Y + Column.ImageTop

        Dim InfoText As String = String.Empty

        If IsTranslatable(Flgcell.NodeType) Then
          If Flgcell.ContainsLineBreak Then
            graphics.DrawImage(Column.ImageLineBreak, New Point(ImageLeft, ImageTop))
            ' Each drawn icon pushes the next one 16 px down, which matches the per-image height
            ' added in GetPreferredSize.
            ImageTop += 16
            ' Each flag also appends a line of explanation to InfoText. ml_string takes a numeric
            ' text ID and a default English text.
            AppendOnNewLine(InfoText, MLString.ml_string(1104, "Text contains a line break."))
          End If
          If Flgcell.IsVerbatim Then
            graphics.DrawImage(Column.ImageVerbatim, New Point(ImageLeft, ImageTop))
            ImageTop += 16
            AppendOnNewLine(InfoText, MLString.ml_string(1232, "Verbatim text"))
          End If
          If SourceNode IsNot Nothing _
          AndAlso SourceNode.IsInterpolatedString Then
            graphics.DrawImage(Column.ImageInterpolatedString, New Point(ImageLeft, ImageTop))
            ImageTop += 16
            AppendOnNewLine(InfoText, "Interpolated string")
          End If
          If IsAttribute(Flgcell.NodeType) Then
            graphics.DrawImage(Column.ImageAttribute, New Point(ImageLeft, ImageTop))
            ImageTop += 16
            AppendOnNewLine(InfoText, MLString.ml_string(1362, "Text is the parameter of an attribute"))
          End If
          ' Case-sensitive duplication is checked first, so a text flagged both ways shows only
          ' the duplicate icon.
          If Flgcell.TextIsDuplicate_CS Then
            graphics.DrawImage(Column.ImageDuplicate, New Point(ImageLeft, ImageTop))
            ImageTop += 16
            AppendOnNewLine(InfoText, MLString.ml_string(2918, "The same text is defined twice"))
          ElseIf Flgcell.TextIsDuplicate_CI Then
            graphics.DrawImage(Column.ImageInconsistentCase, New Point(ImageLeft, ImageTop))
            ImageTop += 16
            AppendOnNewLine(InfoText, MLString.ml_string(2919, "The same text is defined with different case"))
          End If
        End If
      End If

      ' Ending the container removes the clip set at the start of painting.
      graphics.EndContainer(StateSave)  'restore the original state of the graphics object
    End If


  End Sub 'Paint

End Class
