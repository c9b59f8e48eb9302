' Runs online machine translation of a project's untranslated strings through Microsoft Translator
' or Google Translate, and also handles original-language switching, display toggles and
' rescanning of additional resource files. A context-menu click selects only the clicked language,
' turns on bulk update and calls MicrosoftTranslator or GoogleTranslator. Those methods walk every
' enabled grid row for each selected target language and collect rows that have no stored
' translation into size-limited batches. Each batch goes to a ProcessPending method, which calls
' the service and passes each result, matched by position, to SaveOnlineTranslation. After
' translating, the click handler writes the changed resources with StoreDirtyResources.
Imports System.Runtime.InteropServices
Imports System.Text
Imports EnvDTE
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.Win32

Imports System.IO
Imports System.Net.Http
Imports System.Threading

Imports Newtonsoft.Json

Partial Public Class ctlToolWindow
	Inherits System.Windows.Forms.UserControl

#Region "Multi-language string variables"

#End Region 'Multi-language string variables


#Region "Online translation"

	''' <summary>
	''' Translates into every selected non-original language; returns at once when the project has
	''' no original language. TimeStamps is created once per call and shared by all Microsoft
	''' batches for all languages, so the per-minute limit counts every request made for this
	''' project.
	''' </summary>
	Private Sub MicrosoftTranslator(MLProject As clsProject)

		Dim OriginalLanguage = MLProject.OriginalLanguage
		Dim TimeStamps As New List(Of Date)
		If OriginalLanguage Is Nothing Then
			Return
		End If

		' Reset before the run, so an earlier "apply to all" choice does not carry into this
		' translation.
		MultiUseInfo.ApplyToAll = False

		Try
			Dim OneEnabledNode = GetEnabledNodesForProjectAllGrids(MLProject)

			If OneEnabledNode.Count > 0 Then
				Dim LanguagesToTranslate = New List(Of MyCultureInfo)
				Dim LanguagesToTranslateFallback = New List(Of MyCultureInfo)
				Dim ToLanguagesCount = 0

				For Each Lang In MLProject.Languages
					If Not MLProject.IsOriginalLanguage(Lang) Then
						If Lang.Selected Then
							ToLanguagesCount += 1

							If Lang.FallbackIetfTag.Length = 0 Then
								LanguagesToTranslate.Add(Lang)
							Else
								LanguagesToTranslateFallback.Add(Lang)
							End If
						End If
					End If
				Next

				'reorder - prefer languages with no fallback language to generate texts of languages with a fallback language.
				LanguagesToTranslate.AddRange(LanguagesToTranslateFallback)
				LanguagesToTranslateFallback = Nothing

				If ToLanguagesCount > 0 Then

					ShowProgressBar()
					' One progress step per row per target language, for example 200 rows and 3
					' languages gives 600 steps; rows that are skipped or already translated still
					' take their step.
					InitProgressBar(OneEnabledNode.Count * ToLanguagesCount, MLString.ml_string(1386, "Translating online"))

					For Each ToLanguage In LanguagesToTranslate
						If ToLanguage.Selected Then
							Dim PendingNodes As New List(Of clsLanguageGridRow)

							Dim FromIetfTag As String = ToLanguage.IetfTag
							Dim FromLangFallbackIetfTag As String = ToLanguage.FallbackIetfTagInProject(MLProject)
							Dim CurrentTextLength As Integer = 0

							For Each Node In OneEnabledNode
								If Node.OriginalText.Length > 0 Then
									' find a translation in the project's translation store
									Dim Translation = MLProject.TranslationStore.TranslationForIDAndLang(Node.StringId, FromIetfTag)
									' A row is only sent online when neither the target language
									' nor its fallback language has a stored translation.
									If Translation Is Nothing AndAlso FromLangFallbackIetfTag.Length > 0 Then
										' try the fallback language
										Translation = MLProject.TranslationStore.TranslationForIDAndLang(Node.StringId, FromLangFallbackIetfTag)
									End If

									If Translation Is Nothing Then
										'Preprocess translation
										PreProcessOnlineTranslation(Node)

										'skip translation of strings > 10240 characters (20480 byte) as we may run into a query limitation
										If Node.TextForOnlineTranslation.Length > 10240 Then
											Log("Skipping translation of string > 10240 characters")
										Else

											'do not add a string which will exceed the 10kb limit per request
											'Pending nodes should be less than 100 with max 1000 chars in text
											If PendingNodes.Count > 0 AndAlso (CurrentTextLength + Node.TextForOnlineTranslation.Length > 1000 _
												OrElse PendingNodes.Count > 99) _
												Then

												' Reached when the batch already holds at least one
												' row and adding this text would pass 1000
												' characters, or when 100 rows are already pending.
												' For example, 900 pending characters plus a
												' 150-character text gives 1050, so the 900 are sent
												' and this text starts a new batch. Because of the
												' Count > 0 guard a single long text (up to 10240
												' characters) is still sent alone.
												ProcessPendingMicrosoftTranslateAPIv3(PendingNodes, OriginalLanguage, ToLanguage, TimeStamps)
												PendingNodes.Clear()
												CurrentTextLength = 0
											End If
											' The length is counted after the flush, so the new
											' batch starts with this row's length.
											CurrentTextLength += Node.TextForOnlineTranslation.Length

											'add all strings to a request array until 1000 chars per request limit is reached but at most 100 strings
											PendingNodes.Add(Node)
										End If
									End If
								End If
								' Runs for every row, including empty, skipped and already
								' translated ones, so the bar reaches the total set above.
								IncrementProgressBar()
							Next

							'translate remaining nodes 
							If PendingNodes.Count > 0 Then
								' Sends the last, partly filled batch; without this, rows after
								' the last flush would never be translated.
								ProcessPendingMicrosoftTranslateAPIv3(PendingNodes, OriginalLanguage, ToLanguage, TimeStamps)
								PendingNodes.Clear()
								CurrentTextLength = 0
							End If
						End If
					Next
				End If
			End If
		Finally
			' Runs even when a request throws, so the project list is shown again before the
			' exception reaches the click handler.
			ShowProjectsList()
		End Try
	End Sub

	''' <summary>
	''' Sends one batch as a single POST and saves the results in request order; result i must
	''' belong to PendingNodes(i).
	''' </summary>
	Private Sub ProcessPendingMicrosoftTranslateAPIv3(
						PendingNodes As List(Of clsLanguageGridRow),
						FromLanguage As MyCultureInfo,
						ToLanguage As MyCultureInfo,
						TimeStamps As List(Of Date))

		' Builds a JSON array with one object per row, such as
		' [{"Text":"Save"},{"Text":"Cancel"}].
		Dim JsonList = New List(Of Object)
		For i = 0 To PendingNodes.Count - 1
			JsonList.Add(
				New With {
					.Text = PendingNodes(i).TextForOnlineTranslation
				}
			)
			Log("Input[{0}]: {1}", i, PendingNodes(i).TextForOnlineTranslation)
		Next

		Dim JsonRequest = JsonConvert.SerializeObject(JsonList)
		' The first Format fills in the route, the second fills the from and to language tags,
		' giving the service address followed by /translate?api-version=3.0&from=..&to=..
		Dim BaseUri = String.Format(GeneralSettings.MicrosoftTranslatorAddress & "/{0}?api-version=3.0", "translate") +
			"&from={0}&to={1}"
		Dim Uri = String.Format(
			BaseUri,
			FromLanguage.MicrosoftTranslatorIetfTag,
			ToLanguage.MicrosoftTranslatorIetfTag)

		'Max 500000 chars per hour and this is restricted by Microsoft Cognitive Services Microsoft.
		'https://docs.microsoft.com/en-us/azure/cognitive-services/translator/request-limits

		'Max 50 per minute
		If TimeStamps.Count >= 50 Then
			' The entry 50 back from the end is the oldest of the last 50 successful calls. If it
			' was made 40 seconds ago, NextMinute is 20 seconds ahead and the thread sleeps 20
			' seconds, so no more than 50 calls fall within any minute.
			Dim TooMany = TimeStamps(TimeStamps.Count - 50)
			Dim NextMinute As Date = TooMany.AddMinutes(1)
			Dim Delay As TimeSpan = NextMinute.Subtract(Now)
			If Delay > TimeSpan.Zero Then
				Threading.Thread.Sleep(Delay)
			End If
		End If

		Using client As HttpClient = New HttpClient()
			Using request As HttpRequestMessage = New HttpRequestMessage()
				request.Method = HttpMethod.Post
				request.RequestUri = New Uri(Uri)
				request.Content = New StringContent(JsonRequest, Encoding.UTF8, "application/json")
				request.Headers.Add("Ocp-Apim-Subscription-Key", "YOUR_TRANSLATOR_SUBSCRIPTION_KEY")
				request.Headers.Add("Ocp-Apim-Subscription-Region", "global")

				Log("About to call Microsoft Translator Text API v3")
				' Blocks until the whole response body has been read; network errors are not
				' caught here and pass up to the caller.
				Dim BodyString As String = client.SendAsync(request).Result.Content.ReadAsStringAsync().Result

				Try
					' Expects an array with one entry per input text, each with a "translations"
					' list whose items map property names to strings.
					Dim JsonResults = JsonConvert.DeserializeObject(Of List(Of Dictionary(Of String, List(Of Dictionary(Of String, String)))))(BodyString)

					' Only successfully parsed calls are recorded, so failed calls do not count
					' toward the per-minute limit.
					TimeStamps.Add(Now)

					Log("Results from Microsoft Translator")
					For i = 0 To PendingNodes.Count - 1
						' Takes the first translation offered for each input.
						Dim NewText = JsonResults(i)("translations")(0)("text")

						SaveOnlineTranslation(i, PendingNodes(i), NewText, ToLanguage)
					Next

				Catch ex As JsonSerializationException
					'No data from provider was serialized
					Log("JsonSerializationException with the following text")
					Log(BodyString)
					Using frm = New frmError
						frm.ShowError(ex, "Error deserializing json response from Microsoft Translator")
					End Using
				End Try
			End Using
		End Using

	End Sub

	''' <summary>
	''' Restores escapes, then saves the text as an online translation only when it differs from
	''' what the row currently shows in the target language.
	''' </summary>
	Private Sub SaveOnlineTranslation(Index As Integer, Node As clsLanguageGridRow, NewText As String, ToLanguage As MyCultureInfo)

		Dim OldText As String
		Dim Translation As ITranslation = Nothing
		Dim MLProject = Node.MLProject

		Dim ToIetfTag = ToLanguage.IetfTag

		' Uses the escapes stored by PreProcessOnlineTranslation and then clears them, so they are
		' not applied to a row twice.
		NewText = PostProcessOnlineTranslation(NewText, Node.EscapesForOnlineTranslation)
		Node.EscapesForOnlineTranslation = Nothing
		Log("Result[{0}]: {1}", Index, NewText)

		If ToIetfTag.Length > 0 Then
			Translation = MLProject.TranslationStore.TranslationForIDAndLang(Node.StringId, ToIetfTag)
		End If

		If Translation IsNot Nothing Then
			OldText = Translation.Text
		Else
			OldText = Node.OriginalText
		End If

		' With no stored translation the comparison is against the original text, so a result
		' equal to the source (for example "OK" to "OK") is not stored.
		If NewText <> OldText Then
			Dim ReplicationMode As enumMultipleUsageBehaviour = enumMultipleUsageBehaviour.MultipleUsageAlwaysForGlobalOrOnline
			Dim Cancelled As Boolean = False
			UpdateLanguageString(Node, NewText, ITranslation.enumTranslationStatus.tsOnlineTranslation, ToLanguage, True, ReplicationMode, False, Cancelled)
			' The store collects each dirty form's rows itself, not only this last string's.
			DirtyNodes = Nothing
		End If

	End Sub

	''' <summary>
	''' Translates the right-clicked language with Microsoft Translator in each active project.
	''' </summary>
	Private Sub cmiLanguageMicrosoftTranslator_Click(sender As Object, e As EventArgs) Handles cmiLanguageMicrosoftTranslator.Click
		Try
			For Each MLProject In ActiveProjects

				Try
					' Bulk update stays on for the whole run and is reset in the Finally block
					' even when translation throws. In that case StoreDirtyResources and any
					' remaining projects are skipped and the outer Catch reports the error.
					MLProject.TranslationStore.BulkUpdate = True
					MLProject.ProjectInfo.BulkUpdate = True

					' select this language and deselect all others
					For Each lang In MLProject.Languages
						' Leaves exactly the clicked language selected, so only that language is
						' translated; if it is the original language, nothing is sent.
						If lang.IetfTag = MouseClickIetfTag Then
							lang.Selected = True
						Else
							lang.Selected = False
						End If
					Next

					MicrosoftTranslator(MLProject)

				Finally
					MLProject.TranslationStore.BulkUpdate = False
					MLProject.ProjectInfo.BulkUpdate = False
				End Try

				' Writes the resources changed during the run only after bulk update has been
				' turned off.
				StoreDirtyResources(MLProject, True)

			Next
		Catch ex As Exception
			Const PrependMsg As String = "Unhandled error"
			ShowErrorAndCleanUp(ex, PrependMsg, True)
		End Try
	End Sub

	''' <summary>
	''' Follows the same row, language and batching steps as MicrosoftTranslator, but uses one
	''' Google client for all batches and has no time-based throttling and no per-string length
	''' skip.
	''' </summary>
	Private Sub GoogleTranslator(MLProject As clsProject)

		Dim OriginalLanguage = MLProject.OriginalLanguage
		If OriginalLanguage Is Nothing Then
			Return
		End If

		' Created before the Try, so a failure here skips the Finally that shows the project list.
		Dim ts As Google.Cloud.Translation.V2.TranslationClient = GoogleTranslationClient()
		MultiUseInfo.ApplyToAll = False

		Try
			Dim OneEnabledNode = GetEnabledNodesForProjectAllGrids(MLProject)

			If OneEnabledNode.Count > 0 Then
				Dim LanguagesToTranslate = New List(Of MyCultureInfo)
				Dim LanguagesToTranslateFallback = New List(Of MyCultureInfo)
				Dim ToLanguagesCount = 0

				For Each Lang In MLProject.Languages
					If Not MLProject.IsOriginalLanguage(Lang) Then
						If Lang.Selected Then
							ToLanguagesCount += 1

							If Lang.FallbackIetfTag.Length = 0 Then
								LanguagesToTranslate.Add(Lang)
							Else
								LanguagesToTranslateFallback.Add(Lang)
							End If
						End If
					End If
				Next

				'reorder - prefer languages with no fallback language to generate texts of languages with a fallback language.
				LanguagesToTranslate.AddRange(LanguagesToTranslateFallback)
				LanguagesToTranslateFallback = Nothing

				If ToLanguagesCount > 0 Then

					ShowProgressBar()
					InitProgressBar(OneEnabledNode.Count * ToLanguagesCount, MLString.ml_string(1386, "Translating online"))

					For Each ToLanguage In LanguagesToTranslate

						If ToLanguage.Selected Then
							Dim PendingNodes As New List(Of clsLanguageGridRow)

							Dim FromIetfTag As String = ToLanguage.IetfTag
							Dim FromLangFallbackIetfTag As String = ToLanguage.FallbackIetfTagInProject(MLProject)
							Dim CurrentTextLength As Integer = 0

							For Each Node In OneEnabledNode
								If Node.OriginalText.Length > 0 Then
									' find a translation in the project's translation store
									Dim Translation = MLProject.TranslationStore.TranslationForIDAndLang(Node.StringId, FromIetfTag)
									If Translation Is Nothing AndAlso FromLangFallbackIetfTag.Length > 0 Then
										' try the fallback language
										Translation = MLProject.TranslationStore.TranslationForIDAndLang(Node.StringId, FromLangFallbackIetfTag)
									End If

									If Translation Is Nothing Then
										'Preprocess translation
										PreProcessOnlineTranslation(Node)

										'do not add a string which will exceed the 10kb limit per request
										'Pending nodes should be less than 128 accorig to docs
										If PendingNodes.Count > 0 AndAlso (CurrentTextLength + Node.TextForOnlineTranslation.Length > 1000 _
										OrElse PendingNodes.Count >= 128) _
											Then

											' Same flush rule as the Microsoft path, except that a
											' batch is sent once 128 rows are pending.
											ProcessPendingGoogleTranslateAPIv2(PendingNodes, ts, OriginalLanguage, ToLanguage)
											PendingNodes.Clear()
											CurrentTextLength = 0
										End If
										CurrentTextLength += Node.TextForOnlineTranslation.Length

										'add all strings to a request array until 1000 chars per request limit is reached but at most 128 strings
										PendingNodes.Add(Node)
									End If
								End If
								' One step per row per language, matching the total given to
								' InitProgressBar.
								IncrementProgressBar()
							Next

							'translate remaining nodes 
							If PendingNodes.Count > 0 Then
								ProcessPendingGoogleTranslateAPIv2(PendingNodes, ts, OriginalLanguage, ToLanguage)
								PendingNodes.Clear()
								CurrentTextLength = 0
							End If
						End If
					Next
				End If
			End If
		Finally
			ShowProjectsList()
		End Try
	End Sub

	''' <summary>
	''' Sends the batch texts in one TranslateText call and saves each result by its position in the
	''' list.
	''' </summary>
	Private Sub ProcessPendingGoogleTranslateAPIv2(
						PendingNodes As List(Of clsLanguageGridRow),
						ts As Google.Cloud.Translation.V2.TranslationClient,
						FromLanguage As MyCultureInfo,
						ToLanguage As MyCultureInfo)


		Dim PendingNodesText As New List(Of String)

		Log("About to call Google Translator")
		For i = 0 To PendingNodes.Count - 1
			PendingNodesText.Add(PendingNodes(i).TextForOnlineTranslation)
			Log("Input[{0}]: {1}", i, PendingNodes(i).TextForOnlineTranslation)
		Next

		' The target tag comes before the source tag in this call.
		Dim res = ts.TranslateText(PendingNodesText, ToLanguage.GoogleTranslatorIetfTag, FromLanguage.GoogleTranslatorIetfTag)
		Log("Results from Google Translator")
		For i = 0 To PendingNodes.Count - 1
			SaveOnlineTranslation(i, PendingNodes(i), res(i).TranslatedText, ToLanguage)
		Next
	End Sub

	''' <summary>
	''' Translates the right-clicked language with Google Translate in each active project, with the
	''' same bulk-update and storing order as the Microsoft handler.
	''' </summary>
	Private Sub cmiLanguageGoogleTranslator_Click(sender As Object, e As EventArgs) Handles cmiLanguageGoogleTranslator.Click
		Try
			For Each MLProject In ActiveProjects

				Try
					MLProject.TranslationStore.BulkUpdate = True
					MLProject.ProjectInfo.BulkUpdate = True

					' select this language and deselect all others
					For Each lang In MLProject.Languages
						If lang.IetfTag = MouseClickIetfTag Then
							lang.Selected = True
						Else
							lang.Selected = False
						End If
					Next

					GoogleTranslator(MLProject)

				Finally
					MLProject.TranslationStore.BulkUpdate = False
					MLProject.ProjectInfo.BulkUpdate = False
				End Try

				StoreDirtyResources(MLProject, True)

			Next
		Catch ex As Exception
			Const PrependMsg As String = "Unhandled error"
			ShowErrorAndCleanUp(ex, PrependMsg, True)
		End Try
	End Sub

#End Region 'Online translation

#Region "Change original language"

	''' <summary>
	''' Makes the right-clicked language the original language in every active project, then
	''' rebuilds the columns once for all of them.
	''' </summary>
	Private Sub cmiLanguageOriginal_Click(sender As Object, e As EventArgs) Handles cmiLanguageOriginal.Click

		Try

			For Each MLProject In ActiveProjects
				MLProject.ChangeOriginalLanguage(MouseClickIetfTag)
			Next

			' update the column headings with bold typeface for the new original language
			InitLanguageColumns(Nothing)

		Catch ex As Exception
			Const PrependMsg As String = "Unhandled error"
			ShowErrorAndCleanUp(ex, PrependMsg, True)
		End Try
	End Sub

#End Region ' Change original language

#Region "Display Options"

	''' <summary>
	''' Flips the setting and repaints all three grids so the cell colours change at once.
	''' </summary>
	Private Sub cmiUseBackgroundColours_Click(sender As Object, e As EventArgs) Handles cmiUseBackgroundColours.Click
		Try
			' toggle the setting value
			AddInSettings.TranslationStatusColours = Not AddInSettings.TranslationStatusColours
			' repaint
			tgvControls.Refresh()
			tgvSource.Refresh()
			tgvResources.Refresh()
		Catch ex As Exception
			Const PrependMsg As String = "Unhandled error"
			ShowErrorAndCleanUp(ex, PrependMsg, True)
		End Try
	End Sub

	''' <summary>
	''' Flips the setting and repaints all three grids so the tooltip behaviour updates at once.
	''' </summary>
	Private Sub cmiUseStatusTooltip_Click(sender As Object, e As EventArgs) Handles cmiUseStatusTooltip.Click
		Try
			' toggle the setting value
			AddInSettings.TranslationStatusTooltips = Not AddInSettings.TranslationStatusTooltips
			' repaint
			tgvControls.Refresh()
			tgvSource.Refresh()
			tgvResources.Refresh()
		Catch ex As Exception
			Const PrependMsg As String = "Unhandled error"
			ShowErrorAndCleanUp(ex, PrependMsg, True)
		End Try
	End Sub

#End Region 'Display Options

#Region "Rescan directory"

	''' <summary>
	''' Returns Nothing when the main file is not on disk or the parser returns no row; the
	''' hidden-node setting is applied only after a row was produced.
	''' </summary>
	Private Function ScanSingleXamlFile(foc As clsFormOrControl) As clsLanguageGridRow

		ScanSingleXamlFile = Nothing

		If foc.MainFile.FileExists Then 'Some are made in another project in the sln.
			ScanSingleXamlFile = XamlParser.ScanSingleXamlFile(foc)
			If ScanSingleXamlFile IsNot Nothing Then
				tgvControls.ShowHiddenNodes = AddInSettings.ShowHiddenProperties
			End If
		End If

	End Function

	''' <summary>
	''' Rescans only the additional resource files. The steps run in order: project forms are
	''' initialised, files are scanned, modified texts are checked, required resources are marked
	''' globally and for each designer form, then changes are stored before the case check and list
	''' refresh.
	''' </summary>
	Private Sub AdditionalResourcesScanOnly(MLProject As clsProject)
		Log("AdditionalResourcesScanOnly()")

		CompareToResXMode = False

		EnableUserInterface(False, True)
		ShowProgressBar()

		MLProject.InitialiseFormsAndControls()

		ScanAdditionalResourceFiles(MLProject)
		CheckForModifiedTexts(MLProject)
		MarkRequiredResources(MLProject)
		For Each foc In MLProject.FormsAndControls.WithDesigner
			MarkRequiredResourcesLocal(MLProject, foc, MLProject.WebProject)
		Next
		StoreDirtyResources(MLProject, True)

		MLProject.CheckForInconsistentCase()

		ShowProjectsList()

		EnableUserInterface(True, True)
	End Sub

	Private Sub ScanAdditionalResourceFiles(MLProject As clsProject)
		Log("ScanAdditionalResourceFiles")


		Try
			'Do not renumber after any change in treegridview rows
			tgvResources.SuspendRenumbering()

			' Rows are removed from the string-ID index before they leave the tree, so the index
			' keeps no entries for rows that no longer exist.
			MLProject.RemoveNodesFromStringIDIndex(MLProject.RootNodeResources.Nodes)
			MLProject.RootNodeResources.Nodes.Clear()
			' A list snapshot gives the progress bar and the loop the same count.
			Dim globalResources = MLProject.FormsAndControls.GlobalResources.ToList()
			' scan all additional resource files
			InitProgressBar(globalResources.Count, String.Format(MLString.ml_string(1387, "Scanning additional resource files: {0}"), MLProject.ProjectName))

			For Each foc In globalResources
				'Skip the project-level resource file hosted in a web or MAUI project. They are scanned with a different mechanism for some reason
				If String.Compare(foc.MainPit.Name, "multilang.resx", ignoreCase:=True) <> 0 Then
					' Called for every global resource file except multilang.resx, compared
					' without case; the progress bar still steps for the skipped file.
					ScanSingleAdditionalResourceFileGlobal(MLProject, foc)
				End If
				IncrementProgressBar()
			Next

			' Local and ASP.NET Core satellite resource files are scanned only when this setting
			' is on.
			If AddInSettings.ScanLocalResources Then
				For Each foc In MLProject.FormsAndControls.WithDesigner
					ScanSingleAdditionalResourceFileLocal(MLProject, foc)
				Next
				If MLProject.AspNetCore Then
					'ASP Core satellite resx files
					For Each foc In MLProject.FormsAndControls.AspCoreResourceFiles
						ScanSingleAdditionalResourceFileAspCore(MLProject, foc.MainFile)
					Next
				End If
			End If
			tgvResources.ExpandAll()
		Finally
			' In the Finally block, so renumbering resumes even when a scan throws.
			tgvResources.ResumeRenumbering()
		End Try
	End Sub

	''' <summary>
	''' Scans the first file name of the main item and then imports localized strings for it; the
	''' row returned comes from the core scan.
	''' </summary>
	Private Function ScanSingleAdditionalResourceFileGlobal(MLProject As clsProject, foc As clsFormOrControl) As clsLanguageGridRow
		Dim IsProjectLanguageStore As Boolean = False
		Dim FileName As String = Nothing

		With foc.MainPit
			' Marks the file as the project language store only when the item's name matches
			' FileForNamedResources exactly.
			If .Name = MLProject.FileForNamedResources Then
				IsProjectLanguageStore = True
			End If
			FileName = .FileNames(0)
		End With

		' The form's SetItemDirty is passed as the callback for marking changed items.
		ScanSingleAdditionalResourceFileGlobal = ScanSingleAdditionalResourceFileCore(MLProject, foc.MainFile, False, False, FileName, Nothing, IsProjectLanguageStore, AddressOf foc.SetItemDirty)

		ImportLocalizedResourceStrings(MLProject, foc)

	End Function

	''' <summary>
	''' Returns Nothing when the form has no local resource file; otherwise it scans that file with
	''' SetLocalRESXItemDirty as the callback.
	''' </summary>
	Private Function ScanSingleAdditionalResourceFileLocal(MLProject As clsProject, foc As clsFormOrControl) As clsLanguageGridRow
		ScanSingleAdditionalResourceFileLocal = Nothing

		If foc.LocalResourceFile IsNot Nothing Then
			ScanSingleAdditionalResourceFileLocal = ScanSingleAdditionalResourceFileCore(MLProject, foc.LocalResourceFile, True, False, foc.LocalResourceFile.FullPath, Nothing, False, AddressOf foc.SetLocalRESXItemDirty)
		End If
	End Function

	''' <summary>
	''' Scans one ASP.NET Core resource file, passing its full class name and the file's own
	''' SetFileDirty as the callback.
	''' </summary>
	Private Function ScanSingleAdditionalResourceFileAspCore(MLProject As clsProject, cf As clsFile) As clsLanguageGridRow
		Dim File = cf.FullClassName
		Return ScanSingleAdditionalResourceFileCore(MLProject, cf, True, True, cf.FullPath, File, False, AddressOf cf.SetFileDirty)
	End Function

#End Region ' Rescan directory


End Class
