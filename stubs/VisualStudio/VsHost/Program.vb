' Part of the Visual Studio stand-in (VsHost): the start. Usage: VsHost.exe path/to/Some.sln
Imports System.Windows.Forms

Module Program

    <STAThread>
    Function Main(args As String()) As Integer
        If args.Length <> 1 OrElse Not IO.File.Exists(args(0)) Then
            Console.Error.WriteLine("Usage: VsHost.exe path/to/Some.sln")
            Return 2
        End If
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        Using session As New HostSession(args(0)), form As New MainForm(session)
            Application.Run(form)
        End Using
        Return 0
    End Function

End Module
