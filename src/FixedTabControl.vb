Imports System.Windows.Forms

Public Class FixedTabControl
    Inherits TabControl

    ' Hooks into the create-handle event and sets the desired theme
    ' Problem discussed and solution proposed in a blog post

    Private Sub Initialize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.HandleCreated
        ' Runs on every HandleCreated because the theme belongs to one window handle, and a
        ' recreated handle starts without it.
        Dim hwnd As IntPtr = MyBase.Handle

        Try
            SetWindowTheme(hwnd, "", "")
        Catch ex As DllNotFoundException
            ' uxtheme.dll is part of Windows; where it is missing the tabs keep the default look.
        End Try
    End Sub


    Private Declare Unicode Function SetWindowTheme Lib "uxtheme.dll" (ByVal hWnd As IntPtr, Optional ByVal pszSubAppName As String = "", Optional ByVal pszSubIdList As String = "") As Integer
End Class
