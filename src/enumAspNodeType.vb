''' <summary>
''' Component is 0, Text 1, AspTag 2 and AspAttribute 3. The value 4 is unused. Template is 5, and
''' the members after it run 6 through 10.
''' </summary>
Public Enum enumAspNodeType
    Component
    Text
    AspTag
    AspAttribute
    Template = 5
    InferredAttribute
    Script
    ScriptEquals
    ScriptHash
    AspChildTag
End Enum
