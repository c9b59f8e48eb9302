' Stand-in for WizardBase.WizardControl: a wizard that shows one WizardStep at a time above a row
' of Help, Back, Next/Finish and Cancel buttons. Back and Next move between the steps, with the
' BeforeMovePage event (which may pick another page or cancel the move) and AfterMovePage; on the
' last step Next reads Finish and raises FinishButtonClick. The first step is shown, with
' AfterMovePage, when the control is loaded.
Imports System.ComponentModel

Namespace WizardBase

    ''' <summary>The way a page move goes.</summary>
    Public Enum GHPWizNavMoveDirection
        ''' <summary>The first page is shown when the wizard opens.</summary>
        Start
        [Next]
        Back
    End Enum

    ''' <summary>The steps of a wizard, in page order.</summary>
    Public Class WizardStepCollection
        Inherits Collections.ObjectModel.Collection(Of WizardStep)

        Private ReadOnly mOwner As WizardControl

        Friend Sub New(owner As WizardControl)
            mOwner = owner
        End Sub

        Public Sub AddRange(steps As WizardStep())
            For Each s In steps
                Add(s)
            Next
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As WizardStep)
            MyBase.InsertItem(index, item)
            mOwner.StepAdded(item)
        End Sub
    End Class

    Public Class WizardControl
        Inherits UserControl

        Public Delegate Sub BeforeMovePageEventHandler(Direction As GHPWizNavMoveDirection, WizPageCurrent As WizardStep, WizPageMoveTo As WizardStep, PageCurrentNum As Integer, ByRef PageMoveToNum As Integer, ByRef Cancel As Boolean)
        Public Delegate Sub AfterMovePageEventHandler(Direction As GHPWizNavMoveDirection, WizPageLast As WizardStep, WizPageCurrent As WizardStep, PageMoveFromNum As Integer, PageCurrentNum As Integer)

        ''' <summary>Before a page move; the handler may change the page number to go to, or cancel.</summary>
        Public Event BeforeMovePage As BeforeMovePageEventHandler
        ''' <summary>After a page move, with the page left (Nothing on opening) and the page shown.</summary>
        Public Event AfterMovePage As AfterMovePageEventHandler
        Public Event HelpButtonClick As EventHandler
        Public Event FinishButtonClick As EventHandler
        Public Event CancelButtonClick As EventHandler

        Private ReadOnly mButtonBar As New Panel() With {.Dock = DockStyle.Bottom}
        Private ReadOnly mHelp As New Button() With {.Text = "Help"}
        Private ReadOnly mBack As New Button() With {.Text = "< Back"}
        Private ReadOnly mNext As New Button() With {.Text = "Next >"}
        Private ReadOnly mCancel As New Button() With {.Text = "Cancel"}
        Private ReadOnly mPageInfo As New Label() With {.AutoSize = False, .TextAlign = ContentAlignment.MiddleLeft}

        Private mCurrent As Integer = -1
        Private mNextCaption As String = "Next >"
        Private mFinishCaption As String = "Finish"
        Private mPageInformationMask As String = ""
        Private mButtonHeight As Integer = 24
        Private mButtonSpacing As Integer = 8
        Private mButtonWidth As Integer = 75
        ' what was asked for; Control.Visible reads False while the wizard itself is not shown
        Private mCancelVisible As Boolean = True
        Private mHelpVisible As Boolean = True

        Public Sub New()
            WizardSteps = New WizardStepCollection(Me)
            mButtonBar.Controls.AddRange(New Control() {mHelp, mPageInfo, mBack, mNext, mCancel})
            AddHandler mButtonBar.Layout, Sub() LayoutButtons()
            AddHandler mButtonBar.Paint, Sub(s, e) e.Graphics.DrawLine(SystemPens.ControlDark, 0, 0, mButtonBar.Width, 0)
            AddHandler mHelp.Click, Sub(s, e) RaiseEvent HelpButtonClick(Me, EventArgs.Empty)
            AddHandler mCancel.Click, Sub(s, e) RaiseEvent CancelButtonClick(Me, EventArgs.Empty)
            AddHandler mBack.Click, Sub(s, e) MoveBy(-1)
            AddHandler mNext.Click, AddressOf NextClicked
            Controls.Add(mButtonBar)
            LayoutButtons()
        End Sub

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public ReadOnly Property WizardSteps As WizardStepCollection

        ''' <summary>The number of the page shown (0 for the first), -1 before the wizard opens.</summary>
        Public ReadOnly Property CurrentStepIndex As Integer
            Get
                Return mCurrent
            End Get
        End Property

        Friend Sub StepAdded(s As WizardStep)
            s.Dock = DockStyle.Fill
            s.Visible = (WizardSteps.Count = 1)
            Controls.Add(s)
            s.BringToFront()
            UpdateButtons()
        End Sub

        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            If mCurrent < 0 AndAlso WizardSteps.Count > 0 Then
                ShowPage(0)
                RaiseEvent AfterMovePage(GHPWizNavMoveDirection.Start, Nothing, WizardSteps(0), -1, 0)
            End If
        End Sub

        Private Sub NextClicked(sender As Object, e As EventArgs)
            If mCurrent >= WizardSteps.Count - 1 Then
                RaiseEvent FinishButtonClick(Me, EventArgs.Empty)
            Else
                MoveBy(1)
            End If
        End Sub

        Private Sub MoveBy(delta As Integer)
            Dim target = mCurrent + delta
            If target < 0 OrElse target >= WizardSteps.Count Then Return
            Dim direction = If(delta > 0, GHPWizNavMoveDirection.Next, GHPWizNavMoveDirection.Back)
            Dim cancel = False
            Dim fromStep = If(mCurrent >= 0, WizardSteps(mCurrent), Nothing)
            RaiseEvent BeforeMovePage(direction, fromStep, WizardSteps(target), mCurrent, target, cancel)
            If cancel OrElse target < 0 OrElse target >= WizardSteps.Count OrElse target = mCurrent Then Return
            Dim fromNum = mCurrent
            ShowPage(target)
            RaiseEvent AfterMovePage(direction, fromStep, WizardSteps(target), fromNum, target)
        End Sub

        Private Sub ShowPage(index As Integer)
            mCurrent = index
            For i = 0 To WizardSteps.Count - 1
                WizardSteps(i).Visible = (i = index)
            Next
            mBack.Enabled = index > 0
            UpdateButtons()
        End Sub

        Private Sub UpdateButtons()
            Dim shown = Math.Max(mCurrent, 0)
            mNext.Text = If(shown >= WizardSteps.Count - 1, mFinishCaption, mNextCaption)
            If String.IsNullOrEmpty(mPageInformationMask) OrElse WizardSteps.Count = 0 Then
                mPageInfo.Text = ""
            Else
                mPageInfo.Text = String.Format(mPageInformationMask, shown + 1, WizardSteps.Count)
            End If
        End Sub

        Private Sub LayoutButtons()
            mButtonBar.Height = mButtonHeight + 2 * mButtonSpacing
            For Each b In New Button() {mHelp, mBack, mNext, mCancel}
                b.Size = New Size(mButtonWidth, mButtonHeight)
                b.Top = mButtonSpacing
            Next
            Dim x = mButtonBar.Width - mButtonSpacing
            If mCancelVisible Then
                x -= mButtonWidth
                mCancel.Left = x
                x -= mButtonSpacing
            End If
            x -= mButtonWidth
            mNext.Left = x
            x -= mButtonWidth
            mBack.Left = x
            mHelp.Left = mButtonSpacing
            Dim infoLeft = If(mHelpVisible, mHelp.Right + mButtonSpacing, mButtonSpacing)
            mPageInfo.SetBounds(infoLeft, mButtonSpacing, Math.Max(0, mBack.Left - mButtonSpacing - infoLeft), mButtonHeight)
        End Sub

        Public Property BackCaption As String
            Get
                Return mBack.Text
            End Get
            Set(value As String)
                mBack.Text = value
            End Set
        End Property

        Public Property NextCaption As String
            Get
                Return mNextCaption
            End Get
            Set(value As String)
                mNextCaption = value
                UpdateButtons()
            End Set
        End Property

        Public Property FinishCaption As String
            Get
                Return mFinishCaption
            End Get
            Set(value As String)
                mFinishCaption = value
                UpdateButtons()
            End Set
        End Property

        Public Property CancelCaption As String
            Get
                Return mCancel.Text
            End Get
            Set(value As String)
                mCancel.Text = value
            End Set
        End Property

        Public Property HelpCaption As String
            Get
                Return mHelp.Text
            End Get
            Set(value As String)
                mHelp.Text = value
            End Set
        End Property

        ''' <summary>The page information shown beside the buttons, e.g. "Page {0} of {1}".</summary>
        Public Property PageInformationMask As String
            Get
                Return mPageInformationMask
            End Get
            Set(value As String)
                mPageInformationMask = value
                UpdateButtons()
            End Set
        End Property

        Public Property BackEnabled As Boolean
            Get
                Return mBack.Enabled
            End Get
            Set(value As Boolean)
                mBack.Enabled = value
            End Set
        End Property

        Public Property NextFinishEnabled As Boolean
            Get
                Return mNext.Enabled
            End Get
            Set(value As Boolean)
                mNext.Enabled = value
            End Set
        End Property

        Public Property CancelEnabled As Boolean
            Get
                Return mCancel.Enabled
            End Get
            Set(value As Boolean)
                mCancel.Enabled = value
            End Set
        End Property

        Public Property CancelVisible As Boolean
            Get
                Return mCancelVisible
            End Get
            Set(value As Boolean)
                mCancelVisible = value
                mCancel.Visible = value
                LayoutButtons()
            End Set
        End Property

        Public Property HelpEnabled As Boolean
            Get
                Return mHelp.Enabled
            End Get
            Set(value As Boolean)
                mHelp.Enabled = value
            End Set
        End Property

        Public Property HelpVisible As Boolean
            Get
                Return mHelpVisible
            End Get
            Set(value As Boolean)
                mHelpVisible = value
                mHelp.Visible = value
                LayoutButtons()
            End Set
        End Property

        Public Property ButtonHeight As Integer
            Get
                Return mButtonHeight
            End Get
            Set(value As Integer)
                mButtonHeight = value
                LayoutButtons()
            End Set
        End Property

        Public Property ButtonSpacing As Integer
            Get
                Return mButtonSpacing
            End Get
            Set(value As Integer)
                mButtonSpacing = value
                LayoutButtons()
            End Set
        End Property

        Public Property ButtonWidth As Integer
            Get
                Return mButtonWidth
            End Get
            Set(value As Integer)
                mButtonWidth = value
                LayoutButtons()
            End Set
        End Property
    End Class

End Namespace
