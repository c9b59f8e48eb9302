''' <summary>
''' Declares a module with no members.
''' </summary>
Module modReset

End Module
