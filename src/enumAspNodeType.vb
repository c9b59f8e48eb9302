''' <summary>
''' Component is 0, Text 1, AspTag 2, AspAttribute 3 and HtmlTag 4. Template is 5, and the members
''' after it run 6 through 11.
''' </summary>
Public Enum enumAspNodeType
    Component
    Text
    AspTag
    AspAttribute
    HtmlTag
    Template = 5
    InferredAttribute
    Script
    ScriptEquals
    ScriptHash
    AspChildTag
    Algorithm
End Enum
