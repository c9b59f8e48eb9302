' Builds the tool window's Controls tree in three ways: rebuilding it from cached scan rows,
' marking one form or control as ignored, and scanning a live designer host. FromDbControls walks
' the cached rows in order and uses a stack of ancestor nodes, trimmed to each row's ItemLevel, to
' rebuild the hierarchy. It resolves each row's component and property details through the
' project. IgnoreControlsSingleComponent empties or creates a component node and flags it.
' ScanControlsSingleComponent checks the host and document, picks bracket characters from the code
' model language, and may open the invariant resources of a localizable web page root. It then
' passes each designer component to AddPropertyNodes under one component node and removes
' duplicate properties.
Imports System.Globalization
Imports System.Runtime.InteropServices.Marshal

Imports EnvDTE
Imports System.Windows.Forms
Imports System.IO
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports TreeGridViewVirtual

Partial Public Class ctlToolWindow
	Inherits System.Windows.Forms.UserControl

#Region "Controls - Read from Database"
	''' <summary>
	''' Rows are read in stored order, and each row's ItemLevel is its depth in the tree. For
	''' example, after a component row the stack holds only the controls root. A component row at
	''' level 1 keeps that stack, is added under the root and is pushed. A property row at level 2
	''' is then added under the component. A later level 2 row that follows a level 3 row pops the
	''' stack back to two entries first.
	''' </summary>
	Private Sub FromDbControls(MLProject As clsProject)

		Log("FromDbControls()")

		Dim ShowHiddenNodes As Boolean = AddInSettings.ShowHiddenProperties

		Dim dt As ControlsScanResultsCache.ControlsScanResultsDataTable = MLProject.GetControlsScanResults

		Try
			' Renumbering is suspended so the grid is not renumbered for every added node; the
			' Finally block resumes it even if a row throws.
			tgvControls.SuspendRenumbering()
			' Old nodes are taken out of the string ID index before the clear, so the index keeps
			' no nodes that are gone from the tree.
			MLProject.RemoveNodesFromStringIDIndex(MLProject.RootNodeControls.Nodes)
			MLProject.RootNodeControls.Nodes.Clear()
			SetTabIndex(enumTabNumbers.tnControls)

			' Get data from database
			InitProgressBar(dt.Count, MLString.ml_string(401, "Loading results of previous controls scan"))

			Dim ParentNode As clsLanguageGridRow = Nothing
			Dim ParentNodesStack As New Stack(Of clsLanguageGridRow)

			' LastFoc caches the previous row's form or control, so consecutive rows for the same
			' component, compared case-insensitively, share one lookup.
			Dim LastFoc As clsFormOrControl = Nothing

			For Each DataRow As ControlsScanResultsCache.ControlsScanResultsRow In dt

				Dim NodeType As enumNodeType = DataRow.NodeType
				Dim Component As String = DataRow.Component
				Dim FullName As String = DataRow.FullName
				Dim ShortName As String = DataRow.ShortName
				Dim ProgID As String = DataRow.ProgID

				Dim IsHidden As Boolean = False

				Dim ResourceName As String = ""
				Dim MlID As Integer = -1

				If LastFoc Is Nothing OrElse String.Compare(LastFoc.InternalName, Component, True) <> 0 Then
					LastFoc = MLProject.FormsAndControls.FindByInternalName(Component)
				End If
				' Rows whose component is no longer in the project are skipped, but they still
				' advance the progress bar so it reaches dt.Count.
				If LastFoc Is Nothing Then
					IncrementProgressBar()
					Continue For
				End If

				Select Case NodeType
					Case enumNodeType.ntComponent
						' A component row starts a new subtree, so the stack is reset to hold only
						' the expanded controls root.
						ParentNodesStack.Clear()
						ParentNode = MLProject.RootNodeControls
						ParentNode.Expand()
						ParentNodesStack.Push(ParentNode)

					Case enumNodeType.ntSimplePropertyDisabled, enumNodeType.ntSimpleProperty, _
						 enumNodeType.ntStringArrayElementDisabled, enumNodeType.ntStringArrayElement, _
						 enumNodeType.ntExtendedPropertyDisabled, enumNodeType.ntExtendedProperty

						' Only property and array element rows look up property details; if none
						' is found, ResourceName stays empty, StringId stays -1 and the node is
						' not hidden.
						Dim PropInfo As IControlProperty = MLProject.ProjectInfo.FindProperty(Component, FullName)

						If PropInfo IsNot Nothing Then
							ResourceName = PropInfo.ResourceName
							MlID = PropInfo.StringID
							IsHidden = PropInfo.Hidden
						End If

				End Select

				While ParentNodesStack.Count > DataRow.ItemLevel
					ParentNodesStack.Pop()
				End While

				Dim AddNode As clsLanguageGridRow

				' WPF components get XAML nodes and all others get controls nodes, filled from the
				' same fields; when CompilerName is null it falls back to the resource name.
				If IsWPF(LastFoc.UiType) Then

					Dim Newnode As New clsXamlNode(NodeType, MLProject, ShortName, Component, LastFoc.MainFile)
					AddNode = Newnode

					Newnode.SimpleName = ShortName
					Newnode.ArrayIndexOrCount = DataRow.ArrayIndexOrCount
					Newnode.ResourceName = ResourceName
					Newnode.ControlsScanID = DataRow.ControlsScanID
					If Not DataRow.IsCompilerNameNull Then
						Newnode.CompilerName = DataRow.CompilerName
					Else
						Newnode.CompilerName = Newnode.ResourceName
					End If

				Else

					Dim Newnode As New clsControlsNode(NodeType, MLProject, ShortName, Component, LastFoc.MainFile)
					AddNode = Newnode

					Newnode.SimpleName = ShortName
					Newnode.ArrayIndexOrCount = DataRow.ArrayIndexOrCount
					Newnode.ResourceName = ResourceName
					Newnode.ControlsScanID = DataRow.ControlsScanID
					If Not DataRow.IsCompilerNameNull Then
						Newnode.CompilerName = DataRow.CompilerName
					Else
						Newnode.CompilerName = Newnode.ResourceName
					End If

				End If

				If NodeType = enumNodeType.ntComponent Then
					SetComponentNodeImageControls(AddNode, ProgID)
				End If

				' The stack is empty when a row's ItemLevel is 0, so such a row goes straight
				' under the controls root.
				If ParentNodesStack.Count > 0 Then
					ParentNodesStack.Peek.Nodes.Add(AddNode)
				Else
					MLProject.RootNodeControls.Nodes.Add(AddNode)
				End If
				' Every node is pushed, so the next row becomes its child if that row is one level
				' deeper.
				ParentNodesStack.Push(AddNode)

				AddNode.SortKey = DataRow.SortKey
				AddNode.IsHidden = IsHidden
				AddNode.OriginalText = DataRow.OriginalText
				AddNode.StringId = MlID
				AddNode.FullName = FullName

				' The expanded or collapsed state is restored from the cached row.
				If DataRow.Expanded Then
					AddNode.Expand()
				Else
					AddNode.Collapse()
				End If

				IncrementProgressBar()

			Next

		Finally
			tgvControls.ResumeRenumbering()
		End Try

	End Sub

	''' <summary>
	''' Remove all children of "Controls" node for one file. Add "Ignored" comment
	''' </summary>
	''' <param name="foc"></param>
	''' <remarks></remarks>
	Private Sub IgnoreControlsSingleComponent(ByVal foc As clsFormOrControl)

		Dim CompName As String = foc.InternalName
		Dim ControlsRoot As clsLanguageGridRow = foc.MLProject.RootNodeControls
		Dim BaseNode As clsLanguageGridRow = Nothing

		' Only top-level component nodes whose Name equals the internal name exactly are matched;
		' the first match is emptied and reused, keeping its position.
		For Each ExistingNode As clsLanguageGridRow In ControlsRoot.Nodes
			If ExistingNode.NodeType = enumNodeType.ntComponent AndAlso ExistingNode.Name = CompName Then
				foc.MLProject.RemoveNodesFromStringIDIndex(ExistingNode.Nodes)
				ExistingNode.Nodes.Clear()
				BaseNode = ExistingNode
				Exit For
			End If
		Next

		' When no component node exists yet, a new one is inserted in alphabetical position among
		' the root's children.
		If BaseNode Is Nothing Then
			BaseNode = New clsControlsNode(enumNodeType.ntComponent, foc.MLProject, CompName, CompName, foc.MainFile)
			InsertNodeAlphabetically(ControlsRoot.Nodes, BaseNode)
		End If

		' The node gets the no-entry image and is hidden or shown according to the
		' HideIgnoredModules setting.
		BaseNode.ImageIndex = enumToolbarImages.tiNoEntry
		BaseNode.IsHidden = AddInSettings.HideIgnoredModules

	End Sub

	''' <summary>
	''' Scan a single form or user control for properties that may be translatable.
	''' </summary>
	''' <param name="foc">The object to scan.</param>
	''' <param name="oHost">The document's IDesignerHost.</param>
	''' <param name="oDoc">The automation Document object.</param>
	''' <remarks></remarks>
	Private Sub ScanControlsSingleComponent(ByVal foc As clsFormOrControl, ByVal oHost As IDesignerHost, ByVal oDoc As EnvDTE.Document, Optional ByVal ScanResourceNames As Boolean = False)
		Dim CompObject As Object
		Dim CompSimpleName As String
		Dim CheckError As String = Nothing
		Dim pit As EnvDTE.ProjectItem = foc.MainPit
		Dim MLProject As clsProject = foc.MLProject
		Dim ScanInfo As New typeControlsScanInfo

		' The checks stop at the first missing object; the scan is then only logged and skipped,
		' leaving the tree unchanged.
		If pit Is Nothing Then
			CheckError = "Pit is Nothing"
		ElseIf oHost Is Nothing Then
			CheckError = "oHost is Nothing"
		ElseIf oDoc Is Nothing Then
			CheckError = "oDoc is Nothing"
		ElseIf pit.FileCodeModel Is Nothing Then
			CheckError = "Pit.FileCodeModel is Nothing"
		ElseIf oHost.RootComponent Is Nothing Then
			CheckError = "oHost.RootComponent is Nothing"
		ElseIf oHost.Container Is Nothing Then
			CheckError = "oHost.Container is Nothing"
		ElseIf oHost.Container.Components Is Nothing Then
			CheckError = "oHost.Container.Components is Nothing"
		End If

		If CheckError IsNot Nothing Then
			Log("ScanControlsSingleComponent(): " & CheckError)
			Return
		Else
			CheckError = "Unhandled Error"
		End If

		Try

			Log("ScanControlsSingleComponent() for " & foc.InternalName)

			Dim ScanInfoInternalName As String

			With pit.FileCodeModel
				' The code model language GUID selects the bracket characters kept in ScanInfo; a
				' language matching none of the cases leaves whatever typeControlsScanInfo holds
				' by default.
				Select Case .Language
					Case "{B5E9BD33-6D3E-4B5D-925E-8A43B79820B4}"
						ScanInfo.LeftBracket = "("c
						ScanInfo.RightBracket = ")"c
					Case "{B5E9BD34-6D3E-4B5D-925E-8A43B79820B4}"
						ScanInfo.LeftBracket = "["c
						ScanInfo.RightBracket = "]"c
					Case "{B5E9BD32-6D3E-4B5D-925E-8A43B79820B4}"
						ScanInfo.LeftBracket = "["c
						ScanInfo.RightBracket = "]"c
				End Select
			End With

			ScanInfo.ResSet = Nothing
			ScanInfo.ScanResourceNames = ScanResourceNames

			' Check if this is a web form
			Try
				' If the Localizable or Language property is missing, the resulting
				' NullReferenceException is only logged, so the scan continues without ResSet.
				If RootIsFormControlWebPage(oHost) Then
					Dim rootComponent As System.Object = oHost.RootComponent
					Dim LocalizableProp As PropertyDescriptor = TypeDescriptor.GetProperties(rootComponent)("Localizable")
					Dim LocalizableValue As System.Boolean = CType(LocalizableProp.GetValue(rootComponent), System.Boolean)
					If LocalizableValue Then
						' Get Language property
						Dim oCulture As CultureInfo
						Dim LangProp As PropertyDescriptor = TypeDescriptor.GetProperties(rootComponent)("Language")
						oCulture = CType(LangProp.GetValue(rootComponent), System.Globalization.CultureInfo)
						' The comparison is by reference against the InvariantCulture instance;
						' when it differs, the invariant culture resources are read through the
						' designer's resource service.
						If oCulture IsNot System.Globalization.CultureInfo.InvariantCulture Then
							Dim RootResXReader As System.Resources.IResourceReader = CType(oHost.GetService(GetType(System.ComponentModel.Design.IResourceService)), System.ComponentModel.Design.IResourceService).GetResourceReader(System.Globalization.CultureInfo.InvariantCulture)
							ScanInfo.ResSet = New System.Resources.ResourceSet(RootResXReader)
						End If
					End If
				End If
			Catch nrex As NullReferenceException
				Log("NullReferenceException reading Localizable or Language property")
			Catch ex As Exception
				ShowErrorAndCleanUp(ex, "Error reading Localizable or Language property", True)
			End Try

			ScanInfoInternalName = foc.InternalName

			oOutputPane.OutputString(MLString.ml_string(246, "Scan controls in ") & ScanInfoInternalName & vbCrLf)

			Dim BaseNode As clsControlsNode

			' With ScanResourceNames, a detached node named by the relative path is used, so the
			' component node already in the tree is left unchanged.
			If ScanResourceNames Then
				' For tabscan, we just want to update the FullName property, no other information
				BaseNode = New clsControlsNode(enumNodeType.ntComponent, MLProject, foc.MainFile.RelativePath, ScanInfoInternalName, foc.MainFile)
			Else
				' Otherwise the tree's component node for this internal name is found or created
				' empty through the factory, then reset with the base class image, collapsed state
				' and ProgID.
				BaseNode = FindOrCreateEmptyComponentNode(MLProject.RootNodeControls.Nodes, ScanInfoInternalName, foc.MainFile, _
														  Function() New clsControlsNode(enumNodeType.ntComponent, MLProject, ScanInfoInternalName, ScanInfoInternalName, foc.MainFile))
				SetComponentNodeImageControls(BaseNode, foc.BaseClassName)
				BaseNode.Collapse()

				BaseNode.SimpleName = ScanInfoInternalName
				BaseNode.ArrayIndexOrCount = -1
				BaseNode.ProgID = foc.BaseClassName
			End If

			Dim PropertyList As New List(Of Object)
			Dim i As Integer
			Dim Loops As Integer = oHost.Container.Components.Count
			Dim LoopsComplete As Integer = 0

			' Objects that are neither IComponent nor Prodige.Drawing.Element are skipped; a
			' component without a site keeps the name "Unknown".
			For i = 0 To Loops - 1
				CompObject = oHost.Container.Components(i)
				If CompObject Is Nothing Then
					Log("oHost.Container.Components({0}) Is Nothing", i)
				Else
					Dim typeStr As String = CompObject.GetType().ToString()

					If TypeOf CompObject Is System.ComponentModel.IComponent OrElse _
					   TypeOf CompObject Is Prodige.Drawing.Element Then
						CompSimpleName = MLString.ml_string(834, "Unknown")
						If TypeOf CompObject Is System.ComponentModel.IComponent Then
							Dim Comp As System.ComponentModel.IComponent = CType(CompObject, System.ComponentModel.IComponent)
							If Comp Is Nothing Then
								Log("(IComponent)CompObject Is Nothing")
							ElseIf Comp.Site Is Nothing Then
								Log("((IComponent)CompObject).Site Is Nothing")
							Else
								CompSimpleName = Comp.Site.Name
							End If
						ElseIf TypeOf CompObject Is Prodige.Drawing.Element Then
							Dim Elem As Prodige.Drawing.Element = CType(CompObject, Prodige.Drawing.Element)
							If Elem Is Nothing Then
								Log("(Prodige.Drawing.Element)CompObject Is Nothing")
							ElseIf Elem.Site Is Nothing Then
								Log("((Prodige.Drawing.Element)CompObject).Site Is Nothing")
							Else
								CompSimpleName = Elem.Site.Name
							End If
						End If
						If AddInSettings.ShowDetailedProgress Then
							spProgress.Text = String.Format("{0} - {1}", ScanInfoInternalName, CompSimpleName)
						End If

						Dim CompName As String
						' The root component is addressed as "$this" and tagged 'A'; every other
						' component uses its site name and is tagged 'B'. Both values feed the
						' property paths passed to AddPropertyNodes.
						If CompObject Is oHost.RootComponent Then
							' 'Database' property of web controls is "$this"?
							CompName = "$this"
						Else
							CompName = CompSimpleName
						End If
						oOutputPane.OutputString(String.Format("-- {0}{1}", CompSimpleName, vbCrLf))
						Dim IsRootComp As Char
						If CompObject Is oHost.RootComponent Then
							IsRootComp = "A"c
						Else
							IsRootComp = "B"c
						End If
						Dim CompPath As String = CompName & "."

						' Type names beginning with these vendor prefixes, compared
						' case-insensitively, set the project's usage flags.
						If typeStr.StartsWith("Infragistics", True, Nothing) Then
							MLProject.UsesInfragistics = True
						End If
						If typeStr.StartsWith("Telerik", True, Nothing) Then
							MLProject.UsesTelerik = True
						End If

						AddPropertyNodes(PropertyList, CompSimpleName & ".", foc.BaseClassName, BaseNode, _
										 CompObject, foc, CompName & ".", IsRootComp, CompPath, ScanInfo)

					End If
				End If

				' The component loop always maps onto 10 progress steps. For example, with 4
				' components the ratio is 2.5, 5, 7.5 and 10, giving 2, 3, 2 and 3 increments.
				Dim ProgRatio As Double = ((i + 1) * 10) / Loops
				While LoopsComplete < Math.Floor(ProgRatio)
					LoopsComplete += 1
					IncrementProgressBar()
				End While

			Next

			PropertyList.Clear()
			PropertyList = Nothing

			Try
				RemoveDuplicateProperties(BaseNode)
			Catch ex As Exception
				ShowErrorAndCleanUp(ex, "Error removing duplicate properties", True)
			End Try

			' This tops the bar up to 10 steps; with zero components the loop never runs, so all
			' 10 steps happen here.
			While LoopsComplete < 10
				LoopsComplete += 1
				IncrementProgressBar()
			End While

			Try
				' Remove any other duplicate properties (the list is cumulative
				' so get repeated values of properties in base classes.)
				RemoveDuplicateProperties(BaseNode)
			Catch ex As Exception
				ShowErrorAndCleanUp(ex, "Error removing duplicate extender properties", True)
			End Try

			tgvControls.ShowHiddenNodes = AddInSettings.ShowHiddenProperties

			MarkRequiredResourcesLocal(MLProject, foc, False)

		Catch ex As Exception
			ShowErrorAndCleanUp(ex, "Unhandled error", True)
		Finally
			' The resource set opened for a localizable web page is disposed here, whether the
			' scan succeeded or failed.
			If ScanInfo.ResSet IsNot Nothing Then
				ScanInfo.ResSet.Dispose()
			End If
		End Try

	End Sub


#End Region


End Class
