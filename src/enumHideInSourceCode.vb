' Two ways to hide a string in source, an MLHIDE line comment or double brackets, each described
' by an ml_Description attribute and converted through EnumDescConverter.
Imports System.ComponentModel

Imports MultiLang.Resources

<TypeConverterAttribute(GetType(EnumDescConverter))> _
Public Enum enumHideInSourceCode
    <ml_Description(3693, "Hide line with MLHIDE comment.")> HideLineWithComment
    <ml_Description(3694, "Hide string with double bracket syntax, e.g. ((""do not translate""))")> HideWithDoubleBrackets
End Enum
