' Explicit values 0 to 3: Basic, Hidden, Translate, NotString.
Imports MultiLang.Resources

Public Enum enumHtmlStringType
    Basic = 0
    Hidden = 1
    Translate = 2
    NotString = 3
End Enum
