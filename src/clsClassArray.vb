' Collects the class code elements of a .vb, .cs or .h project item so the form, control or page
' class can be picked from them. The constructor opens the item, or loads it when it sits in a web
' project, then walks its FileCodeModel through namespaces and class members. What it opened stays
' open only while classes were found. Dispose closes or unloads it unless the item was already
' open beforehand.
Imports System.Runtime.InteropServices
Imports EnvDTE

Friend Class clsClassArray
  Inherits ArrayList
  Implements IDisposable

  ''' <summary>
  ''' True when the item already had a code view open, in which case nothing opened here is ever
  ''' closed.
  ''' </summary>
  Dim mWasOpen As Boolean = False
  Dim mWnd As EnvDTE.Window = Nothing
  Dim mWebItem As VsWebSite.VSWebProjectItem = Nothing

  Sub New(ByVal Pit As EnvDTE.ProjectItem)
    If Pit Is Nothing Then Exit Sub

    Dim Ucase As String
    Dim ee As Exception
    Dim ce As CodeElement

    'If this file is code-behind, we may be able to open up a class array
    Ucase = Nothing
    ' If the extension lookup throws, the empty extension skips all loading and leaves the list
    ' empty.
    Try : Ucase = DotExtension(Pit) : Catch ee : Ucase = "" : End Try

    If Ucase = ".vb" OrElse Ucase = ".cs" OrElse _
        Ucase = ".h" Then
      ' Failures while opening or loading are ignored; the code model is still read below and may
      ' simply yield no classes.
      Try
        mWasOpen = Pit.IsOpen(EnvDTE.Constants.vsViewKindCode)
        If InWebProject(Pit) Then
          mWebItem = TryCast(Pit.Object, VsWebSite.VSWebProjectItem)
          If Not mWebItem Is Nothing Then
            mWebItem.Load()
          End If
        Else
          mWnd = Pit.Open(EnvDTE.Constants.vsViewKindCode)
        End If
      Catch
      End Try

      If Not Pit.FileCodeModel Is Nothing AndAlso _
            (TypeOf Pit.FileCodeModel Is EnvDTE.FileCodeModel) Then
        Try
          For Each ce In Pit.FileCodeModel.CodeElements
            AddClassesRecursive(ce)
          Next ce
        Catch ex As Exception
          Log("Exception fetching CodeElements from {0}", Pit.Name)
          Log(ex.GetType.ToString)
          Log(ex.Message)
          Log(ex.StackTrace)
        End Try
      End If

      ' No classes were found, so the window or web item is released right away instead of waiting
      ' for Dispose; any changes are discarded.
      If Count = 0 AndAlso Not mWasOpen Then
        If Not mWnd Is Nothing Then
          mWnd.Close(EnvDTE.vsSaveChanges.vsSaveChangesNo)
          mWnd = Nothing
        End If
        If Not mWebItem Is Nothing Then
          mWebItem.Unload()
          mWebItem = Nothing
        End If
      End If
    End If
  End Sub

  Sub Dispose() Implements IDisposable.Dispose
    If Not mWasOpen Then
      If Not mWnd Is Nothing Then
        mWnd.Close(EnvDTE.vsSaveChanges.vsSaveChangesNo)
        mWnd = Nothing
      End If
      If Not mWebItem Is Nothing Then
        mWebItem.Unload()
        mWebItem = Nothing
      End If
    End If
  End Sub

  ''' <summary>
  ''' Returns the first collected class that modCodeModel classifies as a form, control or page, and
  ''' gives its kind through ComponentType. If none match, it returns Nothing and ComponentType
  ''' stays NoneOfThem.
  ''' </summary>
  Public Function FormControlPageClass(ByRef ComponentType As enumFormOrControl) As EnvDTE.CodeElement
    Dim ce As CodeElement = Nothing
    Dim FormType As enumFormOrControl
    ComponentType = enumFormOrControl.NoneOfThem
    For Each ce In Me
      FormType = modCodeModel.CodeElementFormOrControl(ce)
      If FormType <> enumFormOrControl.NoneOfThem Then
        FormControlPageClass = ce
        ComponentType = FormType
        Exit For
      End If
    Next
  End Function

  Public Function FormControlPageClass() As EnvDTE.CodeElement
    Return FormControlPageClass(enumFormOrControl.NoneOfThem)
  End Function

  ''' <summary>
  ''' Adds classes and recurses into class and namespace members, so nested classes are included,
  ''' each after its outer class. Other element kinds are ignored. An exception on one element is
  ''' reported to the output pane and stops only that element's subtree, since each call has its own
  ''' Try.
  ''' </summary>
  Private Sub AddClassesRecursive(ByVal ce As CodeElement)
    Dim ce2 As CodeElement

    Try  'Early bound version
      Select Case ce.Kind
        Case EnvDTE.vsCMElement.vsCMElementClass
          Add(ce)
          If TypeOf ce Is EnvDTE.CodeClass Then
            Dim Clas = DirectCast(ce, EnvDTE.CodeClass)
            If Not Clas.Members Is Nothing Then
              For Each ce2 In Clas.Members
                AddClassesRecursive(ce2)
              Next
            End If
          ElseIf TypeOf ce Is Microsoft.VisualStudio.VCCodeModel.VCCodeClass Then
            Dim VCClas = DirectCast(ce, Microsoft.VisualStudio.VCCodeModel.VCCodeClass)
            If Not VCClas.Members Is Nothing Then
              For Each ce2 In VCClas.Members
                AddClassesRecursive(ce2)
              Next
            End If
          End If
        Case EnvDTE.vsCMElement.vsCMElementUsingStmt
          If TypeOf ce Is EnvDTE.CodeClass Then
            Add(ce)
            Dim et = DirectCast(ce, EnvDTE.CodeClass)
            If Not et.Members Is Nothing Then
              For Each ce2 In et.Members
                AddClassesRecursive(ce2)
              Next
            End If
          End If
        Case EnvDTE.vsCMElement.vsCMElementNamespace
          If TypeOf ce Is EnvDTE.CodeNamespace Then
            Dim NS = DirectCast(ce, EnvDTE.CodeNamespace)
            If Not NS.Members Is Nothing Then
              For Each ce2 In NS.Members
                AddClassesRecursive(ce2)
              Next
            End If
          ElseIf TypeOf ce Is Microsoft.VisualStudio.VCCodeModel.VCCodeNamespace Then
            Dim VCNS = DirectCast(ce, Microsoft.VisualStudio.VCCodeModel.VCCodeNamespace)
            If Not VCNS.Members Is Nothing Then
              For Each ce2 In VCNS.Members
                AddClassesRecursive(ce2)
              Next
            End If
          End If
      End Select
    Catch ex As Exception
      oOutputPane.OutputString(ex.Message & " in clsClassArray.AddClassesRecursive. CodeElement = " & ce.Name & vbNewLine)
    End Try
  End Sub
End Class
