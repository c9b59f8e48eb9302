''' <summary>
''' Copy scopes in widening order, 0 to 3: single text, component, project, solution.
''' </summary>
Enum enumCopyScope
    csSingleText
    csComponent
    csProject
    csSolution
End Enum
