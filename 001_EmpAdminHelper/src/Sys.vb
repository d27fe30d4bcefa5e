Imports System.IO

Namespace Sys
    ''' <summary>
    ''' The running tool: its data, connections, folders and start.
    ''' </summary>
    Public Module Sys
        Public DStore As DataStore

        ''' <summary>The program's folder, ending with a separator.</summary>
        Public ReadOnly Property Pfad_Program As String
            Get
                Return AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
            End Get
        End Property

        ''' <summary>The tool's own files (translations, events, templates), ending with a separator.</summary>
        Public ReadOnly Property Path_Config As String
            Get
                Return Pfad_Program & "Config" & Path.DirectorySeparatorChar
            End Get
        End Property

        Public ReadOnly Property Pfad_Temp As String
            Get
                Return Pfad_Program & "Temp" & Path.DirectorySeparatorChar
            End Get
        End Property
    End Module
End Namespace
