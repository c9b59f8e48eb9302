''' <summary>
''' Orders strings ignoring case, delegating to CaseInsensitiveComparer.Default, for generic sorts
''' and collections.
''' </summary>
Friend Class clsCaseInsensitive
  Implements IComparer(Of String)

  Public Function Compare(x As String, y As String) As Integer _
        Implements IComparer(Of String).Compare

    Return CaseInsensitiveComparer.Default.Compare(x, y)

  End Function

End Class
