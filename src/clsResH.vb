' Keeps a C/C++ resource header's text in memory and hands out new resource and control ID
' numbers, adding a #define line for each. The constructor reads the file and raises the two
' highest-ID counters to just below the _APS_NEXT_RESOURCE_VALUE and _APS_NEXT_CONTROL_VALUE
' entries. Each allocation rewrites the matching next-value entry and inserts the new line. Edits
' set mDirty, and Save, which Dispose also runs, writes the whole text back. With no file loaded,
' the allocators only advance the counters.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Public Class clsResH
    Implements IDisposable

    ''' <summary>
    ''' Captures the entry's value as 0x-prefixed hex or as a decimal without a leading zero, so a
    ''' plain 0 doesn't match.
    ''' </summary>
    Private mRegExNextResource As New Regex("#define\s+_APS_NEXT_RESOURCE_VALUE\s+(?<value>(0(x|X)[0-9a-fA-F]+)|([1-9][0-9]*))")
    Private mRegExNextControl As New Regex("#define\s+_APS_NEXT_CONTROL_VALUE\s+(?<value>(0(x|X)[0-9a-fA-F]+)|([1-9][0-9]*))")
    ''' <summary>
    ''' Matches a line start; searching from a position finds where the following line begins, which
    ''' is where a new define goes after an existing one.
    ''' </summary>
    Private mRegExNextLine As New Regex("^", RegexOptions.Multiline)

    Private mResHPath As String = Nothing
    Private mFullText As String = Nothing
    ''' <summary>
    ''' NewResourceIDWithSymbol inserts the next define straight after this symbol's line, which
    ''' keeps newly allocated IDs together.
    ''' </summary>
    Private mHighestIDName As String = ""
    Private mHighestIDValue As Integer = -1
    Private mHighestControlIDName As String = ""
    Private mHighestControlIDValue As Integer = -1

    ''' <summary>
    ''' Only Save changes this, from CheckOutAndCheckReadOnly's result, and nothing sets it back to
    ''' False.
    ''' </summary>
    Private mIsReadOnly As Boolean = False  'Is the file read-only
    Private mDirty As Boolean = False       'Has the file been updated but not saved

    ' To detect redundant calls
    Private disposedValue As Boolean

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Pending edits are written before the text is dropped; after that the editing
                ' methods only change counters.
                Save()
            End If

            mFullText = Nothing
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    Public Sub New(ByVal ResHPath As String, ByVal HighestIDName As String, ByVal HighestIDValue As Integer, ByVal HighestControlIDName As String, ByVal HighestControlIDValue As Integer)
        Dim Reader As StreamReader
        Dim Match As Match

        mResHPath = ResHPath
        mFullText = Nothing
        mHighestIDName = HighestIDName
        mHighestIDValue = HighestIDValue
        mHighestControlIDName = HighestControlIDName
        mHighestControlIDValue = HighestControlIDValue

        ' With an empty or missing path, mFullText stays Nothing and the passed-in highest values
        ' are used as they are.
        If ResHPath.Length > 0 AndAlso File.Exists(ResHPath) Then
            SaveFileIfOpen(ResHPath)

            Try
                ' Encoding.Default applies only when there is no byte-order mark, so a header
                ' written by Save as UTF-16 is read back as UTF-16.
                Reader = New StreamReader(ResHPath, System.Text.Encoding.Default, True)  'Detect Unicode
            Catch ex As Exception
                Log("Failed to open file {0}", ResHPath)
                Reader = Nothing
            End Try
            If Not Reader Is Nothing Then
                mFullText = Reader.ReadToEnd
                Reader.Close()
                Reader.Dispose()
                Reader = Nothing

                ' The header stores the next free value, so the highest used is one less, and
                ' Math.Max keeps the caller's value if it is larger. Example: 0x1F5 parses as 501,
                ' giving at least 500.
                Match = mRegExNextResource.Match(mFullText)
                If Match.Success Then
                    Dim NextResource As String
                    Dim NextResourceValue As Integer

                    NextResource = Match.Groups("value").Value
                    If NextResource.ToLower.StartsWith("0x") Then
                        ' Substring(2) drops the 0x prefix, which HexNumber parsing doesn't
                        ' accept.
                        NextResourceValue = Int32.Parse(NextResource.Substring(2), Globalization.NumberStyles.HexNumber)
                    Else
                        NextResourceValue = Int32.Parse(NextResource)
                    End If
                    mHighestIDValue = Math.Max(mHighestIDValue, NextResourceValue - 1)
                End If

                Match = mRegExNextControl.Match(mFullText)
                If Match.Success Then
                    Dim NextControl As String
                    Dim NextControlValue As Integer

                    NextControl = Match.Groups("value").Value
                    If NextControl.ToLower.StartsWith("0x") Then
                        NextControlValue = Int32.Parse(NextControl.Substring(2), Globalization.NumberStyles.HexNumber)
                    Else
                        NextControlValue = Int32.Parse(NextControl)
                    End If
                    mHighestControlIDValue = Math.Max(mHighestControlIDValue, NextControlValue - 1)
                End If
            End If
        End If
    End Sub

    Public Sub Save()
        If Not mFullText Is Nothing AndAlso mDirty AndAlso Not mIsReadOnly Then
            ' The result replaces mIsReadOnly; once it is True, this Save and every later one skip
            ' writing.
            mIsReadOnly = CheckOutAndCheckReadOnly(mResHPath)
            If Not mIsReadOnly Then
                Dim Writer As StreamWriter
                Try
                    '* Unicode
                    Writer = New StreamWriter(mResHPath, False, System.Text.Encoding.Unicode)
                Catch ex As Exception
                    Log("Failed to open output file {0}", mResHPath)
                    clsMessage.ShowMessage(String.Format(MLString.ml_string(1416, "Failed to open resource file {0}{1}{0}in order to update the resources"), vbCrLf, mResHPath), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                    Writer = Nothing
                End Try
                If Not Writer Is Nothing Then
                    Writer.Write(mFullText)
                    Writer.Close()
                    Writer.Dispose()
                    Writer = Nothing
                End If
                ' This is cleared even if the writer couldn't be opened, so the text isn't written
                ' again until another edit sets mDirty.
                mDirty = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only raises the counter. Example: with highest 550, IDValue 600 makes the highest 600 and
    ''' the entry 601. Doesn't set mDirty itself.
    ''' </summary>
    Public Sub AdjustNextResourceValue(ByVal IDValue As Integer)
        If Not mFullText Is Nothing AndAlso IDValue > mHighestIDValue Then
            mHighestIDValue = IDValue
            mFullText = mRegExNextResource.Replace(mFullText, String.Format("#define _APS_NEXT_RESOURCE_VALUE        {0}", IDValue + 1))
        End If
    End Sub

    Public Sub NewStringID(ByVal Symbol As String, ByVal IDValue As Integer)
        Dim m As Match = Nothing
        If Not mFullText Is Nothing Then
            AdjustNextResourceValue(IDValue)

            Dim InsertionPoint As Integer = 0
            ' Each match starts at its #define, so inserting at m.Index puts the new line just
            ' before the first define with a greater decimal value. Example: values 101, 102, 105
            ' and IDValue 103 place it before 105.
            Dim Matches As MatchCollection = Regex.Matches(mFullText, "#define\s+(?<name>ID[^\s\(]+)\s+(?<value>[0-9]+)")

            For Each m In Matches
                If Integer.Parse(m.Groups("value").Value) > IDValue Then
                    InsertionPoint = m.Index
                    Exit For
                End If
            Next
            ' If no value is greater, m is left as the last match and the line goes at the start
            ' of the line after it; with no matches at all, it goes at the top of the text.
            If InsertionPoint = 0 AndAlso m IsNot Nothing AndAlso Matches.Count > 0 Then
                '* Add at end of last item
                m = mRegExNextLine.Match(mFullText, m.Index + m.Length)
                InsertionPoint = m.Index
            End If

            ' {0,-31} pads the symbol to 31 characters so the values line up in a column.
            Dim NewLine As String = String.Format("#define {0,-31} {1}", Symbol, IDValue) & vbCrLf
            mFullText = mFullText.Insert(InsertionPoint, NewLine)
            mDirty = True
        End If
    End Sub

    Public Function SymbolExists(ByVal Symbol As String) As Boolean
        ' Returns False when no header text is loaded. Symbol is used as regex pattern text, and only
        ' decimal values count.
        If mFullText Is Nothing Then Return False
        Dim m As Match = Regex.Match(mFullText, String.Format("#define\s+{0}\s+[0-9]+", Symbol))
        Return m.Success
    End Function

    ''' <summary>
    ''' Returns the next resource ID (highest + 1) through IDValue and records Symbol as the new
    ''' highest, even when no text is loaded, so later calls keep counting up.
    ''' </summary>
    Public Sub NewResourceIDWithSymbol(ByVal Symbol As String, ByRef IDValue As String)
        IDValue = CStr(mHighestIDValue + 1)
        If Not mFullText Is Nothing Then
            ' Unlike AdjustNextResourceValue, this always rewrites the entry, to IDValue + 1.
            ' Example: highest 120 gives IDValue 121 and an entry of 122.
            mFullText = mRegExNextResource.Replace(mFullText, String.Format("#define _APS_NEXT_RESOURCE_VALUE        {0}", CDbl(IDValue) + 1))

            Dim m As Match
            Dim InsertionPoint As Integer = 0

            ' mHighestIDName is used as regex text. When it is found, the new define goes on the
            ' line after it; otherwise it is placed by numeric order, as in NewStringID.
            m = Regex.Match(mFullText, "#define\s+" & mHighestIDName & "\s+")
            If m.Success Then
                m = mRegExNextLine.Match(mFullText, m.Index + m.Length)
                InsertionPoint = m.Index
            Else
                Dim Matches As MatchCollection = Regex.Matches(mFullText, "#define\s+(?<name>ID[^\s\(]+)\s+(?<value>[0-9]+)")

                For Each m In Matches
                    If Integer.Parse(m.Groups("value").Value) > CDbl(IDValue) Then
                        InsertionPoint = m.Index
                        Exit For
                    End If
                Next
                If InsertionPoint = 0 AndAlso Matches.Count > 0 Then
                    '* Add at end of last item
                    m = mRegExNextLine.Match(mFullText, m.Index + m.Length)
                    InsertionPoint = m.Index
                End If
            End If

            Dim NewLine As String = String.Format("#define {0,-31} {1}", Symbol, IDValue) & vbCrLf
            mFullText = mFullText.Insert(InsertionPoint, NewLine)
            mDirty = True
        End If
        mHighestIDValue = CInt(IDValue)
        mHighestIDName = Symbol
    End Sub

    ''' <summary>
    ''' Builds the symbol from Prefix and the next number, e.g. IDS_ with highest 120 gives IDS_121
    ''' and 121. The callee computes the same value again.
    ''' </summary>
    Public Sub NewResourceIDWithPrefix(ByVal Prefix As String, ByRef Symbol As String, ByRef IDValue As String)
        IDValue = CStr(mHighestIDValue + 1)
        Symbol = Prefix & IDValue.ToString
        NewResourceIDWithSymbol(Symbol, IDValue)
    End Sub

    ''' <summary>
    ''' Same steps as NewResourceIDWithSymbol, but with the control counter, the control name and
    ''' _APS_NEXT_CONTROL_VALUE.
    ''' </summary>
    Public Sub NewControlID(ByVal Symbol As String, ByRef IDValue As String)
        IDValue = CStr(mHighestControlIDValue + 1)
        If Not mFullText Is Nothing Then
            mFullText = mRegExNextControl.Replace(mFullText, String.Format("#define _APS_NEXT_CONTROL_VALUE         {0}", CDbl(IDValue) + 1))

            Dim m As Match
            Dim InsertionPoint As Integer = 0

            m = Regex.Match(mFullText, "#define\s+" & mHighestControlIDName & "\s+")
            If m.Success Then
                m = mRegExNextLine.Match(mFullText, m.Index + m.Length)
                InsertionPoint = m.Index
            Else
                Dim Matches As MatchCollection = Regex.Matches(mFullText, "#define\s+(?<name>ID[^\s\(]+)\s+(?<value>[0-9]+)")

                For Each m In Matches
                    If Integer.Parse(m.Groups("value").Value) > CDbl(IDValue) Then
                        InsertionPoint = m.Index
                        Exit For
                    End If
                Next
                If InsertionPoint = 0 AndAlso Matches.Count > 0 Then
                    '* Add at end of last item
                    m = mRegExNextLine.Match(mFullText, m.Index + m.Length)
                    InsertionPoint = m.Index
                End If
            End If

            Dim NewLine As String = String.Format("#define {0,-31} {1}", Symbol, IDValue) & vbCrLf
            mFullText = mFullText.Insert(InsertionPoint, NewLine)
            mDirty = True
        End If
        mHighestControlIDValue = CInt(IDValue)
        mHighestControlIDName = Symbol
    End Sub

    Public Sub NewControlID(ByVal Prefix As String, ByRef Symbol As String, ByRef IDValue As String)
        IDValue = CStr(mHighestControlIDValue + 1)
        Symbol = Prefix & IDValue.ToString
        NewControlID(Symbol, IDValue)
    End Sub

End Class
