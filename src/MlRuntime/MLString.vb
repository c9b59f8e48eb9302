Imports System.Globalization
Imports System.Resources
Imports System.Collections.Generic
Imports System.Threading

Namespace Global.MlRuntime

    ''' <summary>
    ''' The package's own texts in the user's UI language. Each text has a String ID; the translations
    ''' live in the satellite resources of MultiLang.&lt;culture&gt;.resx under the names "_&lt;StringID&gt;",
    ''' the same layout the package writes into the projects it localizes. The neutral texts are the
    ''' ones in the code, so no neutral resource file ships.
    ''' </summary>
    Public Module MLString

        Friend StringResources As ResourceManager = New ResourceManager("MultiLang.MultiLang", GetType(MLString).Assembly)

        ' The resource set found for each culture name (Nothing when there is none), so that a
        ' culture without satellite resources is probed once, not on every call.
        Private ReadOnly mSets As New Dictionary(Of String, ResourceSet)
        Private mSetsOwner As ResourceManager

        Private Function SetFor(ByVal ci As CultureInfo) As ResourceSet
            SyncLock mSets
                If mSetsOwner IsNot StringResources Then
                    mSets.Clear()
                    mSetsOwner = StringResources
                End If
                Dim rs As ResourceSet = Nothing
                If Not mSets.TryGetValue(ci.Name, rs) Then
                    Try
                        rs = StringResources.GetResourceSet(ci, True, False)
                    Catch ex As MissingManifestResourceException
                        rs = Nothing
                    End Try
                    mSets(ci.Name) = rs
                End If
                Return rs
            End SyncLock
        End Function

        ''' <summary>Returns the text for the current UI culture, or Text when no translation exists.</summary>
        Public Function ml_string(ByVal StringID As Integer, ByVal Text As String) As String
            Dim ci As CultureInfo = Thread.CurrentThread.CurrentUICulture
            Dim Name As String = "_" & Convert.ToString(StringID, CultureInfo.InvariantCulture)
            ' Walk from the specific culture to its neutral parent ("de-AT", then "de"); the
            ' invariant culture's text is Text itself.
            Do While ci IsNot Nothing AndAlso Not String.IsNullOrEmpty(ci.Name)
                Dim rs As ResourceSet = SetFor(ci)
                If rs IsNot Nothing Then
                    Dim Translated As String = rs.GetString(Name)
                    If Not String.IsNullOrEmpty(Translated) Then Return Translated
                End If
                ci = ci.Parent
            Loop
            Return Text
        End Function

    End Module

End Namespace
