' Builds the tree of translatable entries for a form or control and supplies a few tool window
' helpers. AddPropertyNodes reads each property of an object through TypeDescriptor and adds a
' node under ParentNode for every localizable, browsable string and for every element of a string
' array. It then recurses into collection items and child objects that count as content, so nested
' designer objects get nodes too. One AlreadyHandledObjects list is shared by all recursion levels
' and stops cycles. The rest of the file finds or creates a named Output window pane, and handles
' the context menu commands that remove a language from one or all active projects or add a
' language to the clicked project.
#Region "Imports"
Imports EnvDTE
#End Region

Partial Public Class ctlToolWindow
    Inherits UserControl

    ''' <summary>
    ''' Returns the collection of string properties for a component: Used by AddControlsNodeForComponent and AddControlsNode
    ''' </summary>
    ''' <param name="AlreadyHandledObjects">Infinite recursion will be avoided by passing a list of already handled objects and a check if they are already there. Call AddPropertyNodes initially with new List&lt;Object&gt;, then don&apos;t change</param>
    ''' <param name="ControlNameDot">Name of the open or static object, e.g. sfpControl0.</param>
    ''' <param name="ControlTypeName">Type name of the enclosing control. e.g Infragistics.Win.UltraWinTabControl.UltraTabPageControl</param>
    ''' <param name="ParentNode">Parent control node.</param>
    ''' <param name="Ctrl">Actual control to scan.</param>
    ''' <param name="foc">Form or control to scan.</param>
    ''' <param name="ShortNameDot">Short name of the object (DisplayName), e.g. Button1.Tooltip</param>
    ''' <param name="SortkeyPrefix">For node sorting</param>
    ''' <remarks></remarks>
    Private Sub AddPropertyNodes(ByVal AlreadyHandledObjects As List(Of Object), _
                                 ByVal ControlNameDot As String, _
                                 ByVal ControlTypeName As String, _
                                 ByVal ParentNode As clsControlsNode, _
                                 ByVal Ctrl As Object, _
                                 ByVal foc As clsFormOrControl, _
                                 ByVal ShortNameDot As String, _
                                 ByVal SortKeyPrefix As Char, _
                                 ByVal CompilerNameDot As String, _
                                 ByVal Info As typeControlsScanInfo)

        ' prj, IetfTag and the status flags below are declared once for the whole call and are
        ' reused by every property in the loop.
        Dim prj As clsProject = foc.MLProject
        Dim sVal As String
        Dim sArr() As String
        Dim ValueMayDiffer As Boolean
        Dim StringId As Integer
        Dim IsHidden As Boolean = False
        Dim Selected As Boolean = False
        Dim Exists As Boolean = False
        Dim CollectionIndex As String
        ' InternalName of the form or control is passed to every string-id lookup and to every new
        ' node as the language tag key.
        Dim IetfTag = foc.InternalName

        Log("AddPropertyNodes() for " & ControlNameDot)

        ' The list is shared by the caller and by every recursive call, and Contains compares with
        ' Equals. An object that can be reached along two paths, or a child that points back to
        ' its parent, is therefore scanned only once.
        If AlreadyHandledObjects.Contains(Ctrl) Then
            Log("Already handled!")
            Exit Sub
        End If

        ' The object is registered before its properties are read, so a recursive call reached
        ' from one of its own properties stops here instead of looping.
        AlreadyHandledObjects.Add(Ctrl)

        ' For a sited component, TypeDescriptor also returns properties supplied by extender
        ' providers. These are recognised below by their ExtenderProvidedPropertyAttribute.
        For Each pdController As ComponentModel.PropertyDescriptor In ComponentModel.TypeDescriptor.GetProperties(Ctrl)

            Dim pt As Type = pdController.PropertyType
            Dim fullPropertyName As String = pdController.Name
            Dim PropertyName = pdController.DisplayName
            ' ControlNameDot already ends in a dot because recursive calls append one. For
            ' example, "Form1.Button1." plus DisplayName "Text" gives "Form1.Button1.Text". The
            ' full name uses DisplayName, while the short and compiler names use the real property
            ' Name.
            Dim FullNameDot = ControlNameDot & PropertyName
            Dim ShortNameDotActual = ShortNameDot & fullPropertyName
            Dim CompilerNameDotActual = CompilerNameDot & fullPropertyName
            Dim isExtended As Boolean = False
            Dim snExtender As String = Nothing
            ' A descriptor without a type cannot be classified, so it is logged and skipped.
            If pt Is Nothing Then
                Log("PropertyType of {0} is null reference", FullNameDot)
                Continue For
            End If

            Dim isString = pt Is GetType(String)
            Dim isArrayOfString = pt Is GetType(String())
            If isString OrElse isArrayOfString Then
                ' Only strings marked both Localizable and Browsable are offered for translation.
                ' All other strings are skipped before any lookup is done.
                If Not (pdController.IsLocalizable AndAlso pdController.IsBrowsable) Then
                    Continue For
                End If

                If isString Then
                    Log(PropertyName)
                    ' In resource-name scan mode, the stored original-language text is looked up
                    ' by string id and compared with the live property value. A differing
                    ' non-empty value is taken as the resource name and written back to
                    ' ProjectInfo for this property.
                    If Info.ScanResourceNames Then
                        Dim CtrlProp = GetStringIDForProperty(prj, IetfTag, FullNameDot, Selected, IsHidden, Exists, StringId)
                        sVal = GetLangTextForCtrl(prj.TranslationStore, StringId, prj.OriginalIetfTag)
                        Dim ResName As String = CStr(pdController.GetValue(Ctrl))
                        If ResName IsNot Nothing AndAlso ResName.Length > 0 Then
                            If ResName <> sVal Then
                                ShortNameDotActual = ResName
                                prj.ProjectInfo.SetResourceName(CtrlProp, ShortNameDotActual)
                            End If
                        End If
                        ValueMayDiffer = False
                    Else
                        ' Without resource-name scanning, the text comes from the supplied
                        ' resource set, keyed by short name, or else from the live property. A
                        ' read failure puts a localized "Error" text on the node and marks it as
                        ' possibly wrong.
                        Try
                            If Info.ResSet IsNot Nothing Then
                                sVal = GetStringFromResourceSet(Info.ResSet, ShortNameDotActual)
                            Else
                                sVal = CStr(pdController.GetValue(Ctrl))
                            End If
                            ValueMayDiffer = False
                        Catch ex As Exception
                            sVal = ml_string(247, "Error")
                            ValueMayDiffer = True
                        End Try
                        ' This lookup only checks for an existing string id for the full name;
                        ' creating one happens further down.
                        StringId = GetStringIDForProperty(prj, IetfTag, FullNameDot, Selected, IsHidden, Exists)
                    End If
                    ' A node is made only when a string id already exists or there is text to
                    ' show. A value of -1 means no id is stored.
                    If StringId <> -1 OrElse Not String.IsNullOrEmpty(sVal) Then

                        ' The node type given here is provisional; it is replaced below once
                        ' Selected and isExtended are known.
                        Dim SimpleProp As New clsControlsNode(enumNodeType.ntSimpleProperty, _
                                                              foc.MLProject, FullNameDot, IetfTag, foc.MainFile)
                        ParentNode.Nodes.Add(SimpleProp)
                        ' The "A" after the prefix groups simple properties by their full name
                        ' within the same prefix.
                        SimpleProp.SortKey = SortKeyPrefix & "A" & FullNameDot
                        SimpleProp.IsHidden = IsHidden
                        SimpleProp.FullName = FullNameDot
                        SimpleProp.SimpleName = PropertyName
                        ' -1 marks a plain property rather than an array element.
                        SimpleProp.ArrayIndexOrCount = -1
                        SimpleProp.ResourceName = ShortNameDotActual
                        SimpleProp.CompilerName = CompilerNameDotActual
                        SimpleProp.ProgID = ControlTypeName

                        ' determine if this is a property which is provided by another object
                        For Each Attr As System.Attribute In pdController.Attributes
                            ' For a property supplied by an extender, the provider's site name
                            ' becomes the receiver of a setter call. For example, provider site
                            ' "ToolTip1", property "ToolTip" and ShortNameDot "Button1." give
                            ' "ToolTip1.SetToolTip(Button1,?)". The trailing dot is removed to get
                            ' the control name.
                            If Attr.GetType Is GetType(ComponentModel.ExtenderProvidedPropertyAttribute) Then
                                snExtender = CType(CObj(CType(Attr, ComponentModel.ExtenderProvidedPropertyAttribute).Provider).Site, ComponentModel.ISite).Name
                                isExtended = True
                                Dim coNme = ShortNameDot.Substring(0, ShortNameDot.Length - 1)
                                SimpleProp.CompilerName = snExtender & ".Set" & fullPropertyName & "(" & coNme & ",?)"
                                Exit For
                            End If
                        Next Attr

                        SimpleProp.OriginalText = sVal
                        ' When the value could not be read, the node is always disabled and its
                        ' StringId property is left unassigned.
                        If ValueMayDiffer Then
                            Selected = False
                        Else
                            ' A new string id is created only when none exists yet, the project
                            ' has an original language and the text is not empty. Every created id
                            ' makes MarkDirtyLanguages flag the project's languages for this form.
                            If Not Exists AndAlso prj.OriginalLanguageDefined AndAlso Not String.IsNullOrEmpty(sVal) Then
                                StringId = GetOrCreateStringIdForProperty(prj, IetfTag, FullNameDot, ShortNameDotActual, sVal)
                                MarkDirtyLanguages(prj, foc, StringId)
                                ' ****************************************************************************************
                                ' *** Force rescan of resource names for syntactically invalid translation updates  ***
                                If ControlTypeName.StartsWith("Infragistics.", True, Nothing) OrElse _
                                   ControlTypeName.StartsWith("Telerik.", True, Nothing) Then
                                    ' For these two vendor prefixes, compared without regard to
                                    ' case, resource names on the form are scanned again on the
                                    ' next pass.
                                    foc.RescanResourceNames = True
                                End If
                                ' ****************************************************************************************
                                Selected = True
                            End If
                            ' Non-failed nodes always carry the id, whether it was found or just
                            ' created.
                            SimpleProp.StringId = StringId
                        End If
                        ' Selected picks the enabled node type. Otherwise the disabled variant of the
                        ' same kind is used.
                        If isExtended Then
                            ' Extender-provided properties get their own pair of enabled and
                            ' disabled node types; all other strings use the simple pair.
                            If Selected Then
                                SimpleProp.NodeType = enumNodeType.ntExtendedProperty
                            Else
                                SimpleProp.NodeType = enumNodeType.ntExtendedPropertyDisabled
                            End If
                        Else
                            If Selected Then
                                SimpleProp.NodeType = enumNodeType.ntSimpleProperty
                            Else
                                SimpleProp.NodeType = enumNodeType.ntSimplePropertyDisabled
                            End If
                        End If
                    End If
                ElseIf isArrayOfString Then
                    ' Any exception while reading or walking the array is swallowed. Elements that
                    ' were added before the failure stay in the tree.
                    Try
                        sArr = CType(pdController.GetValue(Ctrl), String())
                        If Not sArr Is Nothing Then
                            Dim count = sArr.Length
                            If count > 0 Then
                                For i = 0 To count - 1
                                    ' Each element gets its own name, made of the property name
                                    ' and the index between Info's brackets. With "(" and ")",
                                    ' index 2 of Items gives "Items(2)".
                                    Dim ArrayProp = fullPropertyName & Info.LeftBracket & CStr(i) & Info.RightBracket
                                    FullNameDot = ControlNameDot & ArrayProp
                                    ShortNameDotActual = ShortNameDot & ArrayProp
                                    CompilerNameDotActual = CompilerNameDot & ArrayProp
                                    If Info.ScanResourceNames Then
                                        Dim CtrlProp = GetStringIDForProperty(prj, IetfTag, FullNameDot, Selected, IsHidden, Exists, StringId)
                                        sVal = GetLangTextForCtrl(prj.TranslationStore, StringId, prj.OriginalIetfTag)
                                        ' In scan mode, the array element's current value plays
                                        ' the role of the resource name, in the same way as for
                                        ' plain strings.
                                        Dim ResName As String = sArr(i)
                                        If ResName IsNot Nothing AndAlso ResName.Length > 0 Then
                                            If ResName <> sVal Then
                                                ShortNameDotActual = ResName
                                                prj.ProjectInfo.SetResourceName(CtrlProp, ShortNameDotActual)
                                            End If
                                        End If
                                    Else
                                        sVal = sArr(i)
                                        StringId = GetStringIDForProperty(prj, IetfTag, FullNameDot, Selected, IsHidden, Exists)
                                    End If
                                    Dim ArrayElementProp As New clsControlsNode(enumNodeType.ntStringArrayElement, _
                                                                                foc.MLProject, FullNameDot, IetfTag, foc.MainFile)
                                    ParentNode.Nodes.Add(ArrayElementProp)
                                    ' The index is padded to four digits so that sort keys order
                                    ' numerically up to 9999. For example, "Items(0002)" sorts
                                    ' before "Items(0010)". Unlike simple properties, this key has
                                    ' no "A" after the prefix.
                                    CollectionIndex = String.Format("{0}({1:0000})", fullPropertyName, i)
                                    ArrayElementProp.SortKey = SortKeyPrefix + CollectionIndex
                                    ArrayElementProp.IsHidden = IsHidden
                                    ArrayElementProp.FullName = FullNameDot
                                    ArrayElementProp.SimpleName = fullPropertyName
                                    ArrayElementProp.ArrayIndexOrCount = i
                                    ArrayElementProp.ResourceName = ShortNameDotActual
                                    ArrayElementProp.CompilerName = CompilerNameDotActual
                                    ArrayElementProp.ProgID = ControlTypeName
                                    ArrayElementProp.OriginalText = sVal
                                    ' These are the same rules for creating a new id and marking
                                    ' languages dirty as for plain strings, applied to each
                                    ' element on its own.
                                    If Not Exists AndAlso prj.OriginalLanguageDefined AndAlso Not String.IsNullOrEmpty(sVal) Then
                                        StringId = GetOrCreateStringIdForProperty(prj, IetfTag, FullNameDot, ShortNameDotActual, sVal)
                                        MarkDirtyLanguages(prj, foc, StringId)
                                        Selected = True
                                    End If
                                    ArrayElementProp.StringId = StringId
                                    If Selected Then
                                        ArrayElementProp.NodeType = enumNodeType.ntStringArrayElement
                                    Else
                                        ArrayElementProp.NodeType = enumNodeType.ntStringArrayElementDisabled
                                    End If
                                Next i
                            End If
                        End If
                    Catch ex As Exception
                        'ignore exception
                    End Try
                End If

            Else ' if pt is String OrElse pt is String()
                ' For non-string properties, docCollection decides whether the scan descends into
                ' the value, either as a collection or as a child object.
                Dim docCollection As Boolean = False

                ' This tests only the non-generic ICollection. A property typed only as a generic
                ' collection is not treated as a collection here.
                Dim IsCollection As Boolean = GetType(ICollection).IsAssignableFrom(pt)
                ' Design-time-only properties have no runtime value to translate, so they are
                ' never descended into.
                If Not pdController.DesignTimeOnly Then
                    ' With Select Case True, the first matching case wins. A browsable
                    ' Content-serialized property is taken by the first case even when it is a
                    ' Telerik or Infragistics type.
                    Select Case True
                        Case pdController.SerializationVisibility = ComponentModel.DesignerSerializationVisibility.Content AndAlso pdController.IsBrowsable
                            docCollection = True
                        ' For Telerik types, only browsable collection properties are followed.
                        Case pt.FullName.StartsWith("Telerik.", True, Nothing)
                            If pdController.IsBrowsable Then
                                If IsCollection Then
                                    docCollection = True
                                End If
                            End If
                        ' Infragistics types are tried in this order: Content serialization plus a
                        ' matching collection type name; then browsable collections or matching
                        ' type names; then a "Data" category; and last an extender-provided
                        ' property.
                        Case RegExInfragistics.IsMatch(pt.FullName)
                            ' Identify Infragistics properties that are translatable.
                            ' Infragistics elements returned in pdController as DesignerSerializationVisibility.Content 
                            ' may need to be modified (see RegExInfragisticsCol).  Otherwise these elements
                            ' will cause compile errors when attempting to translate other Infragistics elements
                            ' defined as DesignerSerializationVisibility.Content beneath them.
                            If pdController.SerializationVisibility = ComponentModel.DesignerSerializationVisibility.Content AndAlso _
                               RegExInfragisticsCol.IsMatch(pt.FullName) Then
                                docCollection = True
                            Else
                                ' I have also tested for the (Collection) term in Infragistics properties, but there's
                                ' no guarantee this term is always there.
                                If pdController.IsBrowsable Then
                                    ' Exit Select skips the category and extender checks once the
                                    ' property is already accepted as a collection.
                                    If IsCollection OrElse RegExInfragisticsCol.IsMatch(pt.FullName) Then
                                        docCollection = True
                                        Exit Select
                                    End If
                                End If
                                ' Infragistics properties should definitely have a Category attribute of "Data"
                                If pdController.IsBrowsable Then
                                    For Each Attr As Attribute In pdController.Attributes
                                        ' The attribute is matched by type name because its type
                                        ' is not referenced here, and Category is read by late
                                        ' binding. The loop stops at the first such attribute,
                                        ' whatever its category is.
                                        If Attr.GetType.FullName = "Infragistics.Shared.LocalizedCategoryAttribute" Then
                                            If CObj(Attr).Category = "Data" Then
                                                docCollection = True
                                            End If
                                            Exit For
                                        End If
                                    Next Attr
                                    ' An extender-provided Infragistics property is followed and
                                    ' remembers its provider's site name. That name is used below
                                    ' to build a getter call as the compiler name.
                                    For Each Attr As Attribute In pdController.Attributes
                                        If Attr.GetType Is GetType(ComponentModel.ExtenderProvidedPropertyAttribute) Then
                                            snExtender = CType(CObj(CType(Attr, ComponentModel.ExtenderProvidedPropertyAttribute).Provider).Site, ComponentModel.ISite).Name
                                            isExtended = True
                                            docCollection = True
                                            Exit For
                                        End If
                                    Next Attr
                                End If
                            End If
                        ' For types matching RegExKliksoftForms, only properties serialized as
                        ' Visible are followed.
                        Case RegExKliksoftForms.IsMatch(pt.FullName)
                            If pdController.SerializationVisibility = ComponentModel.DesignerSerializationVisibility.Visible Then
                                docCollection = True
                            End If
                    End Select
                End If
                If docCollection Then
                    If IsCollection Then
                        ' A value that is not an ICollection would throw here, but IsCollection
                        ' has already confirmed the property type.
                        Dim arrCollection As ICollection = DirectCast(pdController.GetValue(Ctrl), ICollection)
                        If arrCollection IsNot Nothing Then
                            ' In VB the bound is the upper index, so the array holds Count+1
                            ' slots. The loop reads only the first Count slots, and the extra last
                            ' slot stays Nothing.
                            Dim objCollection(arrCollection.Count) As Object
                            Dim Key As String
                            Try
                                ' A failure in CopyTo or in the loop goes to the outer Catch,
                                ' which writes one line to the output pane and abandons the rest
                                ' of this collection.
                                arrCollection.CopyTo(objCollection, 0)
                                For idx As Integer = 0 To arrCollection.Count - 1
                                    ' These index-based names are the default. They are replaced
                                    ' further down by a quoted key or a site name when one is
                                    ' available.
                                    Dim ArrayProp = fullPropertyName & Info.LeftBracket & CStr(idx) & Info.RightBracket
                                    Dim ArrayFullNameDot = FullNameDot & Info.LeftBracket & CStr(idx) & Info.RightBracket
                                    Dim obj = objCollection(idx)
                                    If obj Is Nothing Then
                                        Log("{0} is a null reference", ArrayFullNameDot)
                                        Continue For
                                    End If
                                    Dim objtype As Type = obj.GetType()
                                    If objtype Is Nothing Then
                                        Log("Type of {0} is a null reference", ArrayFullNameDot)
                                        Continue For
                                    End If
                                    ' Value types, abstract types and attributes inside a
                                    ' collection are never treated as translatable objects.
                                    If objtype.IsValueType OrElse objtype.IsAbstract OrElse GetType(Attribute).IsAssignableFrom(objtype) Then
                                        Continue For
                                    End If
                                    ' String items take their resource name from the property
                                    ' name, with the index added from the second item on. With
                                    ' ShortNameDot "List1.", item 0 gives "List1.Items" and item 3
                                    ' gives "List1.Items3".
                                    If objtype Is GetType(String) Then
                                        sVal = CStr(obj)
                                        If idx = 0 Then
                                            ShortNameDotActual = ShortNameDot & fullPropertyName
                                        Else
                                            ShortNameDotActual = ShortNameDot & fullPropertyName & CStr(idx)
                                        End If
                                        CompilerNameDotActual = CompilerNameDot & ArrayProp
                                        ' The lookup uses the indexed full name, so each item has
                                        ' its own id.
                                        StringId = GetStringIDForProperty(prj, IetfTag, ArrayFullNameDot, Selected, IsHidden, Exists)
                                        If StringId <> -1 OrElse Not String.IsNullOrEmpty(sVal) Then

                                            Dim ArrStr As New clsControlsNode(enumNodeType.ntStringArrayElement, _
                                                                              foc.MLProject, ArrayFullNameDot, IetfTag, foc.MainFile)
                                            ParentNode.Nodes.Add(ArrStr)
                                            ArrStr.SortKey = SortKeyPrefix & "A" & ArrayFullNameDot
                                            ArrStr.IsHidden = IsHidden
                                            ArrStr.FullName = ArrayFullNameDot
                                            ArrStr.SimpleName = fullPropertyName
                                            ArrStr.ArrayIndexOrCount = idx
                                            ArrStr.ResourceName = ShortNameDotActual
                                            ArrStr.CompilerName = CompilerNameDotActual
                                            ArrStr.ProgID = ControlTypeName
                                            ArrStr.OriginalText = sVal
                                            If Not Exists AndAlso prj.OriginalLanguageDefined AndAlso Not String.IsNullOrEmpty(sVal) Then
                                                StringId = GetOrCreateStringIdForProperty(prj, IetfTag, ArrayFullNameDot, ShortNameDotActual, sVal)
                                                MarkDirtyLanguages(prj, foc, StringId)
                                                Selected = True
                                            End If
                                            ArrStr.StringId = StringId
                                            If Selected Then
                                                ArrStr.NodeType = enumNodeType.ntStringArrayElement
                                            Else
                                                ArrStr.NodeType = enumNodeType.ntStringArrayElementDisabled
                                            End If
                                        End If
                                    Else ' if objType Is GetType(String)
                                        ' Non-string items are recursed into as objects, using the
                                        ' item's runtime type name as the ProgID of their nodes.
                                        Dim tName As String = objtype.FullName()
                                        'objCollection(idx).ToString() Does *NOT* work to return the key outside a Collection Editor. It instead returns the Type name of the control!
                                        Dim NodeCtrl As ComponentModel.IComponent
                                        Dim NoNodeCtrl As Boolean = False
                                        Dim sShortName As String = Nothing
                                        Try
                                            ' If the item has a string property named "key",
                                            ' matched without regard to case, and the collection's
                                            ' late-bound Item(Key) returns this same object, the
                                            ' item is named by its quoted key instead of its
                                            ' index. For example, key "Tab1" gives Tabs("Tab1")
                                            ' when the brackets are parentheses. Any failure here,
                                            ' such as a collection without Item, keeps the index
                                            ' naming.
                                            Dim pdCollection As ComponentModel.PropertyDescriptor = ComponentModel.TypeDescriptor.GetProperties(obj).Find("key", True)
                                            If pdCollection IsNot Nothing AndAlso pdCollection.PropertyType Is GetType(String) Then
                                                Key = CStr(pdCollection.GetValue(obj))
                                                If CObj(arrCollection).Item(Key) Is obj Then
                                                    ArrayProp = fullPropertyName & Info.LeftBracket & """" & Key & """" & Info.RightBracket
                                                    ArrayFullNameDot = FullNameDot & Info.LeftBracket & """" & Key & """" & Info.RightBracket
                                                End If
                                            End If
                                        Catch ex As Exception
                                        End Try

                                        ' A sited component is named by its site name alone, so
                                        ' names in its subtree start fresh from that component. An
                                        ' unsited component is skipped entirely. Objects that are
                                        ' not components extend the parent's short and compiler
                                        ' names.
                                        If TypeOf (obj) Is ComponentModel.IComponent Then
                                            NodeCtrl = DirectCast(obj, ComponentModel.IComponent)
                                            If NodeCtrl.Site Is Nothing Then
                                                NoNodeCtrl = True
                                            Else
                                                sShortName = NodeCtrl.Site.Name
                                                CompilerNameDotActual = sShortName
                                                ArrayFullNameDot = sShortName
                                                ArrayProp = sShortName
                                            End If
                                        Else
                                            sShortName = ShortNameDot & ArrayProp
                                            CompilerNameDotActual = CompilerNameDot & ArrayProp
                                        End If
                                        If Not NoNodeCtrl Then
                                            ' For Infragistics item types, the compiler expression
                                            ' is wrapped in a cast. The language comes from the
                                            ' main file's extension, matched exactly as written,
                                            ' and otherwise from the project. With expression
                                            ' "g.Bands(0)" and type "Ns.Band", VB gives
                                            ' "CType(g.Bands(0),Ns.Band)" and C# or C++ give
                                            ' "((Ns.Band)g.Bands(0))".
                                            If tName.StartsWith("Infragistics", True, Nothing) Then
                                                Dim progLang As enumProgrammingLanguage = foc.MLProject.ProgrammingLanguage
                                                Select Case foc.MainFile.DotExtension
                                                    Case ".vb"
                                                        progLang = enumProgrammingLanguage.clVisualBasic
                                                    Case ".cs"
                                                        progLang = enumProgrammingLanguage.clCSharp
                                                    Case ".cpp", ".c", ".hpp", ".h"
                                                        progLang = enumProgrammingLanguage.clCpp
                                                End Select
                                                Select Case progLang
                                                    Case enumProgrammingLanguage.clVisualBasic
                                                        CompilerNameDotActual = "CType(" & CompilerNameDotActual & "," & tName & ")"
                                                    Case enumProgrammingLanguage.clCSharp
                                                        CompilerNameDotActual = "((" & tName & ")" & CompilerNameDotActual & ")"
                                                    Case enumProgrammingLanguage.clCpp
                                                        CompilerNameDotActual = "((" & tName & ")" & CompilerNameDotActual & ")"
                                                End Select
                                            End If
                                            Try
                                                ' Each name passed down ends in a dot so the child's
                                                ' property names can be appended directly. A failure
                                                ' inside one item is logged and does not stop the
                                                ' remaining items.
                                                AddPropertyNodes(AlreadyHandledObjects, ArrayFullNameDot & ".", tName, ParentNode, obj, foc, sShortName & ".", SortKeyPrefix, CompilerNameDotActual & ".", Info)
                                            Catch ex As Exception
                                                oOutputPane.OutputString("Error reading collection in AddPropertyNodes(): " & FullNameDot & vbCrLf)
                                            End Try
                                        End If
                                    End If ' if objType Is GetType(String)
                                Next idx
                            Catch ex As Exception
                                oOutputPane.OutputString("Error reading collection: " & FullNameDot & vbCrLf)
                            End Try
                        End If 'If arrCollection IsNot Nothing
                    Else ' docCollection And not IsCollection
                        ' A single child object is followed unless its declared type is a value
                        ' type, Type or an attribute.
                        If Not pt.IsValueType AndAlso Not pt Is GetType(Type) AndAlso Not GetType(Attribute).IsAssignableFrom(pt) Then
                            Dim ChildObjectHooked As Object
                            Try
                                ' A getter that throws is treated like a null value: it is logged
                                ' and not descended into.
                                ChildObjectHooked = pdController.GetValue(Ctrl)
                            Catch ex As Exception
                                ChildObjectHooked = Nothing
                            End Try
                            If ChildObjectHooked Is Nothing Then
                                Log("{0} is a null reference", FullNameDot)
                            Else
                                Dim ot As Type = ChildObjectHooked.GetType()
                                If ot Is Nothing Then
                                    Log("Type of {0} is a null reference", FullNameDot)
                                Else
                                    Dim tn As String = ot.FullName
                                    ' For extender-provided children, the compiler name becomes a
                                    ' getter call on the provider. For example, "Provider1" with
                                    ' property "Appearance" and ShortNameDot "Button1." gives
                                    ' "Provider1.GetAppearance(Button1)".
                                    If isExtended Then
                                        Dim coNme = ShortNameDot.Substring(0, ShortNameDot.Length - 1)
                                        CompilerNameDotActual = snExtender & ".Get" & fullPropertyName & "(" & coNme & ")"
                                    End If
                                    Try
                                        ' The recursive call passes the same shared
                                        ' AlreadyHandledObjects list, so cycles through child
                                        ' objects are also cut.
                                        AddPropertyNodes(AlreadyHandledObjects, FullNameDot & ".", tn, ParentNode, ChildObjectHooked, foc, ShortNameDotActual & ".", SortKeyPrefix, CompilerNameDotActual & ".", Info)
                                    Catch ex As Exception
                                        oOutputPane.OutputString("Error reading child objects in AddPropertyNodes(): " & FullNameDot & vbCrLf)
                                    End Try
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next pdController

    End Sub

    ''' <summary>
    ''' Returns the named pane of the window obtained from the DTE by this identifier and cast to
    ''' OutputWindow, optionally making that window visible first.
    ''' </summary>
    Public Function GetOutputWindoWPane(ByVal Name As String, Optional ByVal show As Boolean = True) As OutputWindowPane
        Dim win As Window
        Dim ow As OutputWindow
        Dim owpane As OutputWindowPane

        win = oDte.Windows.Item("{34E76E81-EE4A-11D0-AE2E-00A0C90FFFC3}")
        If show Then
            win.Visible = True
        End If
        ow = DirectCast(win.Object, OutputWindow)
        ' Item throws when no pane with this name exists, and the Catch then creates it. Repeated
        ' calls therefore return the same pane instead of adding duplicates.
        Try
            owpane = ow.OutputWindowPanes.Item(Name)
        Catch ex As Exception
            owpane = ow.OutputWindowPanes.Add(Name)
        End Try
        ' Activating the pane makes it the one shown in the window before it is returned.
        owpane.Activate()
        GetOutputWindoWPane = owpane
    End Function

    Private Sub ResizeOrLayout()

    End Sub

    ''' <summary>
    ''' Every resize of the tool window is routed through ResizeOrLayout.
    ''' </summary>
    Private Sub ctlToolWindow_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        ResizeOrLayout()
    End Sub

    ''' <summary>
    ''' Removes the language that was right-clicked, from the current project or from all active
    ''' projects, after the user confirms in a dialog.
    ''' </summary>
    Private Sub cmiRemoveLanguage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmiRemoveLanguage.Click

        Try
            Dim r As DialogResult = DialogResult.No
            ' The dialog is disposed in Finally, so it is released even if RemoveLanguage throws.
            Dim f As frmRemoveLanguage = Nothing
            Dim doAllProjects As Boolean = True
            ' No original language may be removed - translators may have worked creating targets from orig
            Dim p As clsProject = PseudoCurrentProject()
            Try
                f = New frmRemoveLanguage
                ' doAllProjects starts as True, and its value after this call decides whether
                ' every active project or only the current one is processed.
                r = f.RemoveLanguage(MouseClickLang.CultureInfo.DisplayName, ActiveProjects, p, doAllProjects)
            Finally
                f.Dispose()
                f = Nothing
            End Try

            If r = DialogResult.Yes Then
                Dim removeList As New List(Of clsProject)
                If doAllProjects Then
                    removeList.AddRange(ActiveProjects)
                Else
                    removeList.Add(p)
                End If

                ' p is reused as the loop variable, so after the loop it no longer refers to the
                ' project chosen before.
                For Each p In removeList
                    ' A project's original language is never removed, because targets may have
                    ' been created from it. The user is told for each such project, and the loop
                    ' goes on with the rest.
                    If p.IsOriginalLanguage(MouseClickLang) Then
                        Dim message = ml_string(2190, "Not removing original language {0} from project {1}")
                        clsMessage.ShowMessage(String.Format(message, MouseClickLang.CultureInfo.DisplayName, p.ProjectName), MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
                    Else
                        ' The order matters: the language is removed from the translation store
                        ' first, then the project is reinitialised, and only then are its ResX
                        ' files and RC file entries removed.
                        p.Languages.RemoveFromPdb(p.TranslationStore, MouseClickIetfTag)
                        ReinitAfterAddingLanguage(p, True)

                        DeleteResX(p, MouseClickIetfTag)

                        ' remove the language from Rc files
                        If p.RcUtil.RcFiles IsNot Nothing Then
                            p.RcUtil.RemoveLanguageFromRcFiles(MouseClickIetfTag)
                        End If
                    End If
                Next p
            End If

        Catch ex As Exception
            ' Any failure in the whole removal is reported through ShowErrorAndCleanUp instead of
            ' escaping the event handler.
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try


    End Sub

    ''' <summary>
    ''' Adds the right-clicked language to the clicked node's project and can optionally fill it
    ''' with global and machine translations.
    ''' </summary>
    Private Sub cmiLanguageAddToProject_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmiLanguageAddToProject.Click

        Try
            Dim p As clsProject = MouseClickNode.MLProject


            ' Nothing happens when the project already has this language.
            If Not p.Languages.ExistsByIetfTag(MouseClickIetfTag) Then
                Try
                    ' Bulk update is turned on for both stores for the whole operation and always
                    ' turned off again in Finally, even when a step throws.
                    p.TranslationStore.BulkUpdate = True
                    p.ProjectInfo.BulkUpdate = True

                    ' The clicked column is invalidated in all three grids so they redraw with the
                    ' new language.
                    tgvControls.InvalidateColumn(MouseClickColumn)
                    tgvSource.InvalidateColumn(MouseClickColumn)
                    tgvResources.InvalidateColumn(MouseClickColumn)

                    ' The culture object is taken from the active languages list by tag, and that
                    ' same object is added to the project.
                    Dim l As MyCultureInfo = ActiveLanguages.GetByIetfTag(MouseClickIetfTag)

                    p.Languages.AddToPdb(l, p.TranslationStore)

                    ReinitAfterAddingLanguage(p, False)
                    ' The global translation database is searched only when the setting asks for
                    ' it on every scan.
                    If AddInSettings.GlobalDBAlwaysScan Then FindGlobalTranslations(p)

                    If AddInSettings.UseMicrosoftTranslator Then
                        ' Every project language is deselected and only the new one is selected,
                        ' so each translator service works on the added language alone.
                        For Each rl In p.Languages : rl.Selected = False : Next
                        l.Selected = True
                        MicrosoftTranslator(p)
                    End If

                    If AddInSettings.UseGoogleTranslator Then
                        For Each rl In p.Languages : rl.Selected = False : Next
                        l.Selected = True
                        GoogleTranslator(p)
                    End If
                Finally
                    p.TranslationStore.BulkUpdate = False
                    p.ProjectInfo.BulkUpdate = False
                End Try

                ' Dirty resources are stored only after bulk update has been cleared, and only
                ' when no exception occurred before this point.
                StoreDirtyResources(p, True)
            End If

        Catch ex As Exception
            ShowErrorAndCleanUp(ex, "Unhandled error", True)
        End Try

    End Sub

End Class
