''' <summary>
''' Defines three abstract data access bases for the Struct, Stat and Log contexts. Each creates its
''' own context type in the override and exposes it typed by casting Base_DBContext. Every subclass
''' must implement Remove_Old with a day count. The Stat and Log bases also require Get_LatestDate,
''' and Get_Latest from a given date returning BaseEntity items.
''' </summary>
Public MustInherit Class BaseStructDataAccess
    Inherits BaseDataAccess

    Protected Overrides Function GetNewDataBaseContext() As BaseDatabaseContext
        Return New EAH_Struct_DatabaseContext
    End Function

    Protected ReadOnly Property DBContext As EAH_Struct_DatabaseContext
        Get
            ' CType passes Nothing through unchanged and throws InvalidCastException if
            ' Base_DBContext holds a different context type.
            Return CType(Me.Base_DBContext, EAH_Struct_DatabaseContext)
        End Get
    End Property

    Public MustOverride Function Remove_Old(Days As Integer) As Boolean
End Class

Public MustInherit Class BaseStatDataAccess
    Inherits BaseDataAccess

    Protected Overrides Function GetNewDataBaseContext() As BaseDatabaseContext
        Return New EAH_Stat_DatabaseContext
    End Function

    Protected ReadOnly Property DBContext As EAH_Stat_DatabaseContext
        Get
            Return CType(Me.Base_DBContext, EAH_Stat_DatabaseContext)
        End Get
    End Property

    Public MustOverride Function Remove_Old(Days As Integer) As Boolean
    Public MustOverride Function Get_LatestDate() As DateTime
    ''' <summary>
    ''' Returns items typed only as BaseEntity, so the concrete entity type is left to each
    ''' subclass.
    ''' </summary>
    Public MustOverride Function Get_Latest(FromDate As DateTime) As IEnumerable(Of BaseEntity)
End Class

Public MustInherit Class BaseLogDataAccess
    Inherits BaseDataAccess

    Protected Overrides Function GetNewDataBaseContext() As BaseDatabaseContext
        Return New EAH_Log_DatabaseContext
    End Function

    Protected ReadOnly Property DBContext As EAH_Log_DatabaseContext
        Get
            Return CType(Me.Base_DBContext, EAH_Log_DatabaseContext)
        End Get
    End Property

    Public MustOverride Function Remove_Old(Days As Integer) As Boolean
    Public MustOverride Function Get_LatestDate() As DateTime
    Public MustOverride Function Get_Latest(FromDate As DateTime) As IEnumerable(Of BaseEntity)
End Class
