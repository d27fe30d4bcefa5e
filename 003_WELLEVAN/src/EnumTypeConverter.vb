' Shows enum values by their Description attribute when they are converted to strings, and offers
' shared helpers for both directions of that lookup. ConvertTo sends enum-to-string conversions to
' GetEnumDescription and leaves every other conversion to EnumConverter.
' GetEnumDescription_FromResource picks an array element by numeric value before describing it,
' and GetEnumFromDescription maps text back to a value.
Imports System
Imports System.ComponentModel
Imports System.Reflection

Public Class EnumTypeConverter
    Inherits EnumConverter


    Public Sub New(ByVal enumType As Type)
        MyBase.New(enumType)
    End Sub

    Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
        ' Only a non-Nothing enum value bound for String takes the description path.
        If ((destinationType Is GetType(String)) AndAlso (Not (value) Is Nothing)) AndAlso (value.GetType.IsEnum) Then
            Return GetEnumDescription(DirectCast(value, [Enum]))
        End If
        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function

    Public Shared Function GetEnumDescription(ByVal eValue As [Enum]) As String
        Dim sDescrip As String = ""

        Try
            ' The field is looked up by the value's ToString name. A value with no matching field,
            ' such as an undefined number, makes GetField return Nothing; the resulting exception
            ' is caught and "" is returned.
            Dim da As DescriptionAttribute() = DirectCast(eValue.GetType().GetField(eValue.ToString()).GetCustomAttributes(GetType(DescriptionAttribute), False), DescriptionAttribute())
            If da IsNot Nothing AndAlso da.Length > 0 Then
                sDescrip = da(0).Description
            Else
                sDescrip = eValue.ToString()
            End If
        Catch ex As Exception
            Return sDescrip
        End Try

        Return sDescrip

    End Function

    Public Shared Function GetEnumDescription_FromResource(ByVal Arr As Array, ByVal Index As Integer) As String
        Try
            ' Returns the description of the first element whose Val result equals Index. No
            ' match, or any exception, gives "".
            For i As Integer = 0 To UBound(Arr)
                If Val(Arr(i)) = Index Then
                    Return GetEnumDescription(Arr(i))
                End If
            Next
        Catch ex As Exception
        End Try
        Return ""
    End Function


    ''' <summary>
    ''' The enumType argument is a value used only for its type. Matching is case-insensitive
    ''' through UCase. A field that has a Description matches only on that text, never on its name,
    ''' and Nothing is returned when nothing matches.
    ''' </summary>
    Public Shared Function GetEnumFromDescription(ByVal Description As String, ByVal enumType As [Enum]) As [Enum]
        Dim fieldInfo As System.Reflection.FieldInfo

        For Each fieldInfo In enumType.GetType().GetFields()
            Dim attribute As DescriptionAttribute = System.Attribute.GetCustomAttribute(fieldInfo, GetType(DescriptionAttribute))

            If attribute IsNot Nothing Then
                If UCase(attribute.Description) = UCase(Description) Then
                    Return CType(fieldInfo.GetValue(Nothing), [Enum])
                End If
            Else
                If UCase(fieldInfo.Name) = UCase(Description) Then
                    Return CType(fieldInfo.GetValue(Nothing), [Enum])
                End If
            End If

        Next

        Return Nothing
    End Function
End Class
