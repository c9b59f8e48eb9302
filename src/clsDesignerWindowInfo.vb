Imports System.ComponentModel.Design
Imports System.Windows.Forms.Design

''' <summary>
''' Tracks one window that the tool opened or found already open. Dispose closes it only if the tool
''' opened it.
''' </summary>
Friend Class clsDesignerWindowInfo
  Implements IDisposable

  Public Pit As EnvDTE.ProjectItem = Nothing  'Nothing if TestLocalizations window.
  Public IDH As IDesignerHost = Nothing 'Nothing if TestLocalizations window.
  Public Doc As EnvDTE.Document = Nothing
  Public Wnd As EnvDTE.Window = Nothing 'May be Nothing even if WasOpen is False.
  Public HasDesigner As Boolean = False 'Whether there is a GUI visible for the file.
  Public WasOpen As Boolean = False 'Whether the File was open prior to launching MultiLanguage.
  Public SaveOnClose As Boolean = True 'Whether to activate the window before the tool closes it.
  Public ResxWasOpen As Boolean = False 'For non-Doc/Wnd info.

  Public Sub Dispose() _
          Implements IDisposable.Dispose

    ' A window the user already had open is left open. A failure while closing is ignored, so the
    ' references below are still cleared.
    If (Not WasOpen) AndAlso (Not Wnd Is Nothing) Then
      Try
        Log("Closing designer window {0}", Doc.Name)
        If SaveOnClose Then
          Wnd.Activate()
          Doc.Close(EnvDTE.vsSaveChanges.vsSaveChangesYes)
          Wnd.Close(EnvDTE.vsSaveChanges.vsSaveChangesYes)
        Else
          Doc.Close(EnvDTE.vsSaveChanges.vsSaveChangesYes)
          Wnd.Close(EnvDTE.vsSaveChanges.vsSaveChangesYes)
        End If
      Catch ex As Exception
      End Try
    End If

    Pit = Nothing
    IDH = Nothing
    Doc = Nothing
    Wnd = Nothing

    ' Memory is logged in kilobytes, so 2,097,152 bytes shows as 2048K.
    Dim proc As Process = Process.GetCurrentProcess()
    Log("Mem Usage (Phys): {0}K, (Paged): {1}K, (GC): {2}K", _
         Math.Round(proc.WorkingSet64 / 1024.0), _
         Math.Round(proc.PagedMemorySize64 / 1024.0), _
         Math.Round(GC.GetTotalMemory(False) / 1024.0))
  End Sub

  ''' <summary>
  ''' Saves only windows the tool opened itself; files the user had open are left as they are.
  ''' </summary>
  Public Sub SaveConditional()
    If (Not WasOpen) AndAlso (Not Wnd Is Nothing) Then
      Wnd.Activate()
      Doc.Save()
    End If
  End Sub

End Class
