Imports System.Windows.Forms
Imports System.Windows.Forms.VisualStyles
Imports Microsoft.Data.ConnectionUI

''' <summary>
''' A home-made progress bar, useful because many users choose high-contrast themes and the standard Windows progress bar is always the same color.
''' </summary>
Friend Class SmoothProgress

    ' UserControl variables:
    Private iMinimum As Integer = 0
    Private iMaximum As Integer = 100
    Private iValue As Integer = 0
    ''' <summary>
    ''' SystemColors.Highlight follows the active Windows theme, including high-contrast ones.
    ''' </summary>
    Private clrBarColor As Drawing.Color = Drawing.SystemColors.Highlight

    Public Sub New()
        Me.InitializeComponent()
        ' A derived override runs here before the derived constructor body, so it must not rely on
        ' fields set there.
        ml_UpdateControls()
        ' Removed again in SmoothProgress_Disposed. Otherwise the shared event keeps a reference
        ' to this control after disposal.
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    ''' <summary>
    ''' Browsable makes Text appear in the designer, where UserControl hides it. The bar paints this
    ''' text centred.
    ''' </summary>
    <System.ComponentModel.Browsable(True)> _
    Public Overrides Property Text As String
        Get
            Return MyBase.Text
        End Get
        Set(value As String)
            ' Repaints only on a real change, and does so at once through Refresh rather than a
            ' deferred Invalidate.
            If value <> Text Then
                MyBase.Text = value
                Refresh()
            End If
        End Set
    End Property

    'Set or Get the Minimum value of the Progress Bar Container
    Public Property Minimum() As Integer
        Get
            Return iMinimum
        End Get
        Set(ByVal value As Integer)
            'First make sure that the value that we are setting for our mimimum
            'is not greater than our Maximum value, if it is, then set out max
            'value to be the same as our new Minimum.
            If (value) > (iMaximum) Then
                ' Keeps iMinimum <= iMaximum. The stored value is not re-clamped to the new range.
                iMaximum = value
            End If

            'set new value
            iMinimum = value

            'force redraw
            Me.Invalidate()
        End Set
    End Property

    'Set or Get the Maximum value of the Progress Bar Container
    Public Property Maximum() As Integer
        Get
            Return iMaximum
        End Get
        Set(ByVal value As Integer)
            'First make sure that the value that we are setting for our maximum
            'is not lesser than our Minimum value, if it is, then set out Min
            'value to be the same as our new Maximum.
            If value < iMinimum Then
                ' Same rule from the other side: lowering Maximum below Minimum drags Minimum down
                ' with it.
                iMinimum = value
            End If

            'set new value
            iMaximum = value

            'force redraw
            Me.Invalidate()
        End Set
    End Property

    'Set or Get the value of the Progress Bar Container
    Public Property Value() As Integer
        Get
            Return iValue
        End Get
        Set(ByVal value As Integer)
            Dim OldValue As Integer 'track the old value so we can compare

            'assign the current setting to the oldvalue, this is used later
            OldValue = iValue

            'First check that what value was passed in was not more or less
            'than either the Max or Min. If it is then set it to either Max
            'or Min, which ever was broken.
            If value < iMinimum Then
                iValue = iMinimum
            ElseIf value > iMaximum Then
                iValue = iMaximum
            Else
                iValue = value
            End If

            ' An empty range would divide by zero below, so nothing is invalidated here. Paint
            ' draws such a range as a full bar.
            If iMaximum > iMinimum Then
                'Create 2 rectangles and then compare them to only redraw what is
                'needed and not the whole screen. This will eliminate the flickering
                'effect when resized and value changes occur.
                Dim inRect As New System.Drawing.Rectangle(Me.ClientRectangle.X, Me.ClientRectangle.Y, Me.ClientRectangle.Width, Me.ClientRectangle.Height)

                'calculate percent of value
                Dim oldPercent As Double = (OldValue - iMinimum) / (iMaximum - iMinimum)
                Dim iptPercent As Double = (iValue - iMinimum) / (iMaximum - iMinimum)

                ' Example: range 0..100, width 200, value 25 to 50 gives percents 0.25 and 0.5.
                ' The strip starts at x = 50 and is 50 wide, or 51 after the extra pixel.
                If iValue > OldValue Then
                    inRect.X = CInt(oldPercent * Me.ClientRectangle.Width)
                    inRect.Width = CInt((iptPercent - oldPercent) * Me.ClientRectangle.Width)
                Else
                    inRect.X = CInt(iptPercent * Me.ClientRectangle.Width)
                    inRect.Width = CInt((oldPercent - iptPercent) * Me.ClientRectangle.Width)
                End If

                If inRect.Width < (Me.ClientRectangle.Width) Then
                    inRect.Width += 1 ' Extra pixel to cover the old progress marker when expanding
                End If

                ' Update paints the invalidated strip immediately, so the bar moves even while the
                ' calling code keeps working.
                Me.Invalidate(inRect)
                Me.Update()
            End If
        End Set
    End Property

    'Set or Get the Colour of the progress bar
    Public Property ProgressBarColor() As Drawing.Color
        Get
            Return clrBarColor
        End Get
        Set(ByVal value As Drawing.Color)
            clrBarColor = value
            ' Make sure you re-draw when a new colour is passed
            Me.Invalidate()
        End Set
    End Property

    Private Sub UserControl1_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        'the only thing we should do on resize is redraw so the control looks exactly the same
        Me.Invalidate()
    End Sub

    Private Sub SmoothProgress_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        Try
            Dim g As Graphics = e.Graphics
            Dim SolidBrush As New SolidBrush(clrBarColor)
            ' An empty range keeps 1 and draws the bar full.
            Dim iPercent As Double = 1 'default to 1 to make it full bar
            Dim inRect As Rectangle = Me.ClientRectangle

            'Calculate the percentage of what we have to draw using a simple
            ' rule of three in maths.
            '                 then value = max.               then Rect.Width = width
            '                 then value =  x               then Rect.Width =  y
            If iMaximum > iMinimum Then
                iPercent = ((iValue - iMinimum) / (iMaximum - iMinimum))
            End If
            inRect.Width = CInt(inRect.Width * iPercent)

            ' Draw Using A Rectangle Of N Width Where N Equals The Percentage
            g.FillRectangle(SolidBrush, inRect)

            ' Pens.White is one pixel wide, so the right and bottom lines sit one pixel inside the
            ' edge and stay visible.
            Dim lineWidth As Integer = Drawing.Pens.White.Width
            g.DrawLine(Drawing.Pens.DarkGray, New Point(Me.ClientRectangle.Left, Me.ClientRectangle.Top), New Point(Me.ClientRectangle.Width - lineWidth, Me.ClientRectangle.Top))
            g.DrawLine(Drawing.Pens.DarkGray, New Point(Me.ClientRectangle.Left, Me.ClientRectangle.Top), New Point(Me.ClientRectangle.Left, Me.ClientRectangle.Height - lineWidth))
            g.DrawLine(Drawing.Pens.White, New Point(Me.ClientRectangle.Left, Me.ClientRectangle.Height - lineWidth), New Point(Me.ClientRectangle.Width - lineWidth, Me.ClientRectangle.Height - lineWidth))
            g.DrawLine(Drawing.Pens.White, New Point(Me.ClientRectangle.Width - lineWidth, Me.ClientRectangle.Top), New Point(Me.ClientRectangle.Width - lineWidth, Me.ClientRectangle.Height - lineWidth))

            Dim drawFont As New Font("Arial", 8)
            Dim drawBrush As New SolidBrush(Drawing.Color.Black)
            Dim textFormat As New StringFormat
            textFormat.Alignment = StringAlignment.Center
            textFormat.LineAlignment = StringAlignment.Center

            ' The first pass draws the whole caption in black over bar and background alike.
            g.DrawString(MyBase.Text, drawFont, drawBrush, Me.ClientRectangle.Width / 2, Me.ClientRectangle.Height / 2, textFormat)

            ' The second pass redraws the caption in white, clipped to the filled part, so text
            ' over the bar colour stays readable.
            g.SetClip(inRect)
            drawBrush.Color = Drawing.Color.White
            g.DrawString(MyBase.Text, drawFont, drawBrush, Me.ClientRectangle.Width / 2, Me.ClientRectangle.Height / 2, textFormat)

            textFormat.Dispose()
            drawBrush.Dispose()
            drawFont.Dispose()
            SolidBrush.Dispose()

        Catch ex As Exception
            ' NOTE: we can error on this control a LOT.
            Dim dlg As frmError = New frmError()
            dlg.ShowError(ex, "Unhandled error in SmoothProgress_Paint")
        End Try
    End Sub

    ''' <summary>
    ''' Called from the constructor and on every LanguageChanged. The base version does nothing.
    ''' </summary>
    Protected Overridable Sub ml_UpdateControls()
        ' Do nothing -- derived classes can override
    End Sub

    Private Sub SmoothProgress_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub
End Class
