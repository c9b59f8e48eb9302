' Stand-in for Microsoft.VisualStudio.Shell.OleMenuCommandService (Visual Studio's managed package
' framework): the package's menu command service. Commands come from System.ComponentModel.Design's
' MenuCommandService (AddCommand, FindCommand, GlobalInvoke); the host lists them in its Tools menu.
Imports System.ComponentModel.Design

Namespace Microsoft.VisualStudio.Shell

    ''' <summary>The menu commands a package registers, in the order it added them.</summary>
    Public Class OleMenuCommandService
        Inherits MenuCommandService

        Private ReadOnly mCommands As New List(Of MenuCommand)

        Public Sub New(serviceProvider As System.IServiceProvider)
            MyBase.New(serviceProvider)
        End Sub

        Public Overrides Sub AddCommand(command As MenuCommand)
            MyBase.AddCommand(command)
            mCommands.Add(command)
        End Sub

        Public Overrides Sub RemoveCommand(command As MenuCommand)
            MyBase.RemoveCommand(command)
            mCommands.Remove(command)
        End Sub

        ''' <summary>The commands added so far, for the host's menu.</summary>
        Public ReadOnly Property Commands As IList(Of MenuCommand)
            Get
                Return mCommands.AsReadOnly()
            End Get
        End Property
    End Class

End Namespace
