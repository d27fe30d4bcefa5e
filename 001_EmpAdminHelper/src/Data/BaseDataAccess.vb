''' <summary>
''' Access to one entity class in one store. An instance keeps its context (and what it handed out) until disposed;
''' the shared *_s forms of the subclasses open a short-lived instance.
''' </summary>
Public MustInherit Class BaseDataAccess
    Implements IDisposable

    Private m_Context As BaseDatabaseContext

    Protected MustOverride Function GetNewDataBaseContext() As BaseDatabaseContext

    ''' <summary>The entity class this access reads and writes.</summary>
    Protected MustOverride ReadOnly Property EntityType As Type

    Protected ReadOnly Property Base_DBContext As BaseDatabaseContext
        Get
            If m_Context Is Nothing Then m_Context = GetNewDataBaseContext()
            Return m_Context
        End Get
    End Property

    Protected ReadOnly Property Table As EntityTable
        Get
            Return Base_DBContext.Table(EntityType)
        End Get
    End Property

    ''' <summary>All rows, as a list of the entity class that a grid can edit.</summary>
    Public ReadOnly Property GetAll As IEnumerable
        Get
            Return Table.Items
        End Get
    End Property

    Protected Function Items(Of T)() As IEnumerable(Of T)
        Return Table.Items.Cast(Of T)()
    End Function

    Public Function GetEntity(Id As Long) As BaseEntity
        Return Table.Items.Cast(Of BaseEntity)().FirstOrDefault(Function(x) x.Id = Id)
    End Function

    Public Sub Add(Entity As BaseEntity, Optional Save As Boolean = False)
        Table.Add(Entity)
        If Save Then SaveChanges()
    End Sub

    ''' <summary>Adds the rows (if any) through the data access and saves; the access is disposed.</summary>
    Friend Shared Sub Write(da As BaseDataAccess, Rows As IEnumerable(Of BaseEntity))
        Using da
            For Each Row In Rows
                da.Add(Row)
            Next
            If Rows.Any() Then da.SaveChanges()
        End Using
    End Sub

    ''' <summary>Removes an entity, given as itself or by its Id; False when it is not there.</summary>
    Public Function Remove(EntityOrId As Object, Optional Save As Boolean = True) As Boolean
        Dim Entity As BaseEntity = TryCast(EntityOrId, BaseEntity)
        If Entity Is Nothing Then Entity = GetEntity(CLng(EntityOrId))
        If Entity Is Nothing Then Return False
        Dim Found As Boolean = Table.Remove(Entity)
        If Found AndAlso Save Then SaveChanges()
        Return Found
    End Function

    Public Function RemoveAll(Optional Save As Boolean = True) As Boolean
        For Each Entity In Table.Items.Cast(Of BaseEntity)().ToList()
            Table.Remove(Entity)
        Next
        If Save Then SaveChanges()
        Return True
    End Function

    ''' <summary>
    ''' Writes an edited list (a grid's rows): rows new in it are added, changes are saved. Rows the grid took out
    ''' went through Remove already, so a list that holds only part of the table deletes nothing.
    ''' </summary>
    Public Sub Delete(Entities As Object)
        For Each Entity In CType(Entities, IEnumerable).OfType(Of BaseEntity)().ToList()
            If Not Table.Items.Contains(Entity) Then Table.Add(Entity)
        Next
        SaveChanges()
    End Sub

    ''' <summary>Removes the rows dated more than Days days ago and saves (the logs' Remove_Old).</summary>
    Protected Function Remove_Older(Of T As BaseEntity)(DateOf As Func(Of T, Date), Days As Integer) As Boolean
        Dim Limit = Now.AddDays(-Days)
        For Each Entity In Items(Of T)().Where(Function(x) DateOf(x) < Limit).ToList()
            Table.Remove(Entity)
        Next
        SaveChanges()
        Return True
    End Function

    ''' <summary>The newest row's date; Date.MinValue when there is none.</summary>
    Protected Function LatestDate(Of T As BaseEntity)(DateOf As Func(Of T, Date)) As Date
        Return Items(Of T)().Select(DateOf).DefaultIfEmpty(Date.MinValue).Max()
    End Function

    ''' <summary>The rows dated after FromDate.</summary>
    Protected Function Latest(Of T As BaseEntity)(DateOf As Func(Of T, Date), FromDate As Date) As IEnumerable(Of BaseEntity)
        Return Items(Of T)().Where(Function(x) DateOf(x) > FromDate).Cast(Of BaseEntity)().ToList()
    End Function

    Public Function SaveChanges() As Integer
        Return Base_DBContext.SaveChanges()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_Context IsNot Nothing Then m_Context.Dispose()
        m_Context = Nothing
    End Sub
End Class
