''' <summary>
''' Empty code-behind of the sample window the WPF tests scan.
''' </summary>
Class MainWindow

End Class
