#if false then
' Multi-Language sets the condition above: True when the project references MLRuntime (the texts
' shown through {m:Lang} follow its LanguageChanged event), False when it does not.
#Const FollowLanguageChanges = True
#else
#Const FollowLanguageChanges = False
#end if

Imports System.Collections.Generic
Imports System.Resources
Imports System.Windows
Imports System.Windows.Markup

Namespace Global.MultiLanguageMarkup

    ''' <summary>
    ''' Added by Multi-Language: the markup extension {m:Lang ResourceName} gives the text of
    ''' ResourceName in the current UI language from the project's named resources (MultiLang.resx).
    ''' Multi-Language keeps the RootNamespace line at the end of this class up to date.
    ''' </summary>
    <MarkupExtensionReturnType(GetType(String))>
    Public Class LangExtension
        Inherits MarkupExtension

        Private Shared mResources As ResourceManager

        Public Property ResourceName As String

        Public Sub New()
        End Sub

        Public Sub New(ByVal ResourceName As String)
            Me.ResourceName = ResourceName
        End Sub

        Private Shared Function Text(ByVal ResourceName As String) As String
            If mResources Is Nothing Then
                mResources = New ResourceManager(RootNamespace & ".MultiLang", GetType(LangExtension).Assembly) 'MLHIDE
            End If
            Try
                Return If(mResources.GetString(ResourceName), ResourceName)
            Catch ex As MissingManifestResourceException
                Return ResourceName
            End Try
        End Function

        Public Overrides Function ProvideValue(ByVal serviceProvider As IServiceProvider) As Object
#If FollowLanguageChanges Then
            Dim Target = TryCast(serviceProvider.GetService(GetType(IProvideValueTarget)), IProvideValueTarget)
            If Target IsNot Nothing AndAlso TypeOf Target.TargetObject Is DependencyObject AndAlso TypeOf Target.TargetProperty Is DependencyProperty Then
                Targets.Add(New KeyValuePair(Of WeakReference, Tuple(Of DependencyProperty, String))(New WeakReference(Target.TargetObject), Tuple.Create(DirectCast(Target.TargetProperty, DependencyProperty), ResourceName)))
            End If
#End If
            Return Text(ResourceName)
        End Function

#If FollowLanguageChanges Then
        Private Shared ReadOnly Targets As New List(Of KeyValuePair(Of WeakReference, Tuple(Of DependencyProperty, String)))

        Shared Sub New()
            AddHandler MLRuntime.MLRuntime.LanguageChanged, AddressOf LanguageChanged
        End Sub

        ''' <summary>Sets every property that a {m:Lang} gave a text again, in the new language.</summary>
        Private Shared Sub LanguageChanged()
            Targets.RemoveAll(Function(t) Not t.Key.IsAlive)
            For Each t In Targets
                Dim Obj = DirectCast(t.Key.Target, DependencyObject)
                If Obj IsNot Nothing Then Obj.SetValue(t.Value.Item1, Text(t.Value.Item2))
            Next
        End Sub
#End If

    End Class

End Namespace
