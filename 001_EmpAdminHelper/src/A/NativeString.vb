Imports EmpAdminHelper
Namespace Global.A


#If DEBUG Then
    Public NotInheritable Class NativeString
#Else
Friend NotInheritable Class NativeString
#End If
        Friend Shared Function ComputeHash(ByVal text As String) As UInteger

            Dim hash As UInteger = 2166136261UI
            If String.IsNullOrEmpty(text) Then Return hash

            For index = 0 To text.Length - 1
                hash = CUInt(((CULng(AscW(text(index))) Xor hash) * &H1000193UL) And &HFFFFFFFFUL)
            Next

            Return hash
        End Function
    End Class


End Namespace
