' Stand-in for WizardBase.WizardStep: one page of a WizardControl. A header at the top shows the
' page's Title, Subtitle and Icon; an optional panel on the left shows a colour gradient (LeftPair)
' and the BindingImage; the page's own controls go into ContentPanel, which fills the rest.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D

Namespace WizardBase

    ''' <summary>Two colours and the angle of the gradient between them.</summary>
    <TypeConverter(GetType(ExpandableObjectConverter))>
    Public Class ColorPair
        Friend Event Changed As EventHandler

        Private mBackColor1 As Color = Color.White
        Private mBackColor2 As Color = Color.White
        Private mGradient As Integer

        Public Property BackColor1 As Color
            Get
                Return mBackColor1
            End Get
            Set(value As Color)
                mBackColor1 = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property BackColor2 As Color
            Get
                Return mBackColor2
            End Get
            Set(value As Color)
                mBackColor2 = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        ''' <summary>The angle of the gradient in degrees (90 = top to bottom).</summary>
        Public Property Gradient As Integer
            Get
                Return mGradient
            End Get
            Set(value As Integer)
                mGradient = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property
    End Class

    <ToolboxItem(False)>
    Public Class WizardStep
        Inherits UserControl

        Private Const HeaderHeight As Integer = 80
        Private Const LeftPanelWidth As Integer = 164

        Private ReadOnly mHeader As New Panel() With {.Dock = DockStyle.Top, .Height = HeaderHeight, .BackColor = Color.White}
        Private ReadOnly mTitle As New Label() With {.AutoSize = False, .Location = New Point(12, 10), .Height = 24, .Font = New Font(SystemFonts.DefaultFont.FontFamily, 12.0F, FontStyle.Bold), .BackColor = Color.Transparent}
        Private ReadOnly mSubtitle As New Label() With {.AutoSize = False, .Location = New Point(24, 38), .Height = 36, .BackColor = Color.Transparent}
        Private ReadOnly mIconBox As New PictureBox() With {.Size = New Size(48, 48), .SizeMode = PictureBoxSizeMode.CenterImage, .BackColor = Color.Transparent}
        Private ReadOnly mLeftPanel As New Panel() With {.Dock = DockStyle.Left, .Width = LeftPanelWidth}
        Private mIcon As Icon
        Private mBindingImage As Image

        Public Sub New()
            ContentPanel = New Panel() With {.Dock = DockStyle.Fill, .Name = "ContentPanel"}
            mHeader.Controls.Add(mTitle)
            mHeader.Controls.Add(mSubtitle)
            mHeader.Controls.Add(mIconBox)
            AddHandler mHeader.Resize, Sub() LayoutHeader()
            AddHandler mHeader.Paint, Sub(s, e) e.Graphics.DrawLine(SystemPens.ControlDark, 0, HeaderHeight - 1, mHeader.Width, HeaderHeight - 1)
            AddHandler mLeftPanel.Paint, AddressOf PaintLeftPanel
            AddHandler LeftPair.Changed, Sub() mLeftPanel.Invalidate()
            ' the last one added is docked first: header, then left panel, then the content fills the rest
            Controls.Add(ContentPanel)
            Controls.Add(mLeftPanel)
            Controls.Add(mHeader)
            LayoutHeader()
        End Sub

        ''' <summary>The panel that holds the page's own controls.</summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public ReadOnly Property ContentPanel As Panel

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public ReadOnly Property LeftPair As New ColorPair()

        Public Property Title As String
            Get
                Return mTitle.Text
            End Get
            Set(value As String)
                mTitle.Text = value
            End Set
        End Property

        Public Property Subtitle As String
            Get
                Return mSubtitle.Text
            End Get
            Set(value As String)
                mSubtitle.Text = value
            End Set
        End Property

        ''' <summary>Shown at the right of the header.</summary>
        Public Shadows Property Icon As Icon
            Get
                Return mIcon
            End Get
            Set(value As Icon)
                mIcon = value
                mIconBox.Image = If(value Is Nothing, Nothing, value.ToBitmap())
            End Set
        End Property

        ''' <summary>Drawn at the bottom of the left panel.</summary>
        Public Property BindingImage As Image
            Get
                Return mBindingImage
            End Get
            Set(value As Image)
                mBindingImage = value
                mLeftPanel.Invalidate()
            End Set
        End Property

        Public Property LeftPanelVisible As Boolean
            Get
                Return mLeftPanel.Visible
            End Get
            Set(value As Boolean)
                mLeftPanel.Visible = value
            End Set
        End Property

        Private Sub LayoutHeader()
            mIconBox.Location = New Point(Math.Max(0, mHeader.Width - mIconBox.Width - 12), (HeaderHeight - mIconBox.Height) \ 2)
            mTitle.Width = Math.Max(0, mIconBox.Left - mTitle.Left - 8)
            mSubtitle.Width = Math.Max(0, mIconBox.Left - mSubtitle.Left - 8)
        End Sub

        Private Sub PaintLeftPanel(sender As Object, e As PaintEventArgs)
            Dim r = mLeftPanel.ClientRectangle
            If r.Width <= 0 OrElse r.Height <= 0 Then Return
            Using b As New LinearGradientBrush(r, LeftPair.BackColor1, LeftPair.BackColor2, LeftPair.Gradient)
                e.Graphics.FillRectangle(b, r)
            End Using
            If mBindingImage IsNot Nothing Then
                e.Graphics.DrawImage(mBindingImage, (r.Width - mBindingImage.Width) \ 2, r.Height - mBindingImage.Height - 8)
            End If
        End Sub
    End Class

End Namespace
