''' <summary>
''' One line of the action grid in frmAddLanguageSelect2: a step that adds language selection to a
''' project, with its state before (Initial) and after (Final) the steps were carried out.
''' </summary>
Friend Class clsActionListItem

    ''' <summary>
    ''' The state of a step before or after the run; asNotApplicable is what a new item starts with
    ''' for both.
    ''' </summary>
    Public Enum enumActionState
        asDone
        asNotDone
        asNotApplicable
    End Enum

    ''' <summary>
    ''' ac_NoAction, as the first member, is the value 0, which is what an unset field of this type
    ''' holds.
    ''' </summary>
    Public Enum enumActionCode
        ac_NoAction
        ac_LangSelect_AddForm
        ac_LangSelect_AddAppEventsVB
        ac_LangSelect_AddStartupHandler
        ac_LangSelect_ShowFromStartupHandler
        ac_LangSelect_AddSubMain
        ac_LangSelect_ShowFromSubMain
        ac_LangSelect_StartApplication
        ac_LangSelect_SubMainStartup
        ac_LangSelect_AddAppDefnXaml
        ac_LangSelect_AddAppDefnCodeCS
        ac_LangSelect_AddAppDefnCodeVB
        ac_LangSelect_AddAppDefnStartupHandlerCS
        ac_LangSelect_AddAppDefnStartupHandlerVB
        ac_LangSelect_ShowFromWpfStartupHandlerCS
        ac_LangSelect_ShowFromWpfStartupHandlerVB
        ac_LangSelect_AddOnLaunchedCS
        ac_LangSelect_AddOnLaunchedVB
        ac_LangSelect_ShowFromOnLaunchedCS
        ac_LangSelect_ShowFromOnLaunchedVB
    End Enum

    Private mActionCode As enumActionCode
    Private mActionName As String
    Private mInitial As clsStatusAndText
    Private mFinal As clsStatusAndText

    ''' <summary>
    ''' A new step is not applicable before and not done after, until its states are set.
    ''' </summary>
    Public Sub New(ByVal ActionCode As enumActionCode, ByVal ActionName As String)
        ' Initial and Final both start as asNotApplicable with an empty text until SetInitialState
        ' or SetFinalState replace them.
        mActionCode = ActionCode
        mActionName = ActionName
        mInitial = New clsStatusAndText(enumActionState.asNotApplicable, "")
        mFinal = New clsStatusAndText(enumActionState.asNotApplicable, "")
    End Sub

    Public ReadOnly Property ActionCode As enumActionCode
        Get
            Return mActionCode
        End Get
    End Property

    Public ReadOnly Property ActionName As String
        Get
            Return mActionName
        End Get
    End Property

    Public ReadOnly Property Initial As clsStatusAndText
        Get
            Return mInitial
        End Get
    End Property

    Public ReadOnly Property Final As clsStatusAndText
        Get
            Return mFinal
        End Get
    End Property

    ''' <summary>
    ''' InitialState and FinalState read the Status of whichever clsStatusAndText the item holds
    ''' now, so they follow the latest Set call.
    ''' </summary>
    Public ReadOnly Property InitialState As enumActionState
        Get
            Return mInitial.Status
        End Get
    End Property

    Public ReadOnly Property FinalState As enumActionState
        Get
            Return mFinal.Status
        End Get
    End Property

    ''' <summary>
    ''' The Set methods put a new clsStatusAndText in place instead of changing the old one, so an
    ''' object fetched earlier through Initial or Final keeps the earlier state and text.
    ''' </summary>
    Public Sub SetInitialState(ByVal State As enumActionState, ByVal Text As String)
        mInitial = New clsStatusAndText(State, Text)
    End Sub

    Public Sub SetFinalState(ByVal State As enumActionState, ByVal Text As String)
        mFinal = New clsStatusAndText(State, Text)
    End Sub
End Class
