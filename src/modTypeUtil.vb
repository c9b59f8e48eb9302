Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports System.Reflection

Module modTypeUtil
    ''' <summary>
    ''' Scans T's properties and returns the first whose name matches PropertyName ignoring case.
    ''' GetProperties with no binding flags lists public members only, so a non-public property is
    ''' never found and Nothing is returned.
    ''' </summary>
    Friend Function GetPropertyCaseInsensitive(ByVal T As System.Type, _
                                               ByVal PropertyName As String) As PropertyInfo
        Dim PInfos As PropertyInfo() = T.GetProperties
        For Each PInfo In PInfos
            If String.Compare(PInfo.Name, PropertyName, True) = 0 Then Return PInfo
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Does the same case-insensitive scan over T's public events.
    ''' </summary>
    Friend Function GetEventCaseInsensitive(ByVal T As System.Type, _
                                            ByVal EventName As String) As EventInfo
        Dim EInfos As EventInfo() = T.GetEvents
        For Each EInfo In EInfos
            If String.Compare(EInfo.Name, EventName, True) = 0 Then Return EInfo
        Next
        Return Nothing
    End Function
    ' LocalizableAttribute
    Friend Function IsLocalizable(ByVal pi As PropertyInfo) As Boolean
        ' A null property gives False, and so does one whose attribute is not declared on that
        ' exact member (inherit is False). Otherwise the result is the first
        ' LocalizableAttribute's IsLocalizable value.
        Dim fLocalizable As Boolean = False
        If pi IsNot Nothing AndAlso pi.IsDefined(LocalizableAttributeType, False) Then
            Dim Attrs() As Object = pi.GetCustomAttributes(LocalizableAttributeType, False)
            If Attrs.Length > 0 Then
                fLocalizable = CType(Attrs(0), System.ComponentModel.LocalizableAttribute).IsLocalizable
            End If
        End If
        Return fLocalizable
    End Function
    ''' <summary>
    ''' If the property itself is not marked localizable, walks up T's base types and looks up
    ''' PropertyName by exact name on each. It stops at the first one marked localizable. So a
    ''' derived type that redeclares the property without the attribute still counts when a base
    ''' class declares it Localizable(True).
    ''' </summary>
    Friend Function IsLocalizableEx(ByVal pi As PropertyInfo, _
                                    ByVal T As System.Type, _
                                    ByVal PropertyName As String) As Boolean
        Dim fLocalizable As Boolean = False
        fLocalizable = IsLocalizable(pi)
        If Not fLocalizable Then
            Dim baseT As Type = T.BaseType
            While Not fLocalizable AndAlso baseT IsNot Nothing
                pi = baseT.GetProperty(PropertyName)
                If pi IsNot Nothing Then
                    fLocalizable = IsLocalizable(pi)
                End If
                baseT = baseT.BaseType
            End While
        End If
        Return fLocalizable
    End Function
End Module
