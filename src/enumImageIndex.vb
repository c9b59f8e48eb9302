''' <summary>
''' Icons of component rows in the grids. The grids draw from the same image list as the toolbar,
''' so each value is the index of that image (enumToolbarImages).
''' </summary>
Friend Enum enumImageIndex As Integer
    iiForm = enumToolbarImages.tiForm
    iiProject = enumToolbarImages.tiProject
    iiBitmap = enumToolbarImages.tiCanvas
    iiReport = enumToolbarImages.tiXtraReport
    iiUserControlBlack = enumToolbarImages.tiControl
    iiWebUserControl = enumToolbarImages.tiWebControl
    iiWebPage = enumToolbarImages.tiWebPage
    iiDialog = enumToolbarImages.tiMasterPage
    iiMenu = enumToolbarImages.tiMenu
    iiWebPageWpf = enumToolbarImages.tiWpfPage
    iiWebUserControlWpf = enumToolbarImages.tiWpfUserControl
    iiWindowWpf = enumToolbarImages.tiWpfWindow
    iiApplicationWpf = enumToolbarImages.tiWpfXmlFile
    iiWebView = enumToolbarImages.tiMvcViewPage
End Enum
