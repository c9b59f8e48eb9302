' Stand-in for the Prodige.Drawing library: its drawing Element (a designable item that is no
' IComponent but has a designer Site) and its Picture (the root component of a drawing designer).
' MultiLang only checks for these types and reads Element.Site.
Imports System.ComponentModel

Namespace Prodige.Drawing

    Public Class Element
        ''' <summary>The designer site of the element, which gives its name.</summary>
        Public Property Site As ISite
    End Class

    Public Class Picture
        Inherits Component
    End Class

End Namespace
