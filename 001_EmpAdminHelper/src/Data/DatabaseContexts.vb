''' <summary>Settings, players, items, playfields, factions, timetable, window sizes, admin profiles.</summary>
Public Class EAH_Dat_DatabaseContext
    Inherits BaseDatabaseContext
    Public Sub New()
        MyBase.New("EAH_Dat")
    End Sub
End Class

''' <summary>Structures and their logs.</summary>
Public Class EAH_Struct_DatabaseContext
    Inherits BaseDatabaseContext
    Public Sub New()
        MyBase.New("EAH_Struct")
    End Sub
End Class

''' <summary>Statistics and activities.</summary>
Public Class EAH_Stat_DatabaseContext
    Inherits BaseDatabaseContext
    Public Sub New()
        MyBase.New("EAH_Stat")
    End Sub
End Class

''' <summary>Chat and the other logs.</summary>
Public Class EAH_Log_DatabaseContext
    Inherits BaseDatabaseContext
    Public Sub New()
        MyBase.New("EAH_Log")
    End Sub
End Class

''' <summary>The add-ons: autominer, events, cross-server warp, achievements, origins, offline jobs, backpack backups.</summary>
Public Class EAH_AddOn_DatabaseContext
    Inherits BaseDatabaseContext
    Public Sub New()
        MyBase.New("EAH_AddOn")
    End Sub
End Class

Public Class DB_Functions
    ''' <summary>Compacts every store file.</summary>
    Public Shared Sub Vacuum_All()
        For Each ctx As BaseDatabaseContext In {New EAH_Dat_DatabaseContext, New EAH_Struct_DatabaseContext, New EAH_Stat_DatabaseContext, New EAH_Log_DatabaseContext, New EAH_AddOn_DatabaseContext}
            Using ctx
                ctx.Vacuum()
            End Using
        Next
    End Sub
End Class
