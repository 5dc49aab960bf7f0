Imports System.Globalization
Imports System.Reflection

Namespace TypeConverters
''' <summary>
''' Converts an enum value to the text of its Description attribute and back ("Wind",
''' "Punktlast", ...). A value without a description, and text that matches none, fall back to
''' the plain enum name.
''' </summary>
Public Class EnumDescriptionTypeConverter
    Inherits EnumConverter

    Public Sub New(type As Type)
        MyBase.New(type)
    End Sub

    Public Overrides Function ConvertTo(context As ITypeDescriptorContext, culture As CultureInfo, value As Object, destinationType As Type) As Object
        If destinationType Is GetType(String) AndAlso value IsNot Nothing Then
            Dim field = EnumType.GetField([Enum].GetName(EnumType, value))
            Dim description = field?.GetCustomAttribute(Of DescriptionAttribute)()
            If description IsNot Nothing Then Return description.Description
        End If
        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function

    Public Overrides Function ConvertFrom(context As ITypeDescriptorContext, culture As CultureInfo, value As Object) As Object
        If TypeOf value Is String Then
            For Each field In EnumType.GetFields(BindingFlags.Public Or BindingFlags.Static)
                If field.GetCustomAttribute(Of DescriptionAttribute)()?.Description = CStr(value) Then Return field.GetValue(Nothing)
            Next
        End If
        Return MyBase.ConvertFrom(context, culture, value)
    End Function
End Class
End Namespace
