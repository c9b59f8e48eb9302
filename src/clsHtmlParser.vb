' Turns one ASP.NET markup file into a tree of HtmlStringInfo nodes that hold its translatable
' text, its localizable control attributes and its embedded script. ScanSingleHtmlFile reads each
' character, or a short sequence such as "</" or "--%>", as an hpEvent, then looks up the action
' and next state in StateEventTable and runs that action. Pending text spans are flushed into text
' nodes. mAspStack keeps the open control, template and child-tag nodes, which collect children
' until their closing tags pop them. Afterwards each component, text or tag node without a
' meta:resourcekey gets a unique generated key.
Option Strict On
Option Explicit On
Imports EnvDTE
Imports System.IO
Imports System.Web.Razor.Parser
Imports System.Web.UI
Imports System.Text
Imports System.Xml
Imports System.Reflection
Imports Wintellect.PowerCollections

''' <summary>
''' Scan state lives in fields, so an instance runs one ScanSingleHtmlFile call at a time.
''' ScanSingleHtmlFile resets most fields at its start. mTagMap is built on the first call and then
''' reused. mScriptLanguage is not reset, so the last directive language carries over to the next
''' file scanned by the same instance.
''' </summary>
Friend Class clsHtmlParser
    ''' <summary>
    ''' One cell of StateEventTable: the action to run for a state and event pair, and the state to
    ''' move to afterwards.
    ''' </summary>
    Private Structure state_event
        Dim Action As hpAction
        Dim State As hpState

        Public Sub New(ByVal a As hpAction, ByVal s As hpState)
            Action = a
            State = s
        End Sub
    End Structure

    ''' <summary>
    ''' Row index into StateEventTable. The declaration order must match the order of the table's
    ''' rows, because the enum value itself is used as the array index.
    ''' </summary>
    Private Enum hpState
        ''' <summary>
        ''' Ordinary page text outside any tag. The scan starts here and comes back here after most
        ''' tags end.
        ''' </summary>
        hpsBasicText
        ''' <summary>
        ''' Entered after "&lt;", or after "&lt;%@" for a directive, before any name character.
        ''' Whitespace here is skipped, so "&lt;%@ Page" still yields the name Page.
        ''' </summary>
        hpsStartOfTag
        hpsStartOfClosingTag
        hpsTagName
        hpsClosingTagName
        ''' <summary>
        ''' A double-quoted string inside a tag that is not an attribute value. Everything up to the
        ''' next double quote is skipped, apart from embedded "&lt;%" blocks.
        ''' </summary>
        hpsQuotedStringInTag
        ''' <summary>
        ''' Inside an opening or closing tag after its name. This state waits for an attribute name
        ''' or for "&gt;", "/&gt;", "--&gt;" or "%&gt;", which end the tag through hpa_EOT.
        ''' </summary>
        hpsTag
        ''' <summary>
        ''' Entered on "&lt;!" for comments and declarations such as DOCTYPE. A "&gt;" returns to
        ''' text, and "--" moves into hpsComment.
        ''' </summary>
        hpsCommentTag
        ''' <summary>
        ''' Inside a "--" pair of an HTML comment. A second "--" goes back to hpsCommentTag, while
        ''' "--&gt;" ends the comment directly.
        ''' </summary>
        hpsComment
        ''' <summary>
        ''' A "&lt;% %&gt;" block met inside a tag, attribute or comment. The state that held it is
        ''' pushed on entry and popped back on "%&gt;", so the enclosing construct resumes
        ''' unchanged.
        ''' </summary>
        hpsPercentTag
        hpsAttributeName
        ''' <summary>
        ''' Whitespace followed a name. An "=" still leads to a value, while a letter or digit
        ''' starts a new attribute name.
        ''' </summary>
        hpsAfterAttributeName
        hpsBeforeAttributeValue
        hpsAttributeValue
        ''' <summary>
        ''' Inside a double-quoted value. Every character except the closing quote and "&lt;%"
        ''' accumulates, including spaces, "&gt;" and single quotes.
        ''' </summary>
        hpsQuotedAttributeValue
        hpsSingleQuotedAttrib
        ''' <summary>
        ''' Inside "&lt;%-- --%&gt;". Everything is skipped until "--%&gt;", where the comment text
        ''' is checked for MLHIDE.
        ''' </summary>
        hpsServerSideComment
        ''' <summary>
        ''' Inside a "&lt;% %&gt;" block that started in page text. The block is skipped here and
        ''' handed whole to Action_ScanASPScript at "%&gt;".
        ''' </summary>
        hpsASPScriptCode
        ''' <summary>
        ''' The body of a script element. Only "&lt;/" matters here, and it may be the start of the
        ''' closing script tag.
        ''' </summary>
        hpsInsideScriptTags
        ''' <summary>
        ''' "&lt;/" was seen inside a script. A letter or digit starts collecting the name, and any
        ''' other character returns to the script body.
        ''' </summary>
        hpsScriptClosingTag
        ''' <summary>
        ''' Collecting the name after "&lt;/" inside a script. Whitespace or "&gt;" triggers
        ''' hpaCheckEndScriptTag, and other characters return to the script body.
        ''' </summary>
        hpsScriptClosingTagName
        ''' <summary>
        ''' The script was closed by "&lt;/script" followed by whitespace. Everything up to the
        ''' tag's "&gt;" is skipped.
        ''' </summary>
        hpsScriptClosed
    End Enum

    ''' <summary>
    ''' Column index into StateEventTable. The declaration order must match the order of the cells
    ''' within each row.
    ''' </summary>
    Private Enum hpEvent
        hpeWhiteSpace
        hpeAlphaNumeric
        ''' <summary>
        ''' A single "&lt;" that opens a tag, and also the three characters "&lt;%@" that open a
        ''' directive.
        ''' </summary>
        hpeStartTag
        hpeEndTag
        ''' <summary>
        ''' The two characters "&lt;/" that open a closing tag.
        ''' </summary>
        hpeStartClosingTag
        hpeQuote
        hpeSingleQuote
        ''' <summary>
        ''' The two characters "&lt;!" that open a comment or declaration.
        ''' </summary>
        hpeStartCommentTag
        ''' <summary>
        ''' A "--" that is followed by neither "&gt;", "-&gt;" nor "%&gt;".
        ''' </summary>
        hpeDoubleMinus
        ''' <summary>
        ''' "--&gt;", or "---&gt;", consumed as one token.
        ''' </summary>
        hpeDoubleMinusEndTag
        ''' <summary>
        ''' "&lt;%" that is not followed by "@" or "--".
        ''' </summary>
        hpeStartPercentTag
        hpeEndPercentTag
        ''' <summary>
        ''' "/&gt;" that closes an element with no body.
        ''' </summary>
        hpeQuickClosingTag
        hpeEquals
        hpeColon
        ''' <summary>
        ''' Any character that no other event covers, for example punctuation such as ";".
        ''' </summary>
        hpeOther
        ''' <summary>
        ''' "&lt;%--", consumed as one four-character token.
        ''' </summary>
        hpeStartServerSideComment
        ''' <summary>
        ''' "--%&gt;", consumed as one four-character token.
        ''' </summary>
        hpeEndServerSideComment
    End Enum

    ''' <summary>
    ''' What ScanSingleHtmlFile does in a cell. The names ending in _EOT do the same work as their
    ''' base action and then also close the tag through Action_EOT.
    ''' </summary>
    Private Enum hpAction
        hpaSkip
        ''' <summary>
        ''' Extends the pending text span to just past the current character, starting the span if
        ''' it is empty.
        ''' </summary>
        hpaAccumulateText
        ''' <summary>
        ''' Whitespace in page text. It only moves an empty span forward, so leading whitespace
        ''' never starts a text span.
        ''' </summary>
        hpaAccumulateSpace
        hpaAccumulateTagName
        hpaAccumulateAttrib
        hpaAccumulateValue
        ''' <summary>
        ''' The end of an opening tag's name. This splits off a prefix, flushes or keeps the pending
        ''' text, and may open a node on mAspStack.
        ''' </summary>
        hpaEndOfTagName
        hpaEndOfClosingTagName
        hpaEndOfBasicText
        hpaPushState
        hpaPopState
        hpaEndOfAttrib
        hpaEndOfValue
        ''' <summary>
        ''' Marks where the tag starts but waits to flush the pending text until the tag name shows
        ''' whether the tag is a formatting tag.
        ''' </summary>
        hpaEndOfBasic_Defered
        ''' <summary>
        ''' Flushes text like hpaEndOfBasicText, and also pushes the current state.
        ''' </summary>
        hpaEndOfBasicText_PS
        ''' <summary>
        ''' Ends a "&lt;% %&gt;" block that was met inside a construct, restarts the text span after
        ''' "%&gt;", and pops the state saved on entry.
        ''' </summary>
        hpaEndPercentTag_PS
        hpaEndScriptCode
        ''' <summary>
        ''' Ends the current tag through Action_EOT without finishing any pending name or value
        ''' first.
        ''' </summary>
        hpa_EOT
        hpaEndTagName_EOT
        hpaEndClosingName_EOT
        hpaEndAttrib_EOT
        hpaEndValue_EOT
        ''' <summary>
        ''' Records the position of "&lt;/" inside a script, which becomes the end of the script
        ''' text if a script closing tag follows.
        ''' </summary>
        hpaSaveEndOfScriptPos
        ''' <summary>
        ''' Checks whether the name collected after "&lt;/" inside a script is SCRIPT.
        ''' </summary>
        hpaCheckEndScriptTag
        ''' <summary>
        ''' Ends a server-side comment and checks its text for MLHIDE.
        ''' </summary>
        hpaEndServerComment
        hpaParseError
    End Enum

    Private Class RegisteredComponent
        Public TagPrefix As String = ""
        Public AssemblyName As String = ""
        Public NamespaceName As String = ""
        Public TagName As String = ""
        Public Source As String = ""
        Public AsemmblyObject As Reflection.Assembly = Nothing
        Public Types As Type() = Nothing
    End Class

#Region "State and Event Table"
    ''' <summary>
    ''' The array is indexed as (hpState, hpEvent). It has 22 rows, one per state in enum order, and
    ''' each row has 18 cells, one per event in enum order. Adding a member to hpState needs a new
    ''' row here, and adding one to hpEvent needs a new cell in every row. Each cell gives the
    ''' action and the next state, and the trailing comments name the event and state the cell
    ''' serves. Example: in hpsBasicText, "&lt;" yields hpaEndOfBasic_Defered and hpsStartOfTag, so
    ''' the text before it is flushed only once the tag name is known.
    ''' </summary>
    Dim StateEventTable(,) As state_event = {
        {New state_event(hpAction.hpaAccumulateSpace, hpState.hpsBasicText), 'hpeWhiteSpace hpsBasicText
        New state_event(hpAction.hpaAccumulateText, hpState.hpsBasicText), 'hpeAlphaNumeric hpsBasicText
        New state_event(hpAction.hpaEndOfBasic_Defered, hpState.hpsStartOfTag), 'hpeStartTag hpsBasicText
        New state_event(hpAction.hpaAccumulateText, hpState.hpsBasicText), 'hpeEndTag hpsBasicText
        New state_event(hpAction.hpaEndOfBasic_Defered, hpState.hpsStartOfClosingTag), 'hpeStartClosingTag hpsBasicText
        New state_event(hpAction.hpaAccumulateText, hpState.hpsBasicText), 'hpeQuote hpsBasicText
        New state_event(hpAction.hpaAccumulateText, hpState.hpsBasicText), 'hpeSingleQuote hpsBasicText
        New state_event(hpAction.hpaEndOfBasicText, hpState.hpsCommentTag), 'hpeStartCommentTag hpsBasicText
        New state_event(hpAction.hpaAccumulateText, hpState.hpsBasicText), 'hpeDoubleMinus hpsBasicText
        New state_event(hpAction.hpaAccumulateText, hpState.hpsBasicText), 'hpeDoubleMinusEndTag hpsBasicText
        New state_event(hpAction.hpaEndOfBasicText, hpState.hpsASPScriptCode), 'hpeStartPercentTag hpsBasicText
        New state_event(hpAction.hpaAccumulateText, hpState.hpsBasicText), 'hpeEndPercentTag hpsBasicText
        New state_event(hpAction.hpaAccumulateText, hpState.hpsBasicText), 'hpeQuickClosingTag hpsBasicText
        New state_event(hpAction.hpaAccumulateText, hpState.hpsBasicText), 'hpeEquals hpsBasicText
        New state_event(hpAction.hpaAccumulateText, hpState.hpsBasicText), 'hpeColon hpsBasicText
        New state_event(hpAction.hpaAccumulateText, hpState.hpsBasicText), 'hpeOther hpsBasicText
        New state_event(hpAction.hpaEndOfBasicText, hpState.hpsServerSideComment), 'hpeStartServerSideComment hpsBasicText
        New state_event(hpAction.hpaAccumulateText, hpState.hpsBasicText) 'hpeEndServerSideComment hpsBasicText
        },
        {New state_event(hpAction.hpaSkip, hpState.hpsStartOfTag), 'hpeWhiteSpace hpsStartOfTag
        New state_event(hpAction.hpaAccumulateTagName, hpState.hpsTagName), 'hpeAlphaNumeric hpsStartOfTag
        New state_event(hpAction.hpaEndOfTagName, hpState.hpsTag), 'hpeStartTag hpsStartOfTag
        New state_event(hpAction.hpaEndTagName_EOT, hpState.hpsBasicText), 'hpeEndTag hpsStartOfTag
        New state_event(hpAction.hpaEndOfTagName, hpState.hpsTag), 'hpeStartClosingTag hpsStartOfTag
        New state_event(hpAction.hpaEndOfTagName, hpState.hpsQuotedStringInTag), 'hpeQuote hpsStartOfTag
        New state_event(hpAction.hpaEndOfTagName, hpState.hpsTag), 'hpeSingleQuote hpsStartOfTag
        New state_event(hpAction.hpaSkip, hpState.hpsCommentTag), 'hpeStartCommentTag hpsStartOfTag
        New state_event(hpAction.hpaEndOfTagName, hpState.hpsTag), 'hpeDoubleMinus hpsStartOfTag
        New state_event(hpAction.hpaEndTagName_EOT, hpState.hpsTag), 'hpeDoubleMinusEndTag hpsStartOfTag
        New state_event(hpAction.hpaEndOfTagName, hpState.hpsTag), 'hpeStartPercentTag hpsStartOfTag
        New state_event(hpAction.hpaEndOfTagName, hpState.hpsBasicText), 'hpeEndPercentTag hpsStartOfTag
        New state_event(hpAction.hpaEndTagName_EOT, hpState.hpsBasicText), 'hpeQuickClosingTag hpsStartOfTag
        New state_event(hpAction.hpaEndOfTagName, hpState.hpsTag), 'hpeEquals hpsStartOfTag
        New state_event(hpAction.hpaEndOfTagName, hpState.hpsTag), 'hpeColon hpsStartOfTag
        New state_event(hpAction.hpaEndOfTagName, hpState.hpsTag), 'hpeOther hpsStartOfTag
        New state_event(hpAction.hpaEndOfTagName, hpState.hpsTag), 'hpeStartServerSideComment hpsStartOfTag
        New state_event(hpAction.hpaEndOfTagName, hpState.hpsTag) 'hpeEndServerSideComment hpsStartOfTag
        },
        {New state_event(hpAction.hpaSkip, hpState.hpsStartOfClosingTag), 'hpeWhiteSpace hpsStartOfClosingTag
        New state_event(hpAction.hpaAccumulateTagName, hpState.hpsClosingTagName), 'hpeAlphaNumeric hpsStartOfClosingTag
        New state_event(hpAction.hpaEndOfClosingTagName, hpState.hpsTag), 'hpeStartTag hpsStartOfClosingTag
        New state_event(hpAction.hpaEndClosingName_EOT, hpState.hpsBasicText), 'hpeEndTag hpsStartOfClosingTag
        New state_event(hpAction.hpaEndOfClosingTagName, hpState.hpsTag), 'hpeStartClosingTag hpsStartOfClosingTag
        New state_event(hpAction.hpaEndOfClosingTagName, hpState.hpsQuotedStringInTag), 'hpeQuote hpsStartOfClosingTag
        New state_event(hpAction.hpaEndOfClosingTagName, hpState.hpsTag), 'hpeSingleQuote hpsStartOfClosingTag
        New state_event(hpAction.hpaEndOfClosingTagName, hpState.hpsTag), 'hpeStartCommentTag hpsStartOfClosingTag
        New state_event(hpAction.hpaEndOfClosingTagName, hpState.hpsTag), 'hpeDoubleMinus hpsStartOfClosingTag
        New state_event(hpAction.hpaEndClosingName_EOT, hpState.hpsTag), 'hpeDoubleMinusEndTag hpsStartOfClosingTag
        New state_event(hpAction.hpaEndOfClosingTagName, hpState.hpsTag), 'hpeStartPercentTag hpsStartOfClosingTag
        New state_event(hpAction.hpaEndOfClosingTagName, hpState.hpsBasicText), 'hpeEndPercentTag hpsStartOfClosingTag
        New state_event(hpAction.hpaEndClosingName_EOT, hpState.hpsBasicText), 'hpeQuickClosingTag hpsStartOfClosingTag
        New state_event(hpAction.hpaEndOfClosingTagName, hpState.hpsTag), 'hpeEquals hpsStartOfClosingTag
        New state_event(hpAction.hpaEndOfClosingTagName, hpState.hpsTag), 'hpeColon hpsStartOfClosingTag
        New state_event(hpAction.hpaEndOfClosingTagName, hpState.hpsTag), 'hpeOther hpsStartOfClosingTag
        New state_event(hpAction.hpaEndOfClosingTagName, hpState.hpsTag), 'hpeStartServerSideComment hpsStartOfClosingTag
        New state_event(hpAction.hpaEndOfClosingTagName, hpState.hpsTag)  'hpeEndServerSideComment hpsStartOfClosingTag
        },
        {New state_event(hpAction.hpaEndOfTagName, hpState.hpsTag), 'hpeWhiteSpace hpsTagName
        New state_event(hpAction.hpaAccumulateTagName, hpState.hpsTagName), 'hpeAlphaNumeric hpsTagName
        New state_event(hpAction.hpaEndOfTagName, hpState.hpsTag), 'hpeStartTag hpsTagName
        New state_event(hpAction.hpaEndTagName_EOT, hpState.hpsBasicText), 'hpeEndTag hpsTagName
        New state_event(hpAction.hpaEndOfTagName, hpState.hpsTag), 'hpeStartClosingTag hpsTagName
        New state_event(hpAction.hpaEndOfTagName, hpState.hpsQuotedStringInTag), 'hpeQuote hpsTagName
        New state_event(hpAction.hpaEndOfTagName, hpState.hpsTag), 'hpeSingleQuote hpsTagName
        New state_event(hpAction.hpaEndOfTagName, hpState.hpsTag), 'hpeStartCommentTag hpsTagName
        New state_event(hpAction.hpaEndOfTagName, hpState.hpsTag), 'hpeDoubleMinus hpsTagName
        New state_event(hpAction.hpaEndTagName_EOT, hpState.hpsBasicText), 'hpeDoubleMinusEndTag hpsTagName
        New state_event(hpAction.hpaEndOfTagName, hpState.hpsTag), 'hpeStartPercentTag hpsTagName
        New state_event(hpAction.hpaEndOfTagName, hpState.hpsBasicText), 'hpeEndPercentTag hpsTagName
        New state_event(hpAction.hpaEndTagName_EOT, hpState.hpsBasicText), 'hpeQuickClosingTag hpsTagName
        New state_event(hpAction.hpaEndOfTagName, hpState.hpsTag), 'hpeEquals hpsTagName
        New state_event(hpAction.hpaAccumulateTagName, hpState.hpsTagName), 'hpeColon hpsTagName
        New state_event(hpAction.hpaEndOfTagName, hpState.hpsTag), 'hpeOther hpsTagName
        New state_event(hpAction.hpaEndOfTagName, hpState.hpsTag), 'hpeStartServerSideComment hpsTagName
        New state_event(hpAction.hpaEndOfTagName, hpState.hpsTag)  'hpeEndServerSideComment hpsTagName
        },
        {New state_event(hpAction.hpaEndOfClosingTagName, hpState.hpsTag), 'hpeWhiteSpace hpsClosingTagName
        New state_event(hpAction.hpaAccumulateTagName, hpState.hpsClosingTagName), 'hpeAlphaNumeric hpsClosingTagName
        New state_event(hpAction.hpaEndOfClosingTagName, hpState.hpsTag), 'hpeStartTag hpsClosingTagName
        New state_event(hpAction.hpaEndClosingName_EOT, hpState.hpsBasicText), 'hpeEndTag hpsClosingTagName
        New state_event(hpAction.hpaEndOfClosingTagName, hpState.hpsTag), 'hpeStartClosingTag hpsClosingTagName
        New state_event(hpAction.hpaEndOfClosingTagName, hpState.hpsQuotedStringInTag), 'hpeQuote hpsClosingTagName
        New state_event(hpAction.hpaEndOfClosingTagName, hpState.hpsTag), 'hpeSingleQuote hpsClosingTagName
        New state_event(hpAction.hpaEndOfClosingTagName, hpState.hpsTag), 'hpeStartCommentTag hpsClosingTagName
        New state_event(hpAction.hpaEndOfClosingTagName, hpState.hpsTag), 'hpeDoubleMinus hpsClosingTagName
        New state_event(hpAction.hpaEndClosingName_EOT, hpState.hpsBasicText), 'hpeDoubleMinusEndTag hpsClosingTagName
        New state_event(hpAction.hpaEndOfClosingTagName, hpState.hpsTag), 'hpeStartPercentTag hpsClosingTagName
        New state_event(hpAction.hpaEndOfClosingTagName, hpState.hpsBasicText), 'hpeEndPercentTag hpsClosingTagName
        New state_event(hpAction.hpaEndClosingName_EOT, hpState.hpsBasicText), 'hpeQuickClosingTag hpsClosingTagName
        New state_event(hpAction.hpaEndOfClosingTagName, hpState.hpsTag), 'hpeEquals hpsClosingTagName
        New state_event(hpAction.hpaAccumulateTagName, hpState.hpsClosingTagName), 'hpeColon hpsClosingTagName
        New state_event(hpAction.hpaEndOfClosingTagName, hpState.hpsTag), 'hpeOther hpsClosingTagName
        New state_event(hpAction.hpaEndOfClosingTagName, hpState.hpsTag), 'hpeStartServerSideComment hpsClosingTagName
        New state_event(hpAction.hpaEndOfClosingTagName, hpState.hpsTag)  'hpeEndServerSideComment hpsClosingTagName
        },
        {New state_event(hpAction.hpaSkip, hpState.hpsQuotedStringInTag), 'hpeWhiteSpace hpsQuotedStringInTag
        New state_event(hpAction.hpaSkip, hpState.hpsQuotedStringInTag), 'hpeAlphaNumeric hpsQuotedStringInTag
        New state_event(hpAction.hpaSkip, hpState.hpsQuotedStringInTag), 'hpeStartTag hpsQuotedStringInTag
        New state_event(hpAction.hpaSkip, hpState.hpsQuotedStringInTag), 'hpeEndTag hpsQuotedStringInTag
        New state_event(hpAction.hpaSkip, hpState.hpsQuotedStringInTag), 'hpeStartClosingTag hpsQuotedStringInTag
        New state_event(hpAction.hpaSkip, hpState.hpsTag), 'hpeQuote hpsQuotedStringInTag
        New state_event(hpAction.hpaSkip, hpState.hpsQuotedStringInTag), 'hpeSingleQuote hpsQuotedStringInTag
        New state_event(hpAction.hpaSkip, hpState.hpsQuotedStringInTag), 'hpeStartCommentTag hpsQuotedStringInTag
        New state_event(hpAction.hpaSkip, hpState.hpsQuotedStringInTag), 'hpeDoubleMinus hpsQuotedStringInTag
        New state_event(hpAction.hpaSkip, hpState.hpsQuotedStringInTag), 'hpeDoubleMinusEndTag hpsQuotedStringInTag
        New state_event(hpAction.hpaPushState, hpState.hpsPercentTag), 'hpeStartPercentTag hpsQuotedStringInTag
        New state_event(hpAction.hpaSkip, hpState.hpsQuotedStringInTag), 'hpeEndPercentTag hpsQuotedStringInTag
        New state_event(hpAction.hpaSkip, hpState.hpsQuotedStringInTag), 'hpeQuickClosingTag hpsQuotedStringInTag
        New state_event(hpAction.hpaSkip, hpState.hpsQuotedStringInTag), 'hpeEquals hpsQuotedStringInTag
        New state_event(hpAction.hpaSkip, hpState.hpsQuotedStringInTag), 'hpeColon hpsQuotedStringInTag
        New state_event(hpAction.hpaSkip, hpState.hpsQuotedStringInTag), 'hpeOther hpsQuotedStringInTag
        New state_event(hpAction.hpaSkip, hpState.hpsQuotedStringInTag), 'hpeStartServerSideComment hpsQuotedStringInTag
        New state_event(hpAction.hpaSkip, hpState.hpsQuotedStringInTag)  'hpeEndServerSideComment hpsQuotedStringInTag
        },
        {New state_event(hpAction.hpaSkip, hpState.hpsTag), 'hpeWhiteSpace hpsTag
        New state_event(hpAction.hpaAccumulateAttrib, hpState.hpsAttributeName), 'hpeAlphaNumeric hpsTag
        New state_event(hpAction.hpaSkip, hpState.hpsTag), 'hpeStartTag hpsTag
        New state_event(hpAction.hpa_EOT, hpState.hpsBasicText), 'hpeEndTag hpsTag
        New state_event(hpAction.hpaSkip, hpState.hpsTag), 'hpeStartClosingTag hpsTag
        New state_event(hpAction.hpaSkip, hpState.hpsQuotedStringInTag), 'hpeQuote hpsTag
        New state_event(hpAction.hpaSkip, hpState.hpsTag), 'hpeSingleQuote hpsTag
        New state_event(hpAction.hpaSkip, hpState.hpsTag), 'hpeStartCommentTag hpsTag
        New state_event(hpAction.hpaSkip, hpState.hpsTag), 'hpeDoubleMinus hpsTag
        New state_event(hpAction.hpa_EOT, hpState.hpsBasicText), 'hpeDoubleMinusEndTag hpsTag
        New state_event(hpAction.hpaPushState, hpState.hpsPercentTag), 'hpeStartPercentTag hpsTag
        New state_event(hpAction.hpa_EOT, hpState.hpsBasicText), 'hpeEndPercentTag hpsTag
        New state_event(hpAction.hpa_EOT, hpState.hpsBasicText), 'hpeQuickClosingTag hpsTag
        New state_event(hpAction.hpaSkip, hpState.hpsTag), 'hpeEquals hpsTag
        New state_event(hpAction.hpaSkip, hpState.hpsTag), 'hpeColon hpsTag
        New state_event(hpAction.hpaSkip, hpState.hpsTag), 'hpeOther hpsTag
        New state_event(hpAction.hpaSkip, hpState.hpsTag), 'hpeStartServerSideComment hpsTag
        New state_event(hpAction.hpaSkip, hpState.hpsTag)  'hpeEndServerSideComment hpsTag
        },
        {New state_event(hpAction.hpaSkip, hpState.hpsCommentTag), 'hpeWhiteSpace hpsCommentTag
        New state_event(hpAction.hpaSkip, hpState.hpsCommentTag), 'hpeAlphaNumeric hpsCommentTag
        New state_event(hpAction.hpaSkip, hpState.hpsCommentTag), 'hpeStartTag hpsCommentTag
        New state_event(hpAction.hpaSkip, hpState.hpsBasicText), 'hpeEndTag hpsCommentTag
        New state_event(hpAction.hpaSkip, hpState.hpsCommentTag), 'hpeStartClosingTag hpsCommentTag
        New state_event(hpAction.hpaSkip, hpState.hpsCommentTag), 'hpeQuote hpsCommentTag
        New state_event(hpAction.hpaSkip, hpState.hpsCommentTag), 'hpeSingleQuote hpsCommentTag
        New state_event(hpAction.hpaSkip, hpState.hpsCommentTag), 'hpeStartCommentTag hpsCommentTag
        New state_event(hpAction.hpaSkip, hpState.hpsComment), 'hpeDoubleMinus hpsCommentTag
        New state_event(hpAction.hpaSkip, hpState.hpsBasicText), 'hpeDoubleMinusEndTag hpsCommentTag
        New state_event(hpAction.hpaPushState, hpState.hpsPercentTag), 'hpeStartPercentTag hpsCommentTag
        New state_event(hpAction.hpaSkip, hpState.hpsBasicText), 'hpeEndPercentTag hpsCommentTag
        New state_event(hpAction.hpaSkip, hpState.hpsBasicText), 'hpeQuickClosingTag hpsCommentTag
        New state_event(hpAction.hpaSkip, hpState.hpsCommentTag), 'hpeEquals hpsCommentTag
        New state_event(hpAction.hpaSkip, hpState.hpsCommentTag), 'hpeColon hpsCommentTag
        New state_event(hpAction.hpaSkip, hpState.hpsCommentTag), 'hpeOther hpsCommentTag
        New state_event(hpAction.hpaSkip, hpState.hpsCommentTag), 'hpeStartServerSideComment hpsCommentTag
        New state_event(hpAction.hpaSkip, hpState.hpsCommentTag)  'hpeEndServerSideComment hpsCommentTag
        },
        {New state_event(hpAction.hpaSkip, hpState.hpsComment), 'hpeWhiteSpace hpsComment
        New state_event(hpAction.hpaSkip, hpState.hpsComment), 'hpeAlphaNumeric hpsComment
        New state_event(hpAction.hpaSkip, hpState.hpsComment), 'hpeStartTag hpsComment
        New state_event(hpAction.hpaSkip, hpState.hpsComment), 'hpeEndTag hpsComment
        New state_event(hpAction.hpaSkip, hpState.hpsComment), 'hpeStartClosingTag hpsComment
        New state_event(hpAction.hpaSkip, hpState.hpsComment), 'hpeQuote hpsComment
        New state_event(hpAction.hpaSkip, hpState.hpsComment), 'hpeSingleQuote hpsComment
        New state_event(hpAction.hpaSkip, hpState.hpsComment), 'hpeStartCommentTag hpsComment
        New state_event(hpAction.hpaSkip, hpState.hpsCommentTag), 'hpeDoubleMinus hpsComment
        New state_event(hpAction.hpaSkip, hpState.hpsBasicText), 'hpeDoubleMinusEndTag hpsComment
        New state_event(hpAction.hpaSkip, hpState.hpsComment), 'hpeStartPercentTag hpsComment
        New state_event(hpAction.hpaSkip, hpState.hpsComment), 'hpeEndPercentTag hpsComment
        New state_event(hpAction.hpaSkip, hpState.hpsComment), 'hpeQuickClosingTag hpsComment
        New state_event(hpAction.hpaSkip, hpState.hpsComment), 'hpeEquals hpsComment
        New state_event(hpAction.hpaSkip, hpState.hpsComment), 'hpeColon hpsComment
        New state_event(hpAction.hpaSkip, hpState.hpsComment), 'hpeOther hpsComment
        New state_event(hpAction.hpaSkip, hpState.hpsComment), 'hpeStartServerSideComment hpsComment
        New state_event(hpAction.hpaSkip, hpState.hpsComment)  'hpeEndServerSideComment hpsComment
        },
        {New state_event(hpAction.hpaSkip, hpState.hpsPercentTag), 'hpeWhiteSpace hpsPercentTag
        New state_event(hpAction.hpaSkip, hpState.hpsPercentTag), 'hpeAlphaNumeric hpsPercentTag
        New state_event(hpAction.hpaSkip, hpState.hpsPercentTag), 'hpeStartTag hpsPercentTag
        New state_event(hpAction.hpaSkip, hpState.hpsPercentTag), 'hpeEndTag hpsPercentTag
        New state_event(hpAction.hpaSkip, hpState.hpsPercentTag), 'hpeStartClosingTag hpsPercentTag
        New state_event(hpAction.hpaSkip, hpState.hpsPercentTag), 'hpeQuote hpsPercentTag
        New state_event(hpAction.hpaSkip, hpState.hpsPercentTag), 'hpeSingleQuote hpsPercentTag
        New state_event(hpAction.hpaSkip, hpState.hpsPercentTag), 'hpeStartCommentTag hpsPercentTag
        New state_event(hpAction.hpaSkip, hpState.hpsPercentTag), 'hpeDoubleMinus hpsPercentTag
        New state_event(hpAction.hpaSkip, hpState.hpsPercentTag), 'hpeDoubleMinusEndTag hpsPercentTag
        New state_event(hpAction.hpaSkip, hpState.hpsPercentTag), 'hpeStartPercentTag hpsPercentTag
        New state_event(hpAction.hpaEndPercentTag_PS, hpState.hpsBasicText), 'hpeEndPercentTag hpsPercentTag
        New state_event(hpAction.hpaSkip, hpState.hpsPercentTag), 'hpeQuickClosingTag hpsPercentTag
        New state_event(hpAction.hpaSkip, hpState.hpsPercentTag), 'hpeEquals hpsPercentTag
        New state_event(hpAction.hpaSkip, hpState.hpsPercentTag), 'hpeColon hpsPercentTag
        New state_event(hpAction.hpaSkip, hpState.hpsPercentTag), 'hpeOther hpsPercentTag
        New state_event(hpAction.hpaSkip, hpState.hpsPercentTag), 'hpeStartServerSideComment hpsPercentTag
        New state_event(hpAction.hpaSkip, hpState.hpsPercentTag)  'hpeEndServerSideComment hpsPercentTag
        },
        {New state_event(hpAction.hpaEndOfAttrib, hpState.hpsAfterAttributeName), 'hpeWhiteSpace hpsAttributeName
        New state_event(hpAction.hpaAccumulateAttrib, hpState.hpsAttributeName), 'hpeAlphaNumeric hpsAttributeName
        New state_event(hpAction.hpaEndOfAttrib, hpState.hpsTag), 'hpeStartTag hpsAttributeName
        New state_event(hpAction.hpaEndAttrib_EOT, hpState.hpsBasicText), 'hpeEndTag hpsAttributeName
        New state_event(hpAction.hpaEndOfAttrib, hpState.hpsTag), 'hpeStartClosingTag hpsAttributeName
        New state_event(hpAction.hpaEndOfAttrib, hpState.hpsQuotedStringInTag), 'hpeQuote hpsAttributeName
        New state_event(hpAction.hpaEndOfAttrib, hpState.hpsTag), 'hpeSingleQuote hpsAttributeName
        New state_event(hpAction.hpaEndOfAttrib, hpState.hpsTag), 'hpeStartCommentTag hpsAttributeName
        New state_event(hpAction.hpaEndOfAttrib, hpState.hpsTag), 'hpeDoubleMinus hpsAttributeName
        New state_event(hpAction.hpaEndAttrib_EOT, hpState.hpsBasicText), 'hpeDoubleMinusEndTag hpsAttributeName
        New state_event(hpAction.hpaPushState, hpState.hpsPercentTag), 'hpeStartPercentTag hpsAttributeName
        New state_event(hpAction.hpaEndOfAttrib, hpState.hpsBasicText), 'hpeEndPercentTag hpsAttributeName
        New state_event(hpAction.hpaEndAttrib_EOT, hpState.hpsBasicText), 'hpeQuickClosingTag hpsAttributeName
        New state_event(hpAction.hpaEndOfAttrib, hpState.hpsBeforeAttributeValue), 'hpeEquals hpsAttributeName
        New state_event(hpAction.hpaAccumulateAttrib, hpState.hpsAttributeName), 'hpeColon hpsAttributeName
        New state_event(hpAction.hpaEndOfAttrib, hpState.hpsTag), 'hpeOther hpsAttributeName
        New state_event(hpAction.hpaEndOfAttrib, hpState.hpsTag), 'hpeStartServerSideComment hpsAttributeName
        New state_event(hpAction.hpaEndOfAttrib, hpState.hpsTag) 'hpeEndServerSideComment hpsAttributeName
        },
        {New state_event(hpAction.hpaSkip, hpState.hpsAfterAttributeName), 'hpeWhiteSpace hpsAfterAttributeName
        New state_event(hpAction.hpaAccumulateAttrib, hpState.hpsAttributeName), 'hpeAlphaNumeric hpsAfterAttributeName
        New state_event(hpAction.hpaSkip, hpState.hpsTag), 'hpeStartTag hpsAfterAttributeName
        New state_event(hpAction.hpa_EOT, hpState.hpsBasicText), 'hpeEndTag hpsAfterAttributeName
        New state_event(hpAction.hpaSkip, hpState.hpsTag), 'hpeStartClosingTag hpsAfterAttributeName
        New state_event(hpAction.hpaSkip, hpState.hpsQuotedStringInTag), 'hpeQuote hpsAfterAttributeName
        New state_event(hpAction.hpaSkip, hpState.hpsTag), 'hpeSingleQuote hpsAfterAttributeName
        New state_event(hpAction.hpaSkip, hpState.hpsTag), 'hpeStartCommentTag hpsAfterAttributeName
        New state_event(hpAction.hpaSkip, hpState.hpsTag), 'hpeDoubleMinus hpsAfterAttributeName
        New state_event(hpAction.hpa_EOT, hpState.hpsBasicText), 'hpeDoubleMinusEndTag hpsAfterAttributeName
        New state_event(hpAction.hpaPushState, hpState.hpsPercentTag), 'hpeStartPercentTag hpsAfterAttributeName
        New state_event(hpAction.hpaSkip, hpState.hpsBasicText), 'hpeEndPercentTag hpsAfterAttributeName
        New state_event(hpAction.hpa_EOT, hpState.hpsBasicText), 'hpeQuickClosingTag hpsAfterAttributeName
        New state_event(hpAction.hpaSkip, hpState.hpsBeforeAttributeValue), 'hpeEquals hpsAfterAttributeName
        New state_event(hpAction.hpaSkip, hpState.hpsTag), 'hpeColon hpsAfterAttributeName
        New state_event(hpAction.hpaSkip, hpState.hpsTag), 'hpeOther hpsAfterAttributeName
        New state_event(hpAction.hpaSkip, hpState.hpsTag), 'hpeStartServerSideComment hpsAfterAttributeName
        New state_event(hpAction.hpaSkip, hpState.hpsTag)   'hpeEndServerSideComment hpsAfterAttributeName
        },
        {New state_event(hpAction.hpaSkip, hpState.hpsBeforeAttributeValue), 'hpeWhiteSpace hpsBeforeAttributeValue
        New state_event(hpAction.hpaAccumulateValue, hpState.hpsAttributeValue), 'hpeAlphaNumeric hpsBeforeAttributeValue
        New state_event(hpAction.hpaSkip, hpState.hpsTag), 'hpeStartTag hpsBeforeAttributeValue
        New state_event(hpAction.hpa_EOT, hpState.hpsBasicText), 'hpeEndTag hpsBeforeAttributeValue
        New state_event(hpAction.hpaSkip, hpState.hpsTag), 'hpeStartClosingTag hpsBeforeAttributeValue
        New state_event(hpAction.hpaSkip, hpState.hpsQuotedAttributeValue), 'hpeQuote hpsBeforeAttributeValue
        New state_event(hpAction.hpaSkip, hpState.hpsSingleQuotedAttrib), 'hpeSingleQuote hpsBeforeAttributeValue
        New state_event(hpAction.hpaSkip, hpState.hpsTag), 'hpeStartCommentTag hpsBeforeAttributeValue
        New state_event(hpAction.hpaSkip, hpState.hpsTag), 'hpeDoubleMinus hpsBeforeAttributeValue
        New state_event(hpAction.hpa_EOT, hpState.hpsBasicText), 'hpeDoubleMinusEndTag hpsBeforeAttributeValue
        New state_event(hpAction.hpaPushState, hpState.hpsPercentTag), 'hpeStartPercentTag hpsBeforeAttributeValue
        New state_event(hpAction.hpaSkip, hpState.hpsBasicText), 'hpeEndPercentTag hpsBeforeAttributeValue
        New state_event(hpAction.hpa_EOT, hpState.hpsBasicText), 'hpeQuickClosingTag hpsBeforeAttributeValue
        New state_event(hpAction.hpaSkip, hpState.hpsTag), 'hpeEquals hpsBeforeAttributeValue
        New state_event(hpAction.hpaSkip, hpState.hpsTag), 'hpeColon hpsBeforeAttributeValue
        New state_event(hpAction.hpaSkip, hpState.hpsTag), 'hpeOther hpsBeforeAttributeValue
        New state_event(hpAction.hpaSkip, hpState.hpsTag), 'hpeStartServerSideComment hpsBeforeAttributeValue
        New state_event(hpAction.hpaSkip, hpState.hpsTag)   'hpeEndServerSideComment hpsBeforeAttributeValue
        },
        {New state_event(hpAction.hpaEndOfValue, hpState.hpsTag), 'hpeWhiteSpace hpsAttributeValue
        New state_event(hpAction.hpaAccumulateValue, hpState.hpsAttributeValue), 'hpeAlphaNumeric hpsAttributeValue
        New state_event(hpAction.hpaEndOfValue, hpState.hpsTag), 'hpeStartTag hpsAttributeValue
        New state_event(hpAction.hpaEndValue_EOT, hpState.hpsBasicText), 'hpeEndTag hpsAttributeValue
        New state_event(hpAction.hpaEndOfValue, hpState.hpsTag), 'hpeStartClosingTag hpsAttributeValue
        New state_event(hpAction.hpaEndOfValue, hpState.hpsQuotedStringInTag), 'hpeQuote hpsAttributeValue
        New state_event(hpAction.hpaEndOfValue, hpState.hpsTag), 'hpeSingleQuote hpsAttributeValue
        New state_event(hpAction.hpaEndOfValue, hpState.hpsTag), 'hpeStartCommentTag hpsAttributeValue
        New state_event(hpAction.hpaEndOfValue, hpState.hpsTag), 'hpeDoubleMinus hpsAttributeValue
        New state_event(hpAction.hpaEndValue_EOT, hpState.hpsBasicText), 'hpeDoubleMinusEndTag hpsAttributeValue
        New state_event(hpAction.hpaPushState, hpState.hpsPercentTag), 'hpeStartPercentTag hpsAttributeValue
        New state_event(hpAction.hpaEndOfValue, hpState.hpsBasicText), 'hpeEndPercentTag hpsAttributeValue
        New state_event(hpAction.hpaEndValue_EOT, hpState.hpsBasicText), 'hpeQuickClosingTag hpsAttributeValue
        New state_event(hpAction.hpaEndOfValue, hpState.hpsTag), 'hpeEquals hpsAttributeValue
        New state_event(hpAction.hpaEndOfValue, hpState.hpsTag), 'hpeColon hpsAttributeValue
        New state_event(hpAction.hpaEndOfValue, hpState.hpsTag), 'hpeOther hpsAttributeValue
        New state_event(hpAction.hpaEndOfValue, hpState.hpsTag), 'hpeStartServerSideComment hpsAttributeValue
        New state_event(hpAction.hpaEndOfValue, hpState.hpsTag)   'hpeEndServerSideComment hpsAttributeValue
        },
        {New state_event(hpAction.hpaAccumulateValue, hpState.hpsQuotedAttributeValue), 'hpeWhiteSpace hpsQuotedAttributeValue
        New state_event(hpAction.hpaAccumulateValue, hpState.hpsQuotedAttributeValue), 'hpeAlphaNumeric hpsQuotedAttributeValue
        New state_event(hpAction.hpaAccumulateValue, hpState.hpsQuotedAttributeValue), 'hpeStartTag hpsQuotedAttributeValue
        New state_event(hpAction.hpaAccumulateValue, hpState.hpsQuotedAttributeValue), 'hpeEndTag hpsQuotedAttributeValue
        New state_event(hpAction.hpaAccumulateValue, hpState.hpsQuotedAttributeValue), 'hpeStartClosingTag hpsQuotedAttributeValue
        New state_event(hpAction.hpaEndOfValue, hpState.hpsTag), 'hpeQuote hpsQuotedAttributeValue
        New state_event(hpAction.hpaAccumulateValue, hpState.hpsQuotedAttributeValue), 'hpeSingleQuote hpsQuotedAttributeValue
        New state_event(hpAction.hpaAccumulateValue, hpState.hpsQuotedAttributeValue), 'hpeStartCommentTag hpsQuotedAttributeValue
        New state_event(hpAction.hpaAccumulateValue, hpState.hpsQuotedAttributeValue), 'hpeDoubleMinus hpsQuotedAttributeValue
        New state_event(hpAction.hpaAccumulateValue, hpState.hpsQuotedAttributeValue), 'hpeDoubleMinusEndTag hpsQuotedAttributeValue
        New state_event(hpAction.hpaPushState, hpState.hpsPercentTag), 'hpeStartPercentTag hpsQuotedAttributeValue
        New state_event(hpAction.hpaAccumulateValue, hpState.hpsQuotedAttributeValue), 'hpeEndPercentTag hpsQuotedAttributeValue
        New state_event(hpAction.hpaAccumulateValue, hpState.hpsQuotedAttributeValue), 'hpeQuickClosingTag hpsQuotedAttributeValue
        New state_event(hpAction.hpaAccumulateValue, hpState.hpsQuotedAttributeValue), 'hpeEquals hpsQuotedAttributeValue
        New state_event(hpAction.hpaAccumulateValue, hpState.hpsQuotedAttributeValue), 'hpeColon hpsQuotedAttributeValue
        New state_event(hpAction.hpaAccumulateValue, hpState.hpsQuotedAttributeValue), 'hpeOther hpsQuotedAttributeValue
        New state_event(hpAction.hpaAccumulateValue, hpState.hpsQuotedAttributeValue), 'hpeStartServerSideComment hpsQuotedAttributeValue
        New state_event(hpAction.hpaAccumulateValue, hpState.hpsQuotedAttributeValue)  'hpeEndServerSideComment hpsQuotedAttributeValue
        },
        {New state_event(hpAction.hpaAccumulateValue, hpState.hpsSingleQuotedAttrib), 'hpeWhiteSpace hpsSingleQuotedAttrib
        New state_event(hpAction.hpaAccumulateValue, hpState.hpsSingleQuotedAttrib), 'hpeAlphaNumeric hpsSingleQuotedAttrib
        New state_event(hpAction.hpaAccumulateValue, hpState.hpsSingleQuotedAttrib), 'hpeStartTag hpsSingleQuotedAttrib
        New state_event(hpAction.hpaAccumulateValue, hpState.hpsSingleQuotedAttrib), 'hpeEndTag hpsSingleQuotedAttrib
        New state_event(hpAction.hpaAccumulateValue, hpState.hpsSingleQuotedAttrib), 'hpeStartClosingTag hpsSingleQuotedAttrib
        New state_event(hpAction.hpaAccumulateValue, hpState.hpsSingleQuotedAttrib), 'hpeQuote hpsSingleQuotedAttrib
        New state_event(hpAction.hpaEndOfValue, hpState.hpsTag), 'hpeSingleQuote hpsSingleQuotedAttrib
        New state_event(hpAction.hpaAccumulateValue, hpState.hpsSingleQuotedAttrib), 'hpeStartCommentTag hpsSingleQuotedAttrib
        New state_event(hpAction.hpaAccumulateValue, hpState.hpsSingleQuotedAttrib), 'hpeDoubleMinus hpsSingleQuotedAttrib
        New state_event(hpAction.hpaAccumulateValue, hpState.hpsSingleQuotedAttrib), 'hpeDoubleMinusEndTag hpsSingleQuotedAttrib
        New state_event(hpAction.hpaPushState, hpState.hpsPercentTag), 'hpeStartPercentTag hpsSingleQuotedAttrib
        New state_event(hpAction.hpaAccumulateValue, hpState.hpsSingleQuotedAttrib), 'hpeEndPercentTag hpsSingleQuotedAttrib
        New state_event(hpAction.hpaAccumulateValue, hpState.hpsSingleQuotedAttrib), 'hpeQuickClosingTag hpsSingleQuotedAttrib
        New state_event(hpAction.hpaAccumulateValue, hpState.hpsSingleQuotedAttrib), 'hpeEquals hpsSingleQuotedAttrib
        New state_event(hpAction.hpaAccumulateValue, hpState.hpsSingleQuotedAttrib), 'hpeColon hpsSingleQuotedAttrib
        New state_event(hpAction.hpaAccumulateValue, hpState.hpsSingleQuotedAttrib), 'hpeOther hpsSingleQuotedAttrib
        New state_event(hpAction.hpaAccumulateValue, hpState.hpsSingleQuotedAttrib), 'hpeStartServerSideComment hpsSingleQuotedAttrib
        New state_event(hpAction.hpaAccumulateValue, hpState.hpsSingleQuotedAttrib)  'hpeEndServerSideComment hpsSingleQuotedAttrib
        },
        {New state_event(hpAction.hpaSkip, hpState.hpsServerSideComment), 'hpeWhiteSpace hpsServerSideComment
        New state_event(hpAction.hpaSkip, hpState.hpsServerSideComment), 'hpeAlphaNumeric hpsServerSideComment
        New state_event(hpAction.hpaSkip, hpState.hpsServerSideComment), 'hpeStartTag hpsServerSideComment
        New state_event(hpAction.hpaSkip, hpState.hpsServerSideComment), 'hpeEndTag hpsServerSideComment
        New state_event(hpAction.hpaSkip, hpState.hpsServerSideComment), 'hpeStartClosingTag hpsServerSideComment
        New state_event(hpAction.hpaSkip, hpState.hpsServerSideComment), 'hpeQuote hpsServerSideComment
        New state_event(hpAction.hpaSkip, hpState.hpsServerSideComment), 'hpeSingleQuote hpsServerSideComment
        New state_event(hpAction.hpaSkip, hpState.hpsServerSideComment), 'hpeStartCommentTag hpsServerSideComment
        New state_event(hpAction.hpaSkip, hpState.hpsServerSideComment), 'hpeDoubleMinus hpsServerSideComment
        New state_event(hpAction.hpaSkip, hpState.hpsServerSideComment), 'hpeDoubleMinusEndTag hpsServerSideComment
        New state_event(hpAction.hpaSkip, hpState.hpsServerSideComment), 'hpeStartPercentTag hpsServerSideComment
        New state_event(hpAction.hpaSkip, hpState.hpsServerSideComment), 'hpeEndPercentTag hpsServerSideComment
        New state_event(hpAction.hpaSkip, hpState.hpsServerSideComment), 'hpeQuickClosingTag hpsServerSideComment
        New state_event(hpAction.hpaSkip, hpState.hpsServerSideComment), 'hpeEquals hpsServerSideComment
        New state_event(hpAction.hpaSkip, hpState.hpsServerSideComment), 'hpeColon hpsServerSideComment
        New state_event(hpAction.hpaSkip, hpState.hpsServerSideComment), 'hpeOther hpsServerSideComment
        New state_event(hpAction.hpaSkip, hpState.hpsServerSideComment), 'hpeStartServerSideComment hpsServerSideComment
        New state_event(hpAction.hpaEndServerComment, hpState.hpsBasicText)   'hpeEndServerSideComment hpsServerSideComment
        },
        {New state_event(hpAction.hpaSkip, hpState.hpsASPScriptCode), 'hpeWhiteSpace hpsASPScriptCode
        New state_event(hpAction.hpaSkip, hpState.hpsASPScriptCode), 'hpeAlphaNumeric hpsASPScriptCode
        New state_event(hpAction.hpaSkip, hpState.hpsASPScriptCode), 'hpeStartTag hpsASPScriptCode
        New state_event(hpAction.hpaSkip, hpState.hpsASPScriptCode), 'hpeEndTag hpsASPScriptCode
        New state_event(hpAction.hpaSkip, hpState.hpsASPScriptCode), 'hpeStartClosingTag hpsASPScriptCode
        New state_event(hpAction.hpaSkip, hpState.hpsASPScriptCode), 'hpeQuote hpsASPScriptCode
        New state_event(hpAction.hpaSkip, hpState.hpsASPScriptCode), 'hpeSingleQuote hpsASPScriptCode
        New state_event(hpAction.hpaSkip, hpState.hpsASPScriptCode), 'hpeStartCommentTag hpsASPScriptCode
        New state_event(hpAction.hpaSkip, hpState.hpsASPScriptCode), 'hpeDoubleMinus hpsASPScriptCode
        New state_event(hpAction.hpaSkip, hpState.hpsASPScriptCode), 'hpeDoubleMinusEndTag hpsASPScriptCode
        New state_event(hpAction.hpaSkip, hpState.hpsASPScriptCode), 'hpeStartPercentTag hpsASPScriptCode
        New state_event(hpAction.hpaEndScriptCode, hpState.hpsBasicText), 'hpeEndPercentTag hpsASPScriptCode
        New state_event(hpAction.hpaSkip, hpState.hpsASPScriptCode), 'hpeQuickClosingTag hpsASPScriptCode
        New state_event(hpAction.hpaSkip, hpState.hpsASPScriptCode), 'hpeEquals hpsASPScriptCode
        New state_event(hpAction.hpaSkip, hpState.hpsASPScriptCode), 'hpeColon hpsASPScriptCode
        New state_event(hpAction.hpaSkip, hpState.hpsASPScriptCode), 'hpeOther hpsASPScriptCode
        New state_event(hpAction.hpaSkip, hpState.hpsASPScriptCode), 'hpeStartServerSideComment hpsASPScriptCode
        New state_event(hpAction.hpaSkip, hpState.hpsASPScriptCode)  'hpeEndServerSideComment hpsASPScriptCode
        },
        {New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeWhiteSpace hpsInsideScriptTags
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeAlphaNumeric hpsInsideScriptTags
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeStartTag hpsInsideScriptTags
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeEndTag hpsInsideScriptTags
        New state_event(hpAction.hpaSaveEndOfScriptPos, hpState.hpsScriptClosingTag), 'hpeStartClosingTag hpsInsideScriptTags
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeQuote hpsInsideScriptTags
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeSingleQuote hpsInsideScriptTags
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeStartCommentTag hpsInsideScriptTags
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeDoubleMinus hpsInsideScriptTags
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeDoubleMinusEndTag hpsInsideScriptTags
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeStartPercentTag hpsInsideScriptTags
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeEndPercentTag hpsInsideScriptTags
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeQuickClosingTag hpsInsideScriptTags
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeEquals hpsInsideScriptTags
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeColon hpsInsideScriptTags
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeOther hpsInsideScriptTags
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeStartServerSideComment hpsInsideScriptTags
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags)  'hpeEndServerSideComment hpsInsideScriptTags
        },
        {New state_event(hpAction.hpaSkip, hpState.hpsScriptClosingTag), 'hpeWhiteSpace hpsScriptClosingTag
        New state_event(hpAction.hpaAccumulateTagName, hpState.hpsScriptClosingTagName), 'hpeAlphaNumeric hpsScriptClosingTag
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeStartTag hpsScriptClosingTag
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeEndTag hpsScriptClosingTag
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeStartClosingTag hpsScriptClosingTag
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeQuote hpsScriptClosingTag
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeSingleQuote hpsScriptClosingTag
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeStartCommentTag hpsScriptClosingTag
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeDoubleMinus hpsScriptClosingTag
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeDoubleMinusEndTag hpsScriptClosingTag
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeStartPercentTag hpsScriptClosingTag
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeEndPercentTag hpsScriptClosingTag
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeQuickClosingTag hpsScriptClosingTag
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeEquals hpsScriptClosingTag
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeColon hpsScriptClosingTag
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeOther hpsScriptClosingTag
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeStartServerSideComment hpsScriptClosingTag
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags)  'hpeEndServerSideComment hpsScriptClosingTag
        },
        {New state_event(hpAction.hpaCheckEndScriptTag, hpState.hpsScriptClosed), 'hpeWhiteSpace hpsScriptClosingTagName
        New state_event(hpAction.hpaAccumulateTagName, hpState.hpsScriptClosingTagName), 'hpeAlphaNumeric hpsScriptClosingTagName
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeStartTag hpsScriptClosingTagName
        New state_event(hpAction.hpaCheckEndScriptTag, hpState.hpsBasicText), 'hpeEndTag hpsScriptClosingTagName
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeStartClosingTag hpsScriptClosingTagName
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeQuote hpsScriptClosingTagName
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeSingleQuote hpsScriptClosingTagName
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeStartCommentTag hpsScriptClosingTagName
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeDoubleMinus hpsScriptClosingTagName
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeDoubleMinusEndTag hpsScriptClosingTagName
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeStartPercentTag hpsScriptClosingTagName
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeEndPercentTag hpsScriptClosingTagName
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeQuickClosingTag hpsScriptClosingTagName
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeEquals hpsScriptClosingTagName
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeColon hpsScriptClosingTagName
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeOther hpsScriptClosingTagName
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags), 'hpeStartServerSideComment hpsScriptClosingTagName
        New state_event(hpAction.hpaSkip, hpState.hpsInsideScriptTags)  'hpeEndServerSideComment hpsScriptClosingTagName
        },
        {New state_event(hpAction.hpaSkip, hpState.hpsScriptClosed), 'hpeWhiteSpace hpsScriptClosed
        New state_event(hpAction.hpaSkip, hpState.hpsScriptClosed), 'hpeAlphaNumeric hpsScriptClosed
        New state_event(hpAction.hpaSkip, hpState.hpsScriptClosed), 'hpeStartTag hpsScriptClosed
        New state_event(hpAction.hpaSkip, hpState.hpsBasicText), 'hpeEndTag hpsScriptClosed
        New state_event(hpAction.hpaSkip, hpState.hpsScriptClosed), 'hpeStartClosingTag hpsScriptClosed
        New state_event(hpAction.hpaSkip, hpState.hpsScriptClosed), 'hpeQuote hpsScriptClosed
        New state_event(hpAction.hpaSkip, hpState.hpsScriptClosed), 'hpeSingleQuote hpsScriptClosed
        New state_event(hpAction.hpaSkip, hpState.hpsScriptClosed), 'hpeStartCommentTag hpsScriptClosed
        New state_event(hpAction.hpaSkip, hpState.hpsScriptClosed), 'hpeDoubleMinus hpsScriptClosed
        New state_event(hpAction.hpaSkip, hpState.hpsScriptClosed), 'hpeDoubleMinusEndTag hpsScriptClosed
        New state_event(hpAction.hpaSkip, hpState.hpsScriptClosed), 'hpeStartPercentTag hpsScriptClosed
        New state_event(hpAction.hpaSkip, hpState.hpsScriptClosed), 'hpeEndPercentTag hpsScriptClosed
        New state_event(hpAction.hpaSkip, hpState.hpsScriptClosed), 'hpeQuickClosingTag hpsScriptClosed
        New state_event(hpAction.hpaSkip, hpState.hpsScriptClosed), 'hpeEquals hpsScriptClosed
        New state_event(hpAction.hpaSkip, hpState.hpsScriptClosed), 'hpeColon hpsScriptClosed
        New state_event(hpAction.hpaSkip, hpState.hpsScriptClosed), 'hpeOther hpsScriptClosed
        New state_event(hpAction.hpaSkip, hpState.hpsScriptClosed), 'hpeStartServerSideComment hpsScriptClosed
        New state_event(hpAction.hpaSkip, hpState.hpsScriptClosed)  'hpeEndServerSideComment hpsScriptClosed
        }
    }

#End Region

#Region "Class Variables"
    Private mFoc As clsFormOrControl
    ''' <summary>
    ''' The current row of StateEventTable. It is assigned only after each action runs, so an action
    ''' can replace the table's next state first.
    ''' </summary>
    Private mState As hpState
    ''' <summary>
    ''' True from a script opening tag until its closing tag is handled. While it is set,
    ''' Action_EndOfBasicText adds no text nodes.
    ''' </summary>
    Private mInScript As Boolean
    ''' <summary>
    ''' True between style tags. While it is set, flushed text is kept out of the tree.
    ''' </summary>
    Private mInStyle As Boolean
    ''' <summary>
    ''' True between head tags. While it is set, flushed text is not added as text nodes and can
    ''' only fill the title node.
    ''' </summary>
    Private mInHead As Boolean
    Private mInBody As Boolean
    ''' <summary>
    ''' Set when a closing tag name ends, and cleared by Action_EOT, which uses it to tell closing
    ''' tags from opening ones.
    ''' </summary>
    Private mInClosingTag As Boolean
    ''' <summary>
    ''' Set for tags that IsFormattingTag accepts, and cleared at the end of every tag in
    ''' Action_EOT.
    ''' </summary>
    Private mInFormattingTag As Boolean
    ''' <summary>
    ''' True between title tags. Action_EndOfBasicText then sends the text to mAspTitleNode instead
    ''' of making a text node.
    ''' </summary>
    Private mInTitle As Boolean
    ''' <summary>
    ''' Text of the last flushed span after HTML decoding, trimming and collapsing each whitespace
    ''' run to one space.
    ''' </summary>
    Private mHtmlText As String
    ''' <summary>
    ''' Raw file text of the last flushed span. Action_EOT also reuses it when it cuts out the body
    ''' of an asp element.
    ''' </summary>
    Private mHtmlOriginalText As String
    Private mHtmlOriginalLen As Integer
    ''' <summary>
    ''' The whole tag name in upper case, including any prefix and colon.
    ''' </summary>
    Private mTagText As String
    ''' <summary>
    ''' The tag name before the first colon, in upper case. Action_EOT replaces a registered prefix
    ''' with "ASP" and empties this field after each tag, so attribute handling only sees it while
    ''' its tag is open.
    ''' </summary>
    Private mMainTagText As String
    ''' <summary>
    ''' The tag name after the first colon with its original case, or empty when the name has no
    ''' colon.
    ''' </summary>
    Private mSubTagText As String
    Private mAttribNameText As String
    Private mAttribValueText As String
    ''' <summary>
    ''' Offset of the first character of the current token. The loop variable holds the token's last
    ''' character, so the token covers both offsets inclusively.
    ''' </summary>
    Private mCurrentIndex As Integer
    ''' <summary>
    ''' Start of the pending text span. Together with mEndOfTextPos it forms a half-open span, and
    ''' equal absolute offsets mean no text is pending.
    ''' </summary>
    Private mStartOfText As PosLineCol
    ''' <summary>
    ''' Position of the "&lt;" that opened the most recent tag, comment, server comment or script
    ''' block.
    ''' </summary>
    Private mStartOfTag As PosLineCol
    ''' <summary>
    ''' Position of the "&lt;" of the title tag, which is kept so the title node's span can run to
    ''' the closing tag.
    ''' </summary>
    Private mStartOfTitle As PosLineCol
    ''' <summary>
    ''' Position of the first character of the current attribute name. Resource-key and attribute
    ''' spans start here.
    ''' </summary>
    Private mStartOfAttrib As PosLineCol
    ''' <summary>
    ''' Position of the first character of the current attribute value, or of its closing quote when
    ''' the value is empty.
    ''' </summary>
    Private mStartOfValue As PosLineCol
    ''' <summary>
    ''' End of the pending text span, one past its last text character. Trailing spaces are not
    ''' included until a later text character follows them.
    ''' </summary>
    Private mEndOfTextPos As PosLineCol
    ''' <summary>
    ''' Set by a server-side comment containing MLHIDE. The next "&lt;%# %&gt;" or "&lt;%= %&gt;"
    ''' block marks its script strings as hidden, and both script scanners clear the flag.
    ''' </summary>
    Private mMlHideComment As Boolean
    ''' <summary>
    ''' Span of the MLHIDE comment, from its "&lt;" to just past its closing "&gt;".
    ''' </summary>
    Private mStartOfMlHide As PosLineCol
    Private mEndOfMlHide As PosLineCol

    ''' <summary>
    ''' The nodes that are open at this point in the file. The root sits at the bottom, and the top
    ''' node receives new children and attributes.
    ''' </summary>
    Private mAspStack As Stack(Of HtmlStringInfo)
    ''' <summary>
    ''' Root component node of the current file. It is replaced on each scan and turned into a
    ''' master node by a Master directive.
    ''' </summary>
    Private mAspTree As HtmlStringInfo
    ''' <summary>
    ''' The node that receives the page title, either from the Page directive's Title attribute or
    ''' from a title element.
    ''' </summary>
    Private mAspTitleNode As HtmlStringInfo
    ''' <summary>
    ''' Resource keys already used in the file, held once each. It is filled first from existing
    ''' meta:resourcekey values and then from generated keys.
    ''' </summary>
    Private mAllResouceKeys As OrderedSet(Of String)

    ''' <summary>
    ''' Current 1-based line number.
    ''' </summary>
    Private mLineNumber As Integer
    ''' <summary>
    ''' Offset of the first character of the current line.
    ''' </summary>
    Private mLineFileOffset As Integer
    Private mDelimiterColon() As Char = {":"c}
    ''' <summary>
    ''' The whole text of the file being scanned.
    ''' </summary>
    Private mHtmlFileText As String

    Private mRegisterTagPrefix As String
    Private mRegisterNamespace As String
    Private mRegisterAssembly As String
    Private mRegisterTagName As String
    Private mRegisterSource As String

    ''' <summary>
    ''' The page's default script language, set by the Page, Control or Master directive.
    ''' </summary>
    Private mScriptLanguage As enumProgrammingLanguage = enumProgrammingLanguage.clVisualBasic
    ''' <summary>
    ''' Language of the script element that is currently open. It starts from mScriptLanguage at
    ''' each script tag and can be changed by that tag's language or type attribute.
    ''' </summary>
    Private mScriptTagLanguage As enumProgrammingLanguage = enumProgrammingLanguage.clVisualBasic

    ''' <summary>
    ''' Tag prefix registrations from Web.Config plus the built-in asp prefix. Keys are upper-case
    ''' prefixes, and each maps to a list of registrations.
    ''' </summary>
    Private mTagMap As SortedDictionary(Of String, List(Of RegisteredComponent))
    Private mPageTagMap As SortedDictionary(Of String, List(Of RegisteredComponent))
#End Region

    ''' <summary>
    ''' The pattern is unanchored and case-insensitive, so an attribute name matches when it
    ''' contains any of these words anywhere.
    ''' </summary>
    Private RegExOurLiteral As New Text.RegularExpressions.Regex("id|runat|meta:resourcekey|text", Text.RegularExpressions.RegexOptions.IgnoreCase)
    ''' <summary>
    ''' Matches any text that contains MLHIDE in any case.
    ''' </summary>
    Private RegExMlHide As New Text.RegularExpressions.Regex("\s*MLHIDE\s*", Text.RegularExpressions.RegexOptions.IgnoreCase)

    ''' <summary>
    ''' The text read by the last ScanSingleHtmlFile call.
    ''' </summary>
    Public ReadOnly Property FullText As String
        Get
            FullText = mHtmlFileText
        End Get
    End Property

    ''' <summary>
    ''' The node tree built by the last ScanSingleHtmlFile call.
    ''' </summary>
    Public ReadOnly Property AspTree As HtmlStringInfo
        Get
            AspTree = mAspTree
        End Get
    End Property

    ''' <summary>
    ''' Reads the text of foc.MainPit and scans it in one pass. The result is left in AspTree and
    ''' FullText, and mFoc is set to Nothing again at the end.
    ''' </summary>
    Public Sub ScanSingleHtmlFile(foc As clsFormOrControl)
        ' The three builders collect the current tag name, attribute name and attribute value one
        ' token at a time. Each is emptied when its item ends.
        Dim TagNameText As New Text.StringBuilder
        Dim AttributeText As New Text.StringBuilder
        Dim ValueText As New Text.StringBuilder
        Dim ch As Char
        Dim chTest As Char
        Dim CurrentEvent As hpEvent
        Dim CurrentAction As hpAction
        Dim NewState As hpState
        ' Holds the states interrupted by a "<% %>" block inside a tag or comment, so
        ' hpaEndPercentTag_PS can resume where the block started.
        Dim StatePushdownStack As New Stack(Of hpState)
        Dim SplitStrings As String() = Nothing
        Dim ProjItem As EnvDTE.ProjectItem
        Dim NextChar As Char
        Dim NewHtmlNode As HtmlStringInfo

        mFoc = foc
        ProjItem = mFoc.MainPit
        mHtmlFileText = GetFullText(ProjItem)
        ' Every per-file field is reset here, so a previous file's positions, flags and title node
        ' cannot leak into this scan.
        mState = hpState.hpsBasicText
        mInScript = False
        mInStyle = False
        mInHead = False
        mInBody = False
        mInClosingTag = False
        mInFormattingTag = False
        mInTitle = False
        mHtmlText = String.Empty
        mHtmlOriginalLen = 0
        mHtmlOriginalText = String.Empty
        mTagText = String.Empty
        mMainTagText = String.Empty
        mSubTagText = String.Empty
        mAttribNameText = String.Empty
        mAttribValueText = String.Empty
        mStartOfText = New PosLineCol(0, 0, 0)
        mEndOfTextPos = New PosLineCol(0, 0, 0)
        mStartOfTag = New PosLineCol(0, 0, 0)
        mStartOfTitle = New PosLineCol(0, 0, 0)
        mLineNumber = 1
        mLineFileOffset = 0
        mAspTitleNode = Nothing
        mMlHideComment = False

        mAspStack = New Stack(Of HtmlStringInfo)
        ' The root node stays at the bottom of mAspStack, so nodes outside any open control become
        ' its children.
        mAspTree = HtmlStringInfo.NewComponentNode()
        mAspStack.Push(mAspTree)

        ' Web.Config is read only once per instance, and later scans reuse the same map.
        If mTagMap Is Nothing Then
            ScanWebConfig(foc.MLProject)
        End If

        ' The copy constructor copies the key and list pairs, so both maps share the same List
        ' objects. AddRegistedControl therefore replaces a list rather than adding to it.
        mPageTagMap = New SortedDictionary(Of String, List(Of RegisteredComponent))(mTagMap)

        TagNameText.Length = 0
        ' Changing LocCurrentIndex inside the body consumes the extra characters of
        ' multi-character tokens, because Next then continues after the token's last character.
        For LocCurrentIndex As Integer = 0 To mHtmlFileText.Length - 1
            ' mCurrentIndex keeps the token's first character for position maths, while
            ' LocCurrentIndex moves to its last.
            mCurrentIndex = LocCurrentIndex
            ch = mHtmlFileText.Chars(LocCurrentIndex)
            ' Past the last character the lookahead is a space, so no two-character token can
            ' begin on the final character and Chars is never indexed beyond the end.
            If LocCurrentIndex < mHtmlFileText.Length - 1 Then
                chTest = mHtmlFileText.Chars(LocCurrentIndex + 1)
            Else
                chTest = " "c
            End If

            ' A lone CR, or the LF of a CR LF pair, ends a line, so CR LF counts once.
            ' mLineFileOffset then points at the next line's first character, and columns are the
            ' offset minus mLineFileOffset plus 1. For example, offset 104 on a line starting at
            ' 100 is column 5.
            Select Case ch
                Case ControlChars.Cr
                    If chTest <> ControlChars.Lf Then
                        mLineNumber += 1
                        mLineFileOffset = LocCurrentIndex + 1
                    End If
                Case ControlChars.Lf
                    mLineNumber += 1
                    mLineFileOffset = LocCurrentIndex + 1
            End Select

            ' Char.IsLetterOrDigit and Char.IsWhiteSpace follow Unicode categories, so accented
            ' letters count as alphanumeric.
            If Char.IsLetterOrDigit(ch) Then
                CurrentEvent = hpEvent.hpeAlphaNumeric
            ElseIf Char.IsWhiteSpace(ch) Then
                CurrentEvent = hpEvent.hpeWhiteSpace
            ElseIf ch = """"c Then
                CurrentEvent = hpEvent.hpeQuote
            ElseIf ch = "'"c Then
                CurrentEvent = hpEvent.hpeSingleQuote
            ElseIf ch = "="c Then
                CurrentEvent = hpEvent.hpeEquals
            ElseIf ch = ":"c Then
                CurrentEvent = hpEvent.hpeColon
            ElseIf ch = "<"c Then
                'Start of tag
                If chTest = "/"c Then
                    ' The "/" is consumed with the "<", so "</" is one token and mCurrentIndex
                    ' stays on the "<".
                    CurrentEvent = hpEvent.hpeStartClosingTag
                    LocCurrentIndex += 1
                ElseIf chTest = "!"c Then
                    ' This covers comments as well as declarations such as DOCTYPE.
                    CurrentEvent = hpEvent.hpeStartCommentTag
                    LocCurrentIndex += 1
                ElseIf chTest = "%"c Then
                    CurrentEvent = hpEvent.hpeStartPercentTag
                    LocCurrentIndex += 1
                    ' A third character of "@" turns "<%@" into an ordinary tag start, so
                    ' directives such as Page or Register are parsed like tags named by their
                    ' first word, with attributes. "<%--" becomes one four-character server
                    ' comment token. Any other "<%" stays a percent tag.
                    If mCurrentIndex + 2 < mHtmlFileText.Length Then
                        NextChar = mHtmlFileText.Chars(mCurrentIndex + 2)
                        If NextChar = "@"c Then
                            CurrentEvent = hpEvent.hpeStartTag
                            LocCurrentIndex += 1
                        ElseIf NextChar <> "#"c AndAlso NextChar = "-"c Then
                            If mCurrentIndex + 3 < mHtmlFileText.Length Then
                                If mHtmlFileText.Chars(mCurrentIndex + 3) = "-"c Then
                                    CurrentEvent = hpEvent.hpeStartServerSideComment
                                    LocCurrentIndex += 2
                                End If
                            End If
                        End If
                    End If
                Else
                    CurrentEvent = hpEvent.hpeStartTag
                End If
            ElseIf ch = ">"c Then
                CurrentEvent = hpEvent.hpeEndTag
            ElseIf ch = "-"c AndAlso chTest = "-"c Then
                LocCurrentIndex += 1
                CurrentEvent = hpEvent.hpeDoubleMinus
                If mCurrentIndex + 2 < mHtmlFileText.Length Then
                    NextChar = mHtmlFileText.Chars(mCurrentIndex + 2)
                    If NextChar = ">"c Then
                        LocCurrentIndex += 1
                        CurrentEvent = hpEvent.hpeDoubleMinusEndTag
                    ElseIf NextChar = "-"c Then
                        If mCurrentIndex + 3 < mHtmlFileText.Length Then
                            If mHtmlFileText.Chars(mCurrentIndex + 3) = ">"c Then
                                LocCurrentIndex += 2
                                CurrentEvent = hpEvent.hpeDoubleMinusEndTag
                            End If
                        End If
                    ElseIf NextChar = "%"c Then
                        If mCurrentIndex + 3 < mHtmlFileText.Length Then
                            If mHtmlFileText.Chars(mCurrentIndex + 3) = ">"c Then
                                LocCurrentIndex += 2
                                CurrentEvent = hpEvent.hpeEndServerSideComment
                            End If
                        End If
                    End If
                End If
            ElseIf ch = "%"c AndAlso chTest = ">"c Then
                ' "%>" ends both directives and script blocks, and the table decides which applies
                ' from the current state.
                CurrentEvent = hpEvent.hpeEndPercentTag
                LocCurrentIndex += 1
            ElseIf ch = "/"c AndAlso chTest = ">"c Then
                ' "/>" closes an element that has no body. Action_EOT treats it like a closing
                ' tag.
                CurrentEvent = hpEvent.hpeQuickClosingTag
                LocCurrentIndex += 1
            Else
                CurrentEvent = hpEvent.hpeOther
            End If

            ' The action and the next state come from the same cell. NewState can still be
            ' replaced below by Action_EOT, a pop or the script-end check before it is stored.
            CurrentAction = StateEventTable(mState, CurrentEvent).Action
            NewState = StateEventTable(mState, CurrentEvent).State

            Select Case CurrentAction
                Case hpAction.hpaAccumulateSpace
                    ' Leading whitespace only moves an empty span forward. For "  Hello  <" at
                    ' offset 0, the span moves to offset 2, "Hello" covers offsets 2 to 7, and the
                    ' trailing spaces never advance its end.
                    If mStartOfText.AbsoluteOffset = mEndOfTextPos.AbsoluteOffset Then
                        'Ignore leading spaces
                        mStartOfText = New PosLineCol(mCurrentIndex + 1, mLineNumber, mCurrentIndex - mLineFileOffset + 2)
                        mEndOfTextPos = New PosLineCol(mCurrentIndex + 1, mLineNumber, mCurrentIndex - mLineFileOffset + 2)
                    End If
                Case hpAction.hpaAccumulateText
                    ' The first text character starts a span. Each later one moves the end just
                    ' past itself, so spaces between words join the span once a later character
                    ' follows them. Formatting tags do not flush the span, so the same span
                    ' stretches over markup such as <b>.
                    If mStartOfText.AbsoluteOffset = mEndOfTextPos.AbsoluteOffset Then
                        mStartOfText = New PosLineCol(mCurrentIndex, mLineNumber, mCurrentIndex - mLineFileOffset + 1)
                    End If
                    mEndOfTextPos = New PosLineCol(mCurrentIndex + 1, mLineNumber, mCurrentIndex - mLineFileOffset + 2)
                Case hpAction.hpaAccumulateTagName
                    ' Appends the whole token. The letters, digits and colons routed here are each
                    ' one character.
                    TagNameText.Append(mHtmlFileText, mCurrentIndex, LocCurrentIndex - mCurrentIndex + 1)
                Case hpAction.hpaAccumulateAttrib
                    ' The first character of a name records where the attribute starts, and the
                    ' resource-key and attribute spans later begin there.
                    If AttributeText.Length = 0 Then
                        mStartOfAttrib = New PosLineCol(mCurrentIndex, mLineNumber, mCurrentIndex - mLineFileOffset + 1)
                    End If
                    AttributeText.Append(mHtmlFileText, mCurrentIndex, LocCurrentIndex - mCurrentIndex + 1)
                Case hpAction.hpaAccumulateValue
                    ' Quotes are skipped on the way into the quoted states, so the value and its
                    ' start exclude the opening quote. A "<% %>" inside a quoted value is skipped
                    ' as well, so its characters do not appear in the value.
                    If ValueText.Length = 0 Then
                        mStartOfValue = New PosLineCol(mCurrentIndex, mLineNumber, mCurrentIndex - mLineFileOffset + 1)
                    End If
                    ValueText.Append(mHtmlFileText, mCurrentIndex, LocCurrentIndex - mCurrentIndex + 1)
                ' Ends an opening tag name, either on a separator, when attributes may follow, or
                ' for the _EOT variant on ">" or "/>", which also closes the tag.
                Case hpAction.hpaEndOfTagName, hpAction.hpaEndTagName_EOT
                    mTagText = TagNameText.ToString
                    TagNameText.Length = 0
                    ' The name splits at its first colon only. For example, asp:Label gives the
                    ' main part "ASP" and the sub part "Label", while ItemTemplate gives
                    ' "ITEMTEMPLATE" and an empty sub part.
                    SplitStrings = mTagText.Split(mDelimiterColon, 2)
                    mMainTagText = SplitStrings(0)
                    If SplitStrings.Length > 1 Then
                        mSubTagText = SplitStrings(1)
                    Else
                        mSubTagText = ""
                    End If
                    ' Only the main part is upper-cased. The sub part keeps its case because it is
                    ' compared with type, tag and property names.
                    mMainTagText = mMainTagText.ToUpper
                    mTagText = mTagText.ToUpper

                    ' Formatting tags leave the pending text span open, so the surrounding
                    ' sentence stays one text node. Any other tag flushes the span first.
                    If IsFormattingTag(mMainTagText) Then
                        mInFormattingTag = True
                    Else
                        Action_EndOfBasicText()
                    End If

                    Select Case mMainTagText
                        Case "SCRIPT"
                            ' Each script element starts with the page's default language. A
                            ' language or type attribute on the element then changes only
                            ' mScriptTagLanguage.
                            mInScript = True
                            mScriptTagLanguage = mScriptLanguage
                        Case "STYLE"
                            mInStyle = True
                        Case "HEAD"
                            mInHead = True
                            ' In a master page the head becomes a typed node on the stack, so its
                            ' title and attributes attach under it. The node is popped when the
                            ' head closes.
                            If mAspTree.TagIs("Master") Then
                                Dim aspType = GetType(System.Web.UI.HtmlControls.HtmlHead)
                                NewHtmlNode = HtmlStringInfo.NewAspTag("Head", aspType)
                                mAspStack.Peek.AddChild(NewHtmlNode)
                                mAspStack.Push(NewHtmlNode)
                            End If
                        Case "BODY"
                            mInBody = True
                        Case "ASP"
                            ' asp: elements always get a node, even when GetTypeForTag finds no
                            ' type. The node is the parent of what follows until its closing tag.
                            ' With no type, its attributes are not recorded.
                            Dim aspType = GetTypeForTag(mMainTagText, mSubTagText)
                            NewHtmlNode = HtmlStringInfo.NewAspTag(mSubTagText, aspType)
                            mAspStack.Peek.AddChild(NewHtmlNode)
                            mAspStack.Push(NewHtmlNode)
                        ' Nothing is needed at the Page directive's name, because its attributes
                        ' and its "%>" are handled later.
                        Case "PAGE"
                        Case "TITLE"
                            ' The title's start is kept for the closing tag. In a master page a
                            ' title node is created only while the Head node is on top of the
                            ' stack, and otherwise the root receives it with empty text.
                            mInTitle = True
                            mStartOfTitle = mStartOfTag
                            If mAspTree.TagIs("Master") Then
                                If mAspStack.Peek.TagIs("Head") Then
                                    mAspTitleNode = mAspStack.Peek.AddAttribute("Title", "", False)
                                End If
                            Else
                                mAspTitleNode = mAspTree.AddAttribute("Title", "", False)
                            End If
                        Case "REGISTER"
                            ' The fields are emptied so that an attribute missing from this
                            ' directive does not inherit a value from an earlier one.
                            mRegisterTagPrefix = ""
                            mRegisterNamespace = ""
                            mRegisterAssembly = ""
                            mRegisterTagName = ""
                            mRegisterSource = ""
                        Case Else
                            ' Names ending in TEMPLATE open a template node that spans from the
                            ' tag start to here. Text directly inside a template is later added as
                            ' text nodes.
                            If mMainTagText.EndsWith("TEMPLATE") Then
                                Dim templateParseNode As HtmlStringInfo = HtmlStringInfo.NewTemplateTag(SplitStrings(0), mStartOfTag, New PosLineCol(mCurrentIndex, mLineNumber, mCurrentIndex - mLineFileOffset + 1))
                                mAspStack.Peek.AddChild(templateParseNode)
                                mAspStack.Push(templateParseNode)
                            Else
                                ' Any other main part that is a registered prefix, for example a
                                ' user control's prefix from @Register, resolves to a type through
                                ' mPageTagMap. GetTypeForTag returns Nothing for names that are
                                ' not registered prefixes.
                                Dim aspType = GetTypeForTag(mMainTagText, mSubTagText)
                                If aspType IsNot Nothing Then
                                    NewHtmlNode = HtmlStringInfo.NewAspTag(mSubTagText, aspType)
                                    mAspStack.Peek.AddChild(NewHtmlNode)
                                    mAspStack.Push(NewHtmlNode)
                                Else
                                    ' Without a registered type, a tag that names a property of
                                    ' the enclosing control's type becomes a child tag node typed
                                    ' by that property. Its own attributes can then be matched
                                    ' against that type.
                                    Dim parentType As Type = mAspStack.Peek.Type
                                    If parentType IsNot Nothing Then
                                        Dim tagProperty As PropertyInfo = GetPropertyCaseInsensitive(parentType, mMainTagText)
                                        If tagProperty IsNot Nothing Then
                                            NewHtmlNode = HtmlStringInfo.NewChildTagNode(SplitStrings(0), tagProperty.PropertyType)
                                            mAspStack.Peek.AddChild(NewHtmlNode)
                                            mAspStack.Push(NewHtmlNode)
                                        End If
                                    End If
                                End If
                            End If
                    End Select

                    ' The _EOT variant closes the tag only after the name has been handled, so
                    ' Action_EOT sees the final mMainTagText and the newly pushed node.
                    If CurrentAction = hpAction.hpaEndTagName_EOT Then
                        Action_EOT(CurrentEvent, NewState)
                    End If
                ' Closing tag names are split and flushed in the same way but open no node.
                ' mInClosingTag tells Action_EOT to close the matching node instead.
                Case hpAction.hpaEndOfClosingTagName, hpAction.hpaEndClosingName_EOT
                    mTagText = TagNameText.ToString
                    TagNameText.Length = 0
                    SplitStrings = mTagText.Split(mDelimiterColon, 2)
                    mMainTagText = SplitStrings(0)
                    If SplitStrings.Length > 1 Then
                        mSubTagText = SplitStrings(1)
                    Else
                        mSubTagText = ""
                    End If
                    mMainTagText = mMainTagText.ToUpper
                    mTagText = mTagText.ToUpper

                    If IsFormattingTag(mMainTagText) Then
                        mInFormattingTag = True
                    Else
                        Action_EndOfBasicText()
                    End If
                    mInClosingTag = True
                    If CurrentAction = hpAction.hpaEndClosingName_EOT Then
                        Action_EOT(CurrentEvent, NewState)
                    End If
                Case hpAction.hpaEndOfBasic_Defered
                    ' Only the tag start is recorded. The text before the "<" stays pending until
                    ' the tag name is known, so formatting tags can leave it intact.
                    mStartOfTag = New PosLineCol(mCurrentIndex, mLineNumber, mCurrentIndex - mLineFileOffset + 1)
                Case hpAction.hpaEndOfBasicText, hpAction.hpaEndOfBasicText_PS
                    ' Comments, server comments and script blocks always end the pending text.
                    ' mStartOfTag then marks their "<" for the later scan of their content.
                    Action_EndOfBasicText()
                    mStartOfTag = New PosLineCol(mCurrentIndex, mLineNumber, mCurrentIndex - mLineFileOffset + 1)
                    If CurrentAction = hpAction.hpaEndOfBasicText_PS Then StatePushdownStack.Push(mState)
                Case hpAction.hpaEndOfAttrib, hpAction.hpaEndAttrib_EOT
                    ' The attribute name is kept until its value ends, because the value handler
                    ' decides what the name means.
                    mAttribNameText = AttributeText.ToString()
                    AttributeText.Length = 0

                    ' An asp element with any other kind of attribute is flagged, so Action_EOT
                    ' will not widen a Literal's recorded tag to the whole element.
                    If mMainTagText = "ASP" AndAlso Not RegExOurLiteral.IsMatch(mAttribNameText) Then
                        mAspStack.Peek.NotOurLiteral = True
                    End If

                    If CurrentAction = hpAction.hpaEndAttrib_EOT Then
                        Action_EOT(CurrentEvent, NewState)
                    End If
                ' A value ends on its closing quote, or on the first separator for an unquoted
                ' value. The _EOT variant also ends the tag.
                Case hpAction.hpaEndOfValue, hpAction.hpaEndValue_EOT

                    ' An empty value gets its start at the current character, so the inner span of
                    ' a value like "" has zero length at the closing quote.
                    If ValueText.Length = 0 Then
                        mStartOfValue = New PosLineCol(mCurrentIndex, mLineNumber, mCurrentIndex - mLineFileOffset + 1)
                    End If
                    mAttribValueText = ValueText.ToString()
                    ValueText.Length = 0
                    ' A closing double or single quote is counted into the attribute's span. For
                    ' Title="Home" with the name starting at 50, the closing quote is at 61,
                    ' giving an end of 62 and a length of 12 that covers Title="Home".
                    Dim miAttribEnd As Integer = mCurrentIndex
                    If ch = """"c OrElse ch = "'"c Then
                        miAttribEnd += 1
                    End If

                    ' Attributes are recorded for registered-prefix elements, the master head, and
                    ' typed controls or child tags on top of the stack. Everything else falls
                    ' through to the directive and script cases below.
                    If mPageTagMap.ContainsKey(mMainTagText) OrElse
                       (mMainTagText = "HEAD" AndAlso mAspTree.TagIs("Master")) OrElse
                       (mAspStack.Peek.AspNodeType = enumAspNodeType.AspTag AndAlso mAspStack.Peek.TagIs(mMainTagText)) OrElse
                       (mAspStack.Peek.AspNodeType = enumAspNodeType.AspChildTag AndAlso mAspStack.Peek.TagIs(mMainTagText)) Then
                        ' A node whose type could not be found records none of its attributes.
                        Dim parentType As Type = mAspStack.Peek.Type
                        If parentType IsNot Nothing Then
                            Select Case mAttribNameText.ToLower
                                ' The id is later used as the base of a generated resource key and
                                ' as the database control name.
                                Case "id"
                                    mAspStack.Peek.TagIdAttribute = mAttribValueText
                                ' The span runs from the start of the name through the closing
                                ' quote, so the whole meta:resourcekey="..." pair can be located
                                ' later.
                                Case "meta:resourcekey"
                                    mAspStack.Peek.RealResourceKey = mAttribValueText
                                    Dim ResourceKeyLength As Integer = miAttribEnd - mStartOfAttrib.AbsoluteOffset
                                    mAspStack.Peek.SetResourceKeyPosition(mStartOfAttrib, ResourceKeyLength)
                                ' A Text attribute supplies the control's translatable text. Its
                                ' inner span ends at the closing quote, excluding the quote.
                                Case "text"
                                    mAspStack.Peek.SetInnerPositionAndText(mStartOfValue, New PosLineCol(mCurrentIndex, mLineNumber, mCurrentIndex - mLineFileOffset + 1), mAttribValueText)
                                Case Else
                                    ' runat is never recorded. The other attributes are recorded
                                    ' only when the tests below set AddThisAttribute.
                                    If String.Compare(mAttribNameText, "runat", True) <> 0 Then
                                        Dim AddThisAttribute As Boolean = False
                                        Dim tempPropType As PropertyInfo = GetPropertyCaseInsensitive(parentType, mAttribNameText)
                                        If tempPropType IsNot Nothing Then
                                            ' With WebShowAllProperties, any String property
                                            ' counts. Otherwise IsLocalizableEx decides from the
                                            ' property and its declaring type.
                                            If AddInSettings.WebShowAllProperties Then
                                                If tempPropType.PropertyType Is GetType(String) Then
                                                    AddThisAttribute = True
                                                End If
                                            Else
                                                AddThisAttribute = IsLocalizableEx(tempPropType, parentType, mAttribNameText)
                                            End If
                                        Else
                                            ' A name starting with "On" that names an event of the
                                            ' type, such as OnClick with a Click event, is an
                                            ' event hook and is never recorded. An unknown "On"
                                            ' name counts only with WebShowAllProperties.
                                            If mAttribNameText.StartsWith("On", StringComparison.InvariantCultureIgnoreCase) Then
                                                Dim eventName As String = mAttribNameText.Substring(2)
                                                Dim EvInfo As EventInfo = GetEventCaseInsensitive(parentType, eventName)
                                                If EvInfo IsNot Nothing Then
                                                    AddThisAttribute = False
                                                Else
                                                    If AddInSettings.WebShowAllProperties Then
                                                        AddThisAttribute = True
                                                    Else
                                                        AddThisAttribute = False
                                                    End If
                                                End If
                                            Else
                                                ' Attributes that are not properties count with
                                                ' WebShowAllProperties, or when the control's type
                                                ' is exactly System.Web.UI.UserControl. That is the
                                                ' type GetTypeForTag gives registered user controls.
                                                If AddInSettings.WebShowAllProperties Then
                                                    AddThisAttribute = True
                                                ElseIf String.Compare(parentType.FullName, "System.Web.UI.UserControl", True) = 0 Then
                                                    AddThisAttribute = True
                                                Else
                                                    AddThisAttribute = False
                                                End If
                                            End If
                                        End If
                                        ' An empty value is never recorded. A recorded attribute
                                        ' gets its value as the inner span and the name through
                                        ' the closing quote as its tag span.
                                        If AddThisAttribute AndAlso mAttribValueText.Length > 0 Then
                                            oOutputPane.OutputString("Localizable Property " & mAttribNameText & "=" & mAttribValueText & vbCrLf)
                                            Dim newNode As HtmlStringInfo = mAspStack.Peek.AddAttribute(mAttribNameText, mAttribValueText, False)
                                            newNode.SetInnerPositionAndText(mStartOfValue, New PosLineCol(mCurrentIndex, mLineNumber, mCurrentIndex - mLineFileOffset + 1), mAttribValueText)
                                            Dim AttribNameLength As Integer = miAttribEnd - mStartOfAttrib.AbsoluteOffset
                                            Dim attribText As String = mHtmlFileText.Substring(mStartOfAttrib.AbsoluteOffset, AttribNameLength)
                                            newNode.SetTagPositionAndText(mStartOfAttrib, New PosLineCol(miAttribEnd, mLineNumber, miAttribEnd - mLineFileOffset + 1), attribText)
                                        End If
                                    End If
                            End Select
                        End If
                    ElseIf mMainTagText = "REGISTER" Then
                        Select Case mAttribNameText.ToLower()
                            Case "tagprefix"
                                mRegisterTagPrefix = mAttribValueText.ToUpper
                            Case "assembly"
                                mRegisterAssembly = mAttribValueText
                            Case "namespace"
                                mRegisterNamespace = mAttribValueText
                            Case "tagname"
                                mRegisterTagName = mAttribValueText
                            Case "src"
                                mRegisterSource = mAttribValueText
                        End Select
                    ElseIf mMainTagText = "PAGE" Then
                        Select Case mAttribNameText.ToLower()
                            Case "meta:resourcekey"
                                mAspTree.RealResourceKey = mAttribValueText

                                Dim ResourceKeyLength As Integer = miAttribEnd - mStartOfAttrib.AbsoluteOffset
                                mAspTree.SetResourceKeyPosition(mStartOfAttrib, ResourceKeyLength)
                            Case "title"
                                ' The Page directive's Title becomes the title node. A title
                                ' element later met outside a master page adds a second one on the
                                ' root, which Action_EOT removes again if it is empty.
                                mAspTitleNode = mAspTree.AddAttribute("Title", mAttribValueText, False)
                                mAspTitleNode.SetInnerPositionAndText(mStartOfValue, New PosLineCol(mCurrentIndex, mLineNumber, mCurrentIndex - mLineFileOffset + 1), mAttribValueText)
                                Dim AttribNameLength As Integer = miAttribEnd - mStartOfAttrib.AbsoluteOffset
                                Dim attribText As String = mHtmlFileText.Substring(mStartOfAttrib.AbsoluteOffset, AttribNameLength)
                                mAspTitleNode.SetTagPositionAndText(mStartOfAttrib, New PosLineCol(miAttribEnd, mLineNumber, miAttribEnd - mLineFileOffset + 1), attribText)
                            Case "language"
                                SetScriptLanguage(mAttribValueText, foc, True)
                        End Select
                    ElseIf mMainTagText = "CONTROL" Then
                        Select Case mAttribNameText.ToLower
                            Case "language"
                                SetScriptLanguage(mAttribValueText, foc, True)
                        End Select
                    ElseIf mMainTagText = "MASTER" Then
                        Select Case mAttribNameText.ToLower
                            Case "language"
                                SetScriptLanguage(mAttribValueText, foc, True)
                        End Select
                    ElseIf mMainTagText = "SCRIPT" Then
                        Select Case mAttribNameText.ToLower
                            Case "language"
                                SetScriptLanguage(mAttribValueText, foc, False)
                            Case "type"
                                SetScriptLanguage(mAttribValueText, foc, False)
                        End Select
                    End If

                    If CurrentAction = hpAction.hpaEndValue_EOT Then
                        Action_EOT(CurrentEvent, NewState)
                    End If

                Case hpAction.hpaPushState
                    ' The state is saved so that "%>" can return to it. For example, a "<%= %>"
                    ' inside a quoted value resumes the same quoted value.
                    StatePushdownStack.Push(mState)
                Case hpAction.hpaPopState
                    ' The popped state replaces the table's target.
                    NewState = StatePushdownStack.Pop
                Case hpAction.hpaEndPercentTag_PS
                    ' The text span restarts just after ">". The popped state then replaces the
                    ' table's target.
                    mStartOfText = New PosLineCol(LocCurrentIndex + 1, mLineNumber, LocCurrentIndex - mLineFileOffset + 2)
                    mEndOfTextPos = New PosLineCol(LocCurrentIndex + 1, mLineNumber, LocCurrentIndex - mLineFileOffset + 2)
                    NewState = StatePushdownStack.Pop
                Case hpAction.hpaEndScriptCode
                    'Do not include % in ASP text
                    mStartOfText = New PosLineCol(LocCurrentIndex + 1, mLineNumber, LocCurrentIndex - mLineFileOffset + 2)
                    mEndOfTextPos = New PosLineCol(LocCurrentIndex + 1, mLineNumber, LocCurrentIndex - mLineFileOffset + 2)
                    Action_ScanASPScript()
                Case hpAction.hpa_EOT
                    Action_EOT(CurrentEvent, NewState)
                Case hpAction.hpaSaveEndOfScriptPos
                    ' The script text will end at this "<". mStartOfText still marks the character
                    ' after the opening tag's ">".
                    mEndOfTextPos = New PosLineCol(mCurrentIndex, mLineNumber, mCurrentIndex - mLineFileOffset + 1)
                Case hpAction.hpaCheckEndScriptTag
                    ' Whitespace or ">" after the collected name ends the check. A name other than
                    ' SCRIPT, such as the "/div" in script text, returns to the script body
                    ' whatever the table's target was.
                    mTagText = TagNameText.ToString
                    TagNameText.Length = 0
                    If mTagText.ToUpper = "SCRIPT" Then
                        Action_ScanScriptInScriptTags()
                    Else
                        NewState = hpState.hpsInsideScriptTags
                    End If
                Case hpAction.hpaEndServerComment
                    'check for MLHIDE
                    Dim ServerCommentTextStart As Integer = mStartOfTag.AbsoluteOffset + 4
                    Dim ServerCommentLen As Integer = mCurrentIndex - ServerCommentTextStart
                    Dim sServerCommentText As String = mHtmlFileText.Substring(ServerCommentTextStart, ServerCommentLen)
                    If RegExMlHide.IsMatch(sServerCommentText) Then
                        mMlHideComment = True
                        mStartOfMlHide = mStartOfTag
                        mEndOfMlHide = New PosLineCol(mCurrentIndex + 4, mLineNumber, mCurrentIndex - mLineFileOffset + 5)
                    End If
                Case hpAction.hpaSkip
                Case hpAction.hpaParseError
            End Select

            ' Stored only now, after any action has replaced NewState.
            mState = NewState

        Next LocCurrentIndex

        ' The key set is built only after the whole tree exists. The existing keys are collected
        ' before new ones are generated, so generated keys never clash with keys written in the
        ' page.
        mAllResouceKeys = New OrderedSet(Of String)

        GetRealResourceKeys(mAspTree)
        AssignMLSpanIDsAndMore(mAspTree)
        ' The form is released so the parser keeps no reference to it between scans.
        mFoc = Nothing
    End Sub

    ''' <summary>
    ''' Walks the tree depth first and adds every key already present on component, control and
    ''' child tag nodes.
    ''' </summary>
    Private Sub GetRealResourceKeys(Node As HtmlStringInfo)
        Select Case Node.AspNodeType
            Case enumAspNodeType.Component, enumAspNodeType.AspTag, enumAspNodeType.AspChildTag
                If Node.ResourceKeyPresent Then
                    mAllResouceKeys.Add(Node.ResourceKey)
                End If
        End Select
        For Each ChildNode In Node.ChildNodes
            GetRealResourceKeys(ChildNode)
        Next
    End Sub
    ''' <summary>
    ''' Walks the tree in pre-order, so generated numbers follow document order. Each node of the
    ''' component, text, control or child tag kind without a key gets the first free key, which is
    ''' added to the set at once so later nodes skip it.
    ''' </summary>
    Private Sub AssignMLSpanIDsAndMore(Node As HtmlStringInfo)
        Dim sName, sKey As String
        Dim ndx As Integer
        Select Case Node.AspNodeType
            Case enumAspNodeType.Component, enumAspNodeType.Text, enumAspNodeType.AspTag, enumAspNodeType.AspChildTag
                If Not Node.ResourceKeyPresent Then
                    ' An id is tried unnumbered first: an id of lblName gives lblName, then
                    ' lblName0, lblName1 and so on if taken. Without an id, numbering starts at 0,
                    ' giving LiteralResource0 for text nodes or the node's Tag followed by
                    ' Resource0.
                    ndx = -1
                    If Not String.IsNullOrEmpty(Node.TagIdAttribute) Then
                        sName = Node.TagIdAttribute
                    Else
                        Select Case Node.AspNodeType
                            Case enumAspNodeType.Text
                                sName = "LiteralResource"
                            Case Else
                                sName = Node.Tag + "Resource"
                        End Select
                        ndx = 0
                    End If
                    Do
                        If ndx = -1 Then
                            sKey = sName
                        Else
                            sKey = sName & CStr(ndx)
                        End If
                        ndx += 1
                    Loop While (mAllResouceKeys.Contains(sKey))

                    Node.ResourceKey = sKey
                    mAllResouceKeys.Add(Node.ResourceKey)
                End If

                ' Inside a template the resource key is the database control name. Elsewhere the
                ' id is used when present, and the resource key when not. This applies to nodes
                ' that already had a key as well.
                If Node.Parent IsNot Nothing AndAlso Node.Parent.AspNodeType = enumAspNodeType.Template Then
                    Node.DatabaseControlName = Node.ResourceKey
                ElseIf Not String.IsNullOrEmpty(Node.TagIdAttribute) Then
                    Node.DatabaseControlName = Node.TagIdAttribute
                Else
                    Node.DatabaseControlName = Node.ResourceKey
                End If
        End Select

        For Each ChildNode In Node.ChildNodes
            AssignMLSpanIDsAndMore(ChildNode)
        Next
    End Sub

    ''' <summary>
    ''' Builds mTagMap from the project's Web.Config and always adds the asp prefix afterwards. A
    ''' missing file leaves only asp registered.
    ''' </summary>
    Sub ScanWebConfig(MLProject As clsProject)
        mTagMap = New SortedDictionary(Of String, List(Of RegisteredComponent))
        Dim webconfigFilepath As String = MLProject.BaseDirectory & "\Web.Config"
        If IO.File.Exists(webconfigFilepath) Then
            Dim WebConfigXmlDoc As New XmlDocument
            ' Without a resolver, the document's external DTDs and entities are not fetched while
            ' loading.
            WebConfigXmlDoc.XmlResolver = Nothing
            WebConfigXmlDoc.Load(webconfigFilepath)
            ' Each add element under pages/controls registers a prefix. Attribute names are
            ' compared in lower case, and an entry without a tagPrefix is ignored.
            For Each registeredTags As XmlNode In WebConfigXmlDoc.SelectNodes("configuration/system.web/pages/controls/add")
                Dim sTagPrefix As String = ""
                Dim sAssembly As String = ""
                Dim sNamespace As String = ""
                For Each A As System.Xml.XmlAttribute In registeredTags.Attributes
                    Select Case A.Name.ToLower
                        Case "tagprefix"
                            sTagPrefix = A.Value
                        Case "assembly"
                            sAssembly = A.Value
                        Case "namespace"
                            sNamespace = A.Value
                    End Select
                Next
                If sTagPrefix.Length > 0 Then
                    AddRegistedControl(mTagMap, sTagPrefix, sAssembly, sNamespace, "", "", MLProject)
                End If
            Next
        End If
        ' The asp prefix maps to the System.Web assembly, so asp: tag names resolve to its types
        ' by simple name.
        AddRegistedControl(mTagMap, "asp", "System.Web, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", "System.Web", "", "", MLProject)
    End Sub

    ''' <summary>
    ''' Cuts the pending span out of the file, decodes and normalises it, and stores it as a text
    ''' node or as the title's text. The span is emptied either way.
    ''' </summary>
    Private Sub Action_EndOfBasicText()
        Dim LocStartOfText As Integer
        Dim LocTextLen As Integer
        Dim LocHtmlText As String
        Dim LocEndOfTextPos As Integer
        Dim hpsiBasicText As HtmlStringInfo

        LocStartOfText = mStartOfText.AbsoluteOffset
        LocEndOfTextPos = mEndOfTextPos.AbsoluteOffset
        LocTextLen = LocEndOfTextPos - LocStartOfText
        mHtmlOriginalLen = LocTextLen
        mHtmlOriginalText = mHtmlFileText.Substring(LocStartOfText, LocTextLen)
        ' HTML entities are decoded first. Trimming and collapsing whitespace then make the stored
        ' text independent of indentation and line breaks, while mHtmlOriginalText keeps the raw
        ' span.
        LocHtmlText = System.Web.HttpUtility.HtmlDecode(mHtmlOriginalText)
        mHtmlText = LocHtmlText.Trim
        mHtmlText = Text.RegularExpressions.Regex.Replace(mHtmlText, "\s+", " ")
        If mHtmlText.Length > 0 Then
            ' Text in head, script or style is never a text node. Within the head, only title text
            ' is used, and it is stored as the raw span.
            If Not mInHead AndAlso Not mInScript AndAlso Not mInStyle Then
                ' Text becomes its own node only where no enclosing control takes it as inner
                ' text: under a template, an untagged node or a node that cannot be translated.
                ' Inside a translatable asp element, the text is kept in the span until the
                ' closing tag.
                If mAspStack.Count = 0 OrElse mAspStack.Peek.AspNodeType = enumAspNodeType.Template OrElse String.IsNullOrEmpty(mAspStack.Peek.Tag) OrElse Not mAspStack.Peek.CanBeTranslated Then
                    hpsiBasicText = HtmlStringInfo.NewBasicText(mHtmlText, mHtmlOriginalText, mStartOfText, mEndOfTextPos)
                    mAspStack.Peek.AddChild(hpsiBasicText)
                End If
            ElseIf mInTitle AndAlso mAspTitleNode IsNot Nothing Then
                mAspTitleNode.SetInnerPositionAndText(mStartOfText, mEndOfTextPos, mHtmlOriginalText)
            End If
        End If
        ' Equal start and end offsets mark the span as empty, which the accumulate actions test to
        ' start the next span.
        mStartOfText = mEndOfTextPos
    End Sub

    ''' <summary>
    ''' Closes the current tag. It records the opening tag's span, pops or finishes nodes on closing
    ''' or self-closing tags, and completes directives. NewState is ByRef so that an opening script
    ''' tag can switch to the script body.
    ''' </summary>
    Private Sub Action_EOT(ByVal CurrentEvent As hpEvent, ByRef NewState As hpState)
        Dim LocHtmlTagText As String
        Dim LocHtmlTagLen As Integer

        ' Every registered prefix is treated as "ASP" from here on, so custom controls are closed
        ' and spanned like asp: elements.
        If mPageTagMap.ContainsKey(mMainTagText) Then
            mMainTagText = "ASP"
        End If

        ' The opening tag text is stored on the node it opened. mCurrentIndex is the ">" or, for
        ' "/>", the "/", so one extra character is added. For example, a tag at 100 whose "/" is
        ' at 118 gets the end 120 and length 20.
        If mMainTagText = "ASP" OrElse (mMainTagText = "HEAD" AndAlso mAspTree.TagIs("Master")) OrElse mAspStack.Peek.TagIs(mMainTagText) Then
            If Not mInClosingTag Then
                Dim LocTagEnd As Integer
                LocTagEnd = mCurrentIndex + 1
                If CurrentEvent = hpEvent.hpeQuickClosingTag Then
                    LocTagEnd += 1
                End If
                LocHtmlTagLen = LocTagEnd - mStartOfTag.AbsoluteOffset
                LocHtmlTagText = mHtmlFileText.Substring(mStartOfTag.AbsoluteOffset, LocHtmlTagLen)
                mAspStack.Peek.SetTagPositionAndText(mStartOfTag, New PosLineCol(LocTagEnd, mLineNumber, LocTagEnd - mLineFileOffset + 1), LocHtmlTagText)
            End If
        End If

        ' Closing tags and self-closing tags both end an element here.
        If mInClosingTag OrElse CurrentEvent = hpEvent.hpeQuickClosingTag Then
            Select Case mMainTagText
                Case "SCRIPT"
                    mInScript = False
                Case "STYLE"
                    mInStyle = False
                Case "HEAD"
                    mInHead = False
                    ' Only a master page's Head node is popped, and only when it is on top, so an
                    ' unbalanced head cannot pop the root.
                    If mAspTree.TagIs("Master") AndAlso mAspStack.Count > 1 AndAlso mAspStack.Peek.TagIs("Head") Then
                        mAspStack.Pop()
                    End If
                Case "BODY"
                    mInBody = False
                Case "ASP"
                    If mAspStack.Count > 0 Then
                        ' The element is finished only when the top node's tag matches the sub
                        ' part. A mismatched closing tag leaves the stack alone.
                        If mAspStack.Peek.TagIs(mSubTagText) Then
                            With mAspStack.Peek
                                ' This applies only when InnerPosOffset is still 0. A control with
                                ' child tags is made untranslatable with an empty inner text at
                                ' its end, and a self-closed control also gets an empty inner
                                ' text.
                                If .AspNodeType = enumAspNodeType.AspTag AndAlso .CanBeTranslated AndAlso .InnerPosOffset = 0 Then
                                    If .AnyChildTags Then
                                        .CanBeTranslated = False
                                        .SetInnerPositionAndText(.OuterEnd, .OuterEnd, "")
                                    Else
                                        If CurrentEvent = hpEvent.hpeQuickClosingTag Then
                                            .SetInnerPositionAndText(.OuterEnd, .OuterEnd, "")
                                        Else
                                            ' Otherwise the inner text is the body between the
                                            ' opening tag and the closing "</". For <asp:Label
                                            ' runat="server">Hi</asp:Label> at offset 0, the
                                            ' opening tag ends at 26 and "</" is at 28, giving
                                            ' "Hi" with length 2.
                                            Dim OldEnd As PosLineCol = .OuterEnd
                                            Dim SearchEnd As PosLineCol = mStartOfTag
                                            mHtmlOriginalLen = SearchEnd.AbsoluteOffset - OldEnd.AbsoluteOffset
                                            If mHtmlOriginalLen > 0 Then
                                                mHtmlOriginalText = mHtmlFileText.Substring(OldEnd.AbsoluteOffset, mHtmlOriginalLen)
                                            Else
                                                mHtmlOriginalText = ""
                                            End If
                                            .SetInnerPositionAndText(OldEnd, SearchEnd, mHtmlOriginalText)
                                        End If
                                    End If
                                End If
                            End With
                            ' A Literal closed by its own closing tag, and carrying only id,
                            ' runat, meta:resourcekey or text attributes, has its tag text widened
                            ' to the whole element up to the closing ">".
                            If CurrentEvent <> hpEvent.hpeQuickClosingTag AndAlso Not mAspStack.Peek.NotOurLiteral AndAlso String.Compare(mSubTagText, "Literal", True) = 0 Then
                                Dim LocTagStartPos As PosLineCol = mAspStack.Peek.OuterPos
                                Dim LocTagEndPos As New PosLineCol(mCurrentIndex + 1, mLineNumber, mCurrentIndex - mLineFileOffset + 2)
                                LocHtmlTagLen = mCurrentIndex - LocTagStartPos.AbsoluteOffset + 1
                                LocHtmlTagText = mHtmlFileText.Substring(LocTagStartPos.AbsoluteOffset, LocHtmlTagLen)
                                mAspStack.Peek.SetTagPositionAndText(LocTagStartPos, LocTagEndPos, LocHtmlTagText)
                            End If
                            ' After the pop, Peek is the parent. A node with no text, no children
                            ' and no key is dropped from the parent, since it has nothing to
                            ' translate.
                            Dim ReturningSpanNode As HtmlStringInfo = mAspStack.Pop()

                            If ReturningSpanNode.Text.Length = 0 AndAlso ReturningSpanNode.ChildNodes.Count = 0 AndAlso Not ReturningSpanNode.ResourceKeyPresent Then
                                mAspStack.Peek.ChildNodes.Remove(ReturningSpanNode)
                            End If
                        End If
                    End If
                Case "TITLE"
                    mInTitle = False
                    ' The title's tag span runs from its opening "<" to the ">" of its closing
                    ' tag.
                    LocHtmlTagLen = mCurrentIndex - mStartOfTitle.AbsoluteOffset + 1
                    LocHtmlTagText = mHtmlFileText.Substring(mStartOfTitle.AbsoluteOffset, LocHtmlTagLen)
                    mAspTitleNode.SetTagPositionAndText(mStartOfTitle, New PosLineCol(mCurrentIndex + 1, mLineNumber, mCurrentIndex - mLineFileOffset + 2), LocHtmlTagText)
                    ' An empty title holds nothing to translate, so it is removed; it would
                    ' otherwise share its name with the Page directive's Title.
                    If mAspTitleNode.Text.Length = 0 Then mAspTitleNode.Parent.ChildNodes.Remove(mAspTitleNode)
                Case Else
                    ' Templates and property child tags are popped only when the top node has the
                    ' same tag, so closing a plain HTML tag leaves the stack as it is.
                    If mMainTagText.EndsWith("TEMPLATE") Then
                        If mAspStack.Count <> 0 AndAlso mAspStack.Peek.TagIs(mMainTagText) Then
                            mAspStack.Pop()
                        End If
                    Else
                        If mAspStack.Count > 0 AndAlso mAspStack.Peek.TagIs(mMainTagText) Then
                            mAspStack.Pop()
                        End If
                    End If
            End Select
        Else
            Select Case CurrentEvent
                ' Directives end with "%>". A Register directive with a prefix is added to the
                ' per-file map, so later tags in this file can use that prefix.
                Case hpEvent.hpeEndPercentTag
                    Select Case mMainTagText
                        Case "REGISTER"
                            If mRegisterTagPrefix.Length > 0 Then
                                AddRegistedControl(mPageTagMap, mRegisterTagPrefix, mRegisterAssembly, mRegisterNamespace, mRegisterTagName, mRegisterSource, mFoc.MLProject)
                            End If
                        Case "PAGE", "MASTER"
                            ' The root node spans the whole Page or Master directive, with "%>"
                            ' included. For "<%@ Page %>" at 0, the "%" is at 9, giving the length
                            ' 11.
                            LocHtmlTagLen = mCurrentIndex - mStartOfTag.AbsoluteOffset + 2
                            LocHtmlTagText = mHtmlFileText.Substring(mStartOfTag.AbsoluteOffset, LocHtmlTagLen)
                            mAspTree.SetTagPositionAndText(mStartOfTag, New PosLineCol(mCurrentIndex + 2, mLineNumber, mCurrentIndex - mLineFileOffset + 3), LocHtmlTagText)
                            ' After a Master directive, the root answers TagIs("Master"), which
                            ' enables the Head handling and the title placement for master pages.
                            If mMainTagText = "MASTER" Then
                                mAspTree.ConvertToMaster()
                            End If
                    End Select
                Case Else
                    ' An opening script tag ends here with ">". The scan enters the script body,
                    ' and its text span starts after the ">".
                    If mMainTagText = "SCRIPT" Then
                        mInScript = True
                        NewState = hpState.hpsInsideScriptTags
                        mStartOfText = New PosLineCol(mCurrentIndex + 1, mLineNumber, mCurrentIndex - mLineFileOffset + 2)
                        mEndOfTextPos = New PosLineCol(mCurrentIndex + 1, mLineNumber, mCurrentIndex - mLineFileOffset + 2)
                    End If
            End Select
        End If

        ' These are cleared after every tag, so attribute handling for the next tag starts with an
        ' empty main part.
        mInClosingTag = False
        mInFormattingTag = False
        mMainTagText = String.Empty
    End Sub

    ''' <summary>
    ''' Handles a "&lt;% %&gt;" block found in page text. mStartOfTag is its "&lt;", and
    ''' mCurrentIndex is the "%" of the closing "%&gt;".
    ''' </summary>
    Private Sub Action_ScanASPScript()
        Dim ScriptStartPos As Integer = mStartOfTag.AbsoluteOffset + 2
        Dim ScriptStartColumn As Integer = mStartOfTag.Column + 2
        Dim ScriptStartChar As Char = mHtmlFileText(ScriptStartPos)
        Dim isMLHIddenLine As Boolean = False
        Dim ScanThisCode As Boolean = AddInSettings.WebScanCodeInAspFiles

        Dim HtmlParseStart As New PosLineCol(mStartOfTag.AbsoluteOffset, mStartOfTag.Line, mStartOfTag.Column)
        Dim HtmlParseEnd As New PosLineCol(mCurrentIndex + 2, mLineNumber, mCurrentIndex - mLineFileOffset + 3)

        ' "<%#" and "<%=" blocks skip their marker character. They are always scanned, whatever
        ' WebScanCodeInAspFiles says, and only they honour a preceding MLHIDE comment.
        If ScriptStartChar = "#"c OrElse ScriptStartChar = "="c Then
            ScriptStartPos += 1
            ScriptStartColumn += 1
            mStartOfTag.Column += 1
            isMLHIddenLine = mMlHideComment
            ScanThisCode = True 'EVEN IF NOT THE APP SETTING
        End If

        If ScanThisCode Then
            ' The block text runs from "<%" through "%>", and the script text lies between the
            ' marker and "%". For "<%= Name %>" at 40, the "%" is at 49, the block is 11 long, and
            ' the script is " Name " from 43, length 6.
            Dim HtmlParseLen As Integer = mCurrentIndex + 2 - mStartOfTag.AbsoluteOffset
            Dim HtmlParseText As String = mHtmlFileText.Substring(mStartOfTag.AbsoluteOffset, HtmlParseLen)

            Dim ScriptLength As Integer = mCurrentIndex - ScriptStartPos
            Dim ScriptText As String = mHtmlFileText.Substring(ScriptStartPos, ScriptLength)
            Dim ScriptStartPosition As New PosLineCol(ScriptStartPos, mStartOfTag.Line, ScriptStartColumn)
            Dim ScriptEndPosition As New PosLineCol(mCurrentIndex, mLineNumber, mCurrentIndex - mLineFileOffset + 1)
            Dim NewAspNode As HtmlStringInfo = HtmlStringInfo.NewScriptNode(HtmlParseStart, HtmlParseEnd, ScriptStartPosition, ScriptEndPosition, HtmlParseText, ScriptText, ScriptStartChar)

            ' The node is added before parsing so that it sits in document order, and ScanScript
            ' then fills it using the file's line and column.
            mAspStack.Peek.AddChild(NewAspNode)
            ScanScript(NewAspNode, ScriptText, mStartOfTag.Line, ScriptStartColumn, mScriptLanguage)
            ' A hidden block marks each of its script strings with the span of the MLHIDE comment
            ' that preceded it.
            If isMLHIddenLine Then
                For Each SubStringData In NewAspNode.ScriptNodes
                    SubStringData.IsHiddenLine = True
                    SubStringData.MlHidePos = mStartOfMlHide
                    SubStringData.MlHideEnd = mEndOfMlHide
                Next
            End If
        End If
        ' The MLHIDE flag affects only the next block, whether or not that block was scanned.
        mMlHideComment = False
    End Sub

    ''' <summary>
    ''' Handles the body of a script element once "&lt;/script" is confirmed. The body runs from
    ''' just after the opening "&gt;" to the "&lt;" recorded at "&lt;/".
    ''' </summary>
    Private Sub Action_ScanScriptInScriptTags()

        If AddInSettings.WebScanCodeInAspFiles Then
            Dim ScriptStartPos As Integer = mStartOfText.AbsoluteOffset
            Dim ScriptLength As Integer = mEndOfTextPos.AbsoluteOffset - ScriptStartPos
            Dim ScriptText As String = mHtmlFileText.Substring(ScriptStartPos, ScriptLength)

            Dim EndOfTagPos As New PosLineCol(mCurrentIndex, mLineNumber, mCurrentIndex - mLineFileOffset + 1)
            Dim NewAspNode As HtmlStringInfo
            ' The element body serves as both outer and inner text, and a space is passed where
            ' "<% %>" blocks pass their marker.
            NewAspNode = HtmlStringInfo.NewScriptNode(mStartOfText, EndOfTagPos, mStartOfText, EndOfTagPos, ScriptText, ScriptText, " "c)
            mAspStack.Peek.AddChild(NewAspNode)
            ScanScript(NewAspNode, ScriptText, mStartOfText.Line, mStartOfText.Column, mScriptTagLanguage)
        End If
        ' The script flag is cleared here rather than in Action_EOT, because the closing script
        ' tag never reaches it. The span is emptied so text after the tag starts fresh.
        mMlHideComment = False
        mInScript = False
        mStartOfText = mEndOfTextPos
    End Sub

    ''' <summary>
    ''' The buffer carries the script's start line and column, so positions found by clsSourceParser
    ''' refer to the page file.
    ''' </summary>
    Private Sub ScanScript(ParentNode As HtmlStringInfo, ScriptText As String, ScriptStartLine As Integer, ScriptStartColumn As Integer, ScriptLang As enumProgrammingLanguage)
        Dim MyCodeBuffer As New MyCodeBuffer(ScriptText, ScriptStartLine, ScriptStartColumn)
        Dim NewSourceParser As New clsSourceParser(ScriptLang, mFoc.MLProject.MlHideCommentString)
        ' Substrings are attached only when Parse returns a value greater than zero.
        If NewSourceParser.Parse(MyCodeBuffer, mFoc.MLProject, mFoc.MainFile, False, Nothing, Nothing) > 0 Then
            ParentNode.InitScriptNodes(NewSourceParser.SubStrings)
        End If
    End Sub

    ''' <summary>
    ''' Decides whether a tag may sit inside a text run without splitting it. Each listed inline tag
    ''' always qualifies.
    ''' </summary>
    Private Function IsFormattingTag(TagText As String) As Boolean
        Select Case TagText
            Case "ABBR", "ACRONYM", "ADDRESS", "B", "BIG", "CITE", "CODE", "DEL", "DFN", "EM", "FONT", "I", "KBD", "SAMP", "SMALL", "STRONG", "SUB", "SUP", "TT", "VAR"
                IsFormattingTag = True
            Case "BR"
                ' BR qualifies only inside a translatable, named, non-template node, which is
                ' exactly where Action_EndOfBasicText would not create text nodes. In page text or
                ' templates, a BR still splits the text.
                If mAspStack.Count = 0 OrElse mAspStack.Peek.AspNodeType = enumAspNodeType.Template OrElse mAspStack.Peek.Tag Is Nothing OrElse mAspStack.Peek.Tag.Length = 0 OrElse Not mAspStack.Peek.CanBeTranslated Then
                    IsFormattingTag = False
                Else
                    IsFormattingTag = True
                End If
            Case Else
                IsFormattingTag = False
        End Select
    End Function

    ''' <summary>
    ''' Adds one registration under the upper-cased prefix unless an identical entry exists. It
    ''' tries to load the named assembly and read all its types, and records each failure through
    ''' AddError.
    ''' </summary>
    Private Sub AddRegistedControl(TagMap As SortedDictionary(Of String, List(Of RegisteredComponent)), tagPrefix As String, tagAssembly As String, tagNamespace As String, tagName As String, tagSource As String, MLProject As clsProject)
        Dim MyTagMapKey As String = tagPrefix.ToUpper
        Dim NewRegistration As RegisteredComponent
        Dim SkipRegistation As Boolean = False
        ' A registration counts as a duplicate when its namespace, assembly, tag name and source
        ' all match exactly, so a repeated Web.Config or @Register entry is not added twice.
        If TagMap.ContainsKey(MyTagMapKey) Then
            For Each rc As RegisteredComponent In TagMap(MyTagMapKey)
                If rc.NamespaceName = tagNamespace AndAlso
                   rc.AssemblyName = tagAssembly AndAlso
                   rc.TagName = tagName AndAlso
                   rc.Source = tagSource Then
                    SkipRegistation = True
                    Exit For
                End If
            Next
        End If

        If Not SkipRegistation Then
            NewRegistration = New RegisteredComponent
            NewRegistration.TagPrefix = tagPrefix
            NewRegistration.NamespaceName = tagNamespace
            NewRegistration.AssemblyName = tagAssembly
            NewRegistration.TagName = tagName
            NewRegistration.Source = tagSource
            ' The assembly is loaded by name first. If that fails, the code falls back to
            ' "<name>.dll" in the project's bin folder. Registrations without an assembly, such as
            ' those with Src, keep Types as Nothing.
            If tagAssembly.Length > 0 Then
                Try
                    NewRegistration.AsemmblyObject = Reflection.Assembly.Load(tagAssembly)
                Catch ex As Exception
                    AddError("Exception {0} loading assembly {1}", ex.GetType.ToString, tagAssembly)
                    AddError(ex.Message)
                End Try
                If NewRegistration.AsemmblyObject Is Nothing Then
                    Dim assemblyFilename As String = MLProject.BaseDirectory & "\bin\" & tagAssembly & ".dll"
                    Try
                        NewRegistration.AsemmblyObject = Assembly.LoadFrom(assemblyFilename)
                        AddError("Assembly file {0} loaded", assemblyFilename)
                    Catch ex As Exception
                        AddError("Exception {0} loading assembly file {1}", ex.GetType.ToString, assemblyFilename)
                        AddError(ex.Message)
                    End Try
                End If
                If NewRegistration.AsemmblyObject IsNot Nothing Then
                    Try
                        ' GetTypes can fail when dependencies are missing. Types then stays
                        ' Nothing, and the entry can only match by TagName.
                        NewRegistration.Types = NewRegistration.AsemmblyObject.GetTypes  'All types in a dll
                    Catch ex As Exception
                        AddError("Exception {0} loading types from assembly {1}", ex.GetType.ToString, tagAssembly)
                        AddError(ex.Message)
                    End Try
                End If
            End If
            ' A new list replaces the old one instead of growing it, because mPageTagMap shares
            ' its lists with mTagMap. Adding to the shared list would put a page's registrations
            ' into every later page.
            If TagMap.ContainsKey(MyTagMapKey) Then
                Dim copiedList As New List(Of RegisteredComponent)(TagMap(MyTagMapKey))
                copiedList.Add(NewRegistration)
                TagMap(MyTagMapKey) = copiedList
            Else
                Dim newList As New List(Of RegisteredComponent)
                newList.Add(NewRegistration)
                TagMap.Add(MyTagMapKey, newList)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Looks up a type for a registered prefix and a tag name. The result is Nothing when the
    ''' prefix is not in mPageTagMap or nothing matches.
    ''' </summary>
    Private Function GetTypeForTag(Tag As String, SubTag As String) As Type
        Dim NewType As Type = Nothing
        If mPageTagMap.ContainsKey(Tag) Then
            For Each RegComp As RegisteredComponent In mPageTagMap(Tag)
                If RegComp.Types IsNot Nothing Then
                    For Each NextType As Type In RegComp.Types
                        ' Type names are compared without case, and the first match in the
                        ' registration's Types ends both loops. For example, "ASP" with "label"
                        ' finds the System.Web type named Label.
                        If String.Compare(NextType.Name, SubTag, True) = 0 Then
                            NewType = NextType
                            Exit For
                        End If
                    Next
                    If NewType IsNot Nothing Then Exit For
                Else
                    ' A registration without types, such as a user control from @Register, matches
                    ' on an exact, case-sensitive TagName and resolves to asp:UserControl's type.
                    If RegComp.TagName = SubTag Then
                        NewType = GetTypeForTag("ASP", "UserControl")
                    End If
                End If
            Next
            ' Each lookup for a registered prefix writes its outcome to the output pane.
            If NewType IsNot Nothing Then
                oOutputPane.OutputString("Found type " & NewType.FullName & vbCrLf)
            Else
                oOutputPane.OutputString("Failed to get type " & SubTag & vbCrLf)
            End If
        End If
        Return NewType
    End Function

    ''' <summary>
    ''' Maps a directive or script attribute value to a language. SetDefault chooses between the
    ''' page default, which is also stored on the form, and the current script element's language.
    ''' </summary>
    Private Sub SetScriptLanguage(LanguageName As String, foc As clsFormOrControl, SetDefault As Boolean)
        ' An unrecognised value keeps the page default, including on a script element whose
        ' language had already been set.
        Dim slanguage As enumProgrammingLanguage = mScriptLanguage
        Select Case LanguageName.ToLower
            Case "vb"
                slanguage = enumProgrammingLanguage.clVisualBasic
            Case "c#"
                slanguage = enumProgrammingLanguage.clCSharp
            Case "vj#"
                slanguage = enumProgrammingLanguage.clVisualJSharp
            Case _
                "javascript",
                "text/javascript",
                "text/ecmascript",
                "application/javascript",
                "application/ecmascript"
                slanguage = enumProgrammingLanguage.clJavascript
            Case "text/vbscript"
                slanguage = enumProgrammingLanguage.clVBScript
        End Select
        ' Directive languages become the page default and the form's ScriptLanguage. Script
        ' element values change only mScriptTagLanguage, which Action_ScanScriptInScriptTags uses.
        If SetDefault Then
            mScriptLanguage = slanguage
            foc.ScriptLanguage = slanguage
        Else
            mScriptTagLanguage = slanguage
        End If

    End Sub

End Class
