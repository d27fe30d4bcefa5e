Imports System.IO
Imports System.Reflection

Namespace A

    Friend Class DB

        Private Shared ReadOnly resourceAssembly As Assembly

        Shared Sub New()
            AddHandler AppDomain.CurrentDomain.ResourceResolve, AddressOf ResolveResource
            AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf ResolveAssembly

            Dim executingAssembly As Assembly = Assembly.GetExecutingAssembly()
            Dim name As String = GetResourceName(executingAssembly)

            ' The handlers are added first so that this load can be served by ResolveAssembly.
            resourceAssembly = Assembly.Load(name)
        End Sub

        ''' <summary>
        ''' Has no body; calling it only forces the shared constructor to run and register both
        ''' handlers.
        ''' </summary>
        Friend Shared Sub Initialize()
        End Sub

        Private Shared Function ResolveAssembly(sender As Object,
                args As ResolveEventArgs) As Assembly
            Dim executingAssembly As Assembly = Assembly.GetExecutingAssembly()
            Dim name As String = GetResourceName(executingAssembly)
            ' Other requests return Nothing, so the runtime keeps resolving them elsewhere.
            If args.Name.StartsWith(name) Then
                Dim stream As Stream = executingAssembly.GetManifestResourceStream(name)
                Dim bytes As Byte() = MB.M(97L, stream)
                Return Assembly.Load(bytes)
            Else
                Return Nothing
            End If
        End Function

        Private Shared Function GetResourceName(assembly As Assembly) As String
            Dim name As String = assembly.FullName
            Dim num As Integer = name.IndexOf(","c)
            If num >= 0 Then
                name = name.Substring(0, num)
            End If
            Return name & "&"c
        End Function

        Private Shared Function ResolveResource(sender As Object,
                args As ResolveEventArgs) As Assembly
            ' Resource requests that arrive before the load above completes get Nothing.
            If resourceAssembly IsNot Nothing Then
                Dim strings As String() = resourceAssembly.GetManifestResourceNames()
                For Each str As String In strings
                    If str = args.Name Then
                        Return resourceAssembly
                    End If
                Next

                Return Nothing
            End If
            Return resourceAssembly
        End Function
    End Class

End Namespace
