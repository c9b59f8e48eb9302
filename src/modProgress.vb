Module modProgress
    ''' <summary>
    ''' ProgressInternal is the real count. ProgressVisible is the last value written to the bar and
    ''' moves only in jumps of at least ProgressStep.
    ''' </summary>
    Public ProgressVisible As Integer
    Public ProgressInternal As Integer
    Public ProgressMax As Integer
    Public ProgressStep As Integer

    ''' <summary>
    ''' Initialise a Progress bar.
    ''' </summary>
    ''' <param name="Max">Number of steps this progress bar will represent.</param>
    Friend Sub InitProgressBar(ByVal Max As Integer, ByVal Caption As String)
        ProgressMax = Max
        ProgressInternal = 0
        ProgressVisible = 0
        'Visible steps so the bar can visibly update adequatley
        ProgressStep = CInt(ProgressMax / 1000)
        If ProgressStep = 0 Then ProgressStep = 1 '1 step for each 1000 table entries
        With spProgressGlobal
            .Text = Caption
            .Value = 0
            .Maximum = Max
            .Minimum = 0
            .Refresh()
        End With
    End Sub

    ''' <summary>
    ''' Increment the total steps in the progress bar.
    ''' </summary>
    ''' <param name="Difference">The number of extra steps to add to the progress bar.</param>
    Friend Sub IncrementProgressMax(ByVal Difference As Integer)
        AdjustProgressMax(ProgressMax + Difference)
    End Sub

    ''' <summary>
    ''' Adjust the total steps in the progress bar.
    ''' </summary>
    ''' <param name="Max">Total number of steps in the progress bar.</param>
    Friend Sub AdjustProgressMax(ByVal Max As Integer)
        ProgressMax = Max
        'Visible steps so the bar can visibly update adequatley
        ProgressStep = CInt(ProgressMax / 1000)
        If ProgressInternal > ProgressMax Then ' Just in case this is called before the Display progress bar has been allocated values.
            ProgressInternal = ProgressMax
            ProgressVisible = ProgressInternal
            spProgressGlobal.Value = ProgressVisible
        End If
        spProgressGlobal.Maximum = ProgressMax
        ProgressVisible = ProgressInternal
        spProgressGlobal.Value = ProgressVisible
        spProgressGlobal.Refresh()
    End Sub

    ''' <summary>
    ''' Increments the value of the progress bar.
    ''' </summary>
    Friend Sub IncrementProgressBar()
        SetProgressBar(ProgressInternal + 1)
    End Sub

    ''' <summary>
    ''' Sets the value of the progress bar.
    ''' </summary>
    ''' <param name="Value">The new location of the progress bar.</param>
    Friend Sub SetProgressBar(ByVal Value As Integer)
        ProgressInternal = Value
        'only update the bar as long as it is a resonable amount of visible progress
        If ProgressInternal <= ProgressMax Then
            ' Reaching ProgressMax always redraws, so the bar ends full even after a jump smaller
            ' than the step.
            If ProgressInternal = ProgressMax Then
                ProgressVisible = ProgressMax
                spProgressGlobal.Value = ProgressVisible
            ElseIf (ProgressInternal - ProgressVisible >= ProgressStep) OrElse (ProgressInternal - ProgressVisible <= -ProgressStep) Then
                ProgressVisible = ProgressInternal
                spProgressGlobal.Value = ProgressVisible
            End If
        End If
    End Sub
End Module
