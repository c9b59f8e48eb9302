Option Explicit On

Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Runtime.InteropServices

Friend Module modComponentModel


    ''' <summary>
    ''' Get a clsDesignerWindowInfo object for a specified member of a ProjectItems collection
    ''' </summary>
    ''' <param name="Pit"></param>
    ''' <param name="CloseAndReopen"></param>
    ''' <returns></returns>
    ''' <remarks>Do we need this? This can be created Implicitly from an envDTE.ProjectItem</remarks>
    Friend Function GetDesignerWindowInfo(Pit As EnvDTE.ProjectItem, CloseAndReopen As Boolean) As clsDesignerWindowInfo

        ' The ByRef results of GetDesignerWindow are written back into DWI's members, so the
        ' returned object holds exactly what that call set.
        Dim DWI As New clsDesignerWindowInfo With {.Pit = Pit}

        modComponentModel.GetDesignerWindow(Pit, CloseAndReopen, DWI.IDH, DWI.Doc, DWI.Wnd, DWI.HasDesigner, DWI.WasOpen, DWI.ResxWasOpen)

        Return DWI

    End Function

    ''' <summary>
    ''' Open a designer window for a specified member of a ProjectItems collection
    ''' </summary>
    ''' <param name="Pit">Member of ProjectItems collection</param>
    ''' <param name="CloseAndReopen">If True, this Pit is currently open - it WILL be closed and reopened
    ''' </param>
    ''' <param name="IDH">Will be Nothing if designer cannot be opened</param>
    ''' <param name="Doc">Not valid if object couldn't be opened</param>
    ''' <param name="Wnd">Not valid if object couldn't be opened</param>
    ''' <param name="HasDesigner">True=designer can be opened, False not</param>
    ''' <param name="WasOpen"></param>
    ''' <param name="ResxWasOpen">True if the corresponding .resx file was open when designer is being opened</param>
    ''' <remarks>Added CloseAndReopen as an experiment. CloseAndReopen tels us whether the window was already open,
    ''' but if it was already open, when the designer window is closed by this routine we appear to lose the
    ''' properties pane for the window. Additionally the main Ctrl property isn't restored</remarks>
    Friend Sub GetDesignerWindow(Pit As EnvDTE.ProjectItem,
                                 CloseAndReopen As Boolean, ByRef IDH As IDesignerHost,
                                 ByRef Doc As EnvDTE.Document,
                                 ByRef Wnd As EnvDTE.Window,
                                 ByRef HasDesigner As Boolean,
                                 ByRef WasOpen As Boolean,
                                 ByRef ResxWasOpen As Boolean)

        ' Every output is reset first. Each early exit (a .resx item, an unhandled kind, a failed
        ' open or a missing designer host) therefore returns HasDesigner False with IDH, Doc and
        ' Wnd Nothing.
        HasDesigner = False
        WasOpen = False
        ResxWasOpen = False
        IDH = Nothing
        Wnd = Nothing
        Doc = Nothing

        If Pit.Name.EndsWith(".resx", True, Nothing) Then
            'It is pointless to try to open a designer for a .resx file
            'Actually this happens (see below) for VB projects. But here it 
            'leads to problems when we close the Wnd. However it's 
            ' possible that CloseAndReopen will be valid, which implies that we should do something...
            Exit Sub
        End If

        Dim SubType As String

        If InWebProject(Pit) Then
            Dim strExtension As String

            strExtension = DotExtension(Pit)
            If strExtension = ".aspx" OrElse strExtension = ".ascx" OrElse strExtension = ".master" Then
                'Do a special case treatment for web projects. In the past, this appeared to succeed for .resx files 
                'but resulted in a crash with ASP.net pages
                'Open the page in design view and get the designer host from the design tab
                Dim strResxFile As String

                strResxFile = FullPathOfResXFileForProjectItem(Pit, True)
                ' This is captured before any designer is opened, so it reflects whether the .resx
                ' was a running document before this call.
                ResxWasOpen = IsRunningDocument(strResxFile)

                Log("Open designer in web project for {0}", Pit.Name)
                ' WasOpen must be read before Pit.Open on the next line, because opening the view
                ' makes IsOpen report True.
                WasOpen = Pit.IsOpen(EnvDTE.Constants.vsViewKindDesigner)
                Wnd = Pit.Open(EnvDTE.Constants.vsViewKindDesigner)
                'Actually I think IDH wil be Nothing the first two(?) times the designer is opened on a form
                If TypeOf (Wnd.Object) Is EnvDTE.HTMLWindow Then
                    Dim ct As EnvDTE.HTMLWindow
                    Dim HH As IntPtr
                    ' The same GUID is passed to QueryService as both the service ID and the
                    ' interface ID.
                    Dim locGUID As New Guid("7494682A-37A0-11d2-A273-00C04F8EF4FF")
                    Dim IID As Guid = locGUID
                    Doc = Wnd.Document
                    ct = Wnd.Object
                    ' The Design tab is selected first so that CurrentTabObject is the design
                    ' view, whose service provider is queried next.
                    ct.CurrentTab = EnvDTE.vsHTMLTabs.vsHTMLTabsDesign
                    If CType(ct.CurrentTabObject, Microsoft.VisualStudio.OLE.Interop.IServiceProvider).QueryService(locGUID, IID, HH) = 0 Then
                        If Not HH.Equals(IntPtr.Zero) Then
                            Try
                                Dim O As Object =
                                        Marshal.GetObjectForIUnknown(HH)
                                If TypeOf (O) Is IDesignerHost Then
                                    IDH = O
                                Else
                                    ' If the object is not a designer host itself, its public
                                    ' ComponentContainer property is read by late binding.
                                    ' Anything that is still not an IDesignerHost leaves IDH
                                    ' Nothing.
                                    O = O.GetType.InvokeMember("ComponentContainer",
                                                                Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or
                                                               Reflection.BindingFlags.GetProperty, Nothing, O, Nothing)
                                    If TypeOf (O) Is IDesignerHost Then
                                        IDH = O
                                    End If
                                End If
                            Finally
                                ' The pointer from QueryService carries its own reference, which
                                ' is released here once the runtime wrapper holds one. This also
                                ' runs when GetObjectForIUnknown or InvokeMember throws, and that
                                ' exception still reaches the caller because there is no Catch.
                                Runtime.InteropServices.Marshal.Release(HH)
                            End Try

                            If Not IDH Is Nothing Then
                                HasDesigner = True
                            End If
                        End If
                    End If
                End If
            End If
        ElseIf ProjectKind(Pit) = "{8BC9CEB8-8B4A-11D0-8D11-00A0C91BC942}" Then
            ' Only items that support a file code model are tried. Otherwise every output stays
            ' reset.
            If SupportsFileCodeModel(Pit) Then
                WasOpen = Pit.IsOpen(EnvDTE.Constants.vsViewKindDesigner)
                Log("Open designer in C++ project for {0}", Pit.Name)
                Wnd = Nothing
                Try
                    Wnd = Pit.Open(EnvDTE.Constants.vsViewKindDesigner)
                Catch
                    Wnd = Nothing
                End Try
                If Not Wnd Is Nothing Then
                    Log("Designer window opened")
                    Doc = Wnd.Document
                    IDH = TryCast(Wnd.Object, IDesignerHost)
                    If Not IDH Is Nothing Then
                        Log("IDesignerHost interface OK")
                        HasDesigner = True
                    Else
                        Log("Failed to get IDesignerHost interface")
                    End If
                Else
                    Log("Failed to open designer window")
                End If
            End If
        Else
            Dim Pps As EnvDTE.Properties

            Try
                Pps = Pit.Properties
            Catch ex As Exception
                Pps = Nothing
                Log("Exception {0} fetching properties collection for ProjectItem {1}", ex.GetType.ToString, Pit.Name)
            End Try

            If Not (Pps Is Nothing) Then
                ' A dependent item is replaced by its parent. The resx path, the open checks and
                ' the designer below then all refer to the parent.
                If CBool(Pps.Item("IsDependentFile").Value) Then
                    Pit = ParentOfProjectItem(Pit)
                    Pps = Pit.Properties
                End If

                Dim ResxFile As String

                ResxFile = FullPathOfResXFileForProjectItem(Pit, False)
                ResxWasOpen = IsRunningDocument(ResxFile)

                WasOpen = Pit.IsOpen(EnvDTE.Constants.vsViewKindDesigner)
                SubType = Pps.Item("SubType").Value
                ' An item open only in code view also counts as open. That keeps the cleanup at
                ' the end from closing a document the user had open.
                WasOpen = WasOpen OrElse Pit.IsOpen(EnvDTE.Constants.vsViewKindCode)
                If SubType = "Form" OrElse _
                        SubType = "Component" OrElse _
                        SubType = "UserControl" OrElse _
                        SubType = "Designer" Then
                    ' With CloseAndReopen, an already open designer is saved and closed first, so
                    ' the open below starts a fresh designer.
                    If WasOpen And CloseAndReopen Then
                        Wnd = Pit.Open(EnvDTE.Constants.vsViewKindDesigner)
                        Wnd.Close(EnvDTE.vsSaveChanges.vsSaveChangesYes)
                    End If

                    Log("Open designer for {0}", Pit.Name)
                    Wnd = Nothing
                    Try
                        Wnd = Pit.Open(EnvDTE.Constants.vsViewKindDesigner)
                    Catch
                        Wnd = Nothing
                    End Try
                    If Not Wnd Is Nothing Then
                        Log("Designer window opened")
                        Doc = Wnd.Document
                        IDH = TryCast(Wnd.Object, IDesignerHost)
                        If Not IDH Is Nothing Then
                            Log("IDesignerHost interface OK")
                            HasDesigner = True
                        Else
                            Log("Failed to get IDesignerHost interface")
                        End If
                    Else
                        Log("Failed to open designer window")
                    End If
                End If
            End If
        End If
        ' Designers whose root fails RootIsFormControlWebPage are discarded. The windows are
        ' closed unsaved only if this call opened them, so a designer or code view the user
        ' already had open stays open. All four outputs end up reset.
        If HasDesigner AndAlso Not RootIsFormControlWebPage(IDH) Then
            'Because we are using ProjectItem.Open to open the designer rather than taking the
            'existing designer, we must check here - otherwise problems arise trying to open it.
            If Not WasOpen Then
                Doc.Close(EnvDTE.vsSaveChanges.vsSaveChangesNo)
                Wnd.Close(EnvDTE.vsSaveChanges.vsSaveChangesNo)
            End If
            IDH = Nothing
            Doc = Nothing
            Wnd = Nothing
            HasDesigner = False

        End If

    End Sub

    ''' <summary>
    ''' Find out whether the designer for a specified ProjectItem is open in a specific CultureInfo.
    ''' No check is made that CultureInfo is valid.
    ''' It will return TRUE if the designer is not open.
    ''' </summary>
    ''' <param name="Pit">ProjectItem object</param>
    ''' <param name="IetfTag">Language of interest by standard tag. Alternatively, Nothing or zero length string
    ''' for neutral culture</param>
    ''' <returns>true if it seems to be open in the CultureInfo object indicated by IetfTag, False if root component
    ''' language and IetfTag differ</returns>
    ''' <remarks></remarks>
    Friend Function IsDesignerOpenInLanguage(Pit As EnvDTE.ProjectItem, IetfTag As String) As Boolean

        Dim cki As Globalization.CultureInfo
        Dim IDH As IDesignerHost
        Dim C As Object
        Dim RVal As Boolean

        Try

            ' An exception anywhere leaves RVal at its default of False.
            If Pit.IsOpen(EnvDTE.Constants.vsViewKindDesigner) Then
                IDH = TryCast(Pit.Open(EnvDTE.Constants.vsViewKindDesigner).Object, IDesignerHost)
                If Not IDH Is Nothing Then
                    C = IDH.RootComponent
                    ' If the root has no "Language" property, Item returns Nothing and GetValue
                    ' throws. The Catch then leaves RVal False.
                    cki = TypeDescriptor.GetProperties(C).Item("Language").GetValue(C)
                    ' Nothing or "" asks for the neutral culture, which matches a root language of
                    ' Nothing or the invariant culture. Otherwise the match is on cki.Name,
                    ' case-sensitive. A Nothing cki throws here and gives False.
                    If IetfTag Is Nothing OrElse IetfTag.Length = 0 Then
                        If cki Is Nothing OrElse cki.Equals(System.Globalization.CultureInfo.InvariantCulture) Then
                            RVal = True
                        End If
                    ElseIf cki.Name = IetfTag Then
                        'RootComponent language returns the CultureInfo for the IetfTag specified by
                        'IetfTag (eg fr-FR for French) - not 'French'
                        RVal = True
                    End If
                End If
            Else
                'clsParentWrapper.SetRootLanguage queues a designer open
                'event for a language if the form has never been displayed. It seems
                'likely that the display occurs when the main translator window
                'opens a designer for a form that has a queued operation on a non-open
                'language. For this reason this function must return true so that SetRootLanguage
                'gets called.
                RVal = True
            End If
        Catch ex As Exception
            'chances are this means the designer isn't open
        End Try

        Return RVal


    End Function

End Module
