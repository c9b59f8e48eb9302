' Stand-in for VsWebSite.VSWebProjectItem, the object behind a project item of a web site
' project (ProjectItem.Object). MultiLang loads and unloads the item's code model through it.
Namespace VsWebSite

    Public Interface VSWebProjectItem
        ''' <summary>Loads the item (its code-behind and code model) without opening a window.</summary>
        Sub Load()
        ''' <summary>Releases what Load loaded.</summary>
        Sub Unload()
    End Interface

End Namespace
