Imports System.ComponentModel
Imports System.Globalization
Imports System.Reflection

''' <summary>
''' Shows each value of an enum by the description on its field (ml_Description gives it in the UI
''' language) instead of its name, and reads such a description back. Values without a
''' description show their name.
''' </summary>
Public Class EnumDescConverter
    Inherits EnumConverter

    Public Sub New(ByVal type As Type)
        MyBase.New(type)
    End Sub

    Private Function Description(ByVal Value As Object) As String
        Dim Name As String = [Enum].GetName(EnumType, Value)
        If Name Is Nothing Then Return Convert.ToString(Value, CultureInfo.InvariantCulture)
        Dim Field As FieldInfo = EnumType.GetField(Name)
        Dim Attr = CType(Attribute.GetCustomAttribute(Field, GetType(DescriptionAttribute)), DescriptionAttribute)
        If Attr Is Nothing Then Return Name
        Return Attr.Description
    End Function

    Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
        If destinationType Is GetType(String) AndAlso value IsNot Nothing AndAlso value.GetType() Is EnumType Then
            Return Description(value)
        End If
        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function

    Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object) As Object
        Dim Text = TryCast(value, String)
        If Text IsNot Nothing Then
            For Each Item As Object In [Enum].GetValues(EnumType)
                If Description(Item) = Text Then Return Item
            Next
        End If
        Return MyBase.ConvertFrom(context, culture, value)
    End Function

End Class
