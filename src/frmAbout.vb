Imports System.Reflection

''' <summary>
''' Shows the name, version and copyright of this package, read from its own assembly, and the
''' folder it runs from.
''' </summary>
Friend Class frmAbout

    Public Sub New()
        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()

        ml_UpdateControls()
        ' The handler stays attached until the form is disposed, where frmAbout_Disposed removes
        ' the same delegate, so the shared LanguageChanged event stops calling into a closed form.
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    Public Sub ShowAboutBox()
        Dim Asm As Assembly = GetType(frmAbout).Assembly
        Dim AsmName As AssemblyName = Asm.GetName()

        Dim Product As AssemblyProductAttribute = CType(Attribute.GetCustomAttribute(Asm, GetType(AssemblyProductAttribute)), AssemblyProductAttribute)
        Dim Copyright As AssemblyCopyrightAttribute = CType(Attribute.GetCustomAttribute(Asm, GetType(AssemblyCopyrightAttribute)), AssemblyCopyrightAttribute)

        ' A missing product attribute or an empty product name falls back to the assembly's simple
        ' name, so the title is set on every showing.
        If Product IsNot Nothing AndAlso Product.Product.Length > 0 Then
            lblTitle.Text = Product.Product
        Else
            lblTitle.Text = AsmName.Name
        End If
        lblVersion.Text = String.Format(ml_string(9001, "Version {0}"), AsmName.Version.ToString())
        If Copyright IsNot Nothing Then
            lblCopyright.Text = Copyright.Copyright
        Else
            lblCopyright.Text = ""
        End If
        ' Two lines: the folder of the loaded assembly file, then the version of the running
        ' runtime.
        txtInfo.Text = String.Format(ml_string(9002, "Installation folder: {0}"), IO.Path.GetDirectoryName(Asm.Location)) & vbCrLf & _
                       String.Format(ml_string(9003, "Runtime: {0}"), Environment.Version.ToString())

        ' Shown modally with controlToolWindow as owner, so this call returns only after the box
        ' is closed.
        Me.ShowDialog(controlToolWindow)
    End Sub

    Protected Overridable Sub ml_UpdateControls()
        Me.Text = ml_string(9000, "About")
        btOK.Text = ml_string(40, "OK")
    End Sub

    Private Sub frmAbout_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

End Class
