' Thirteen kinds of form, control, page, window or resource file, numbered 0 to 12, with
' NoneOfThem last.
Imports MultiLang.Resources

Public Enum enumFormOrControl
    Form
    DerivedForm
    Control
    DerivedControl
    WebPage
    WebControl
    ProdigeDrawingPicture
    MasterPage
    Window
    WpfUserControl
    GlobalResourceFile
    AspCoreResourceFile
    NoneOfThem
End Enum
