Imports System.IO
Imports System.Reflection
Imports Microsoft.Data.Sqlite
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Serialization

''' <summary>
''' One store: a SQLite file in DataFolder with a table per entity class (Id, and the entity's data as JSON).
''' A table is loaded when first asked; SaveChanges writes what was added, changed and removed since.
''' </summary>
Public MustInherit Class BaseDatabaseContext
    Implements IDisposable

    ''' <summary>Folder of the store files; Sys.Init_Tool points it at the tool's data folder.</summary>
    Public Shared Property DataFolder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data")

    ''' <summary>
    ''' Replace makes a stored list overwrite a property's initial list instead of being appended to
    ''' it, and Ignore skips references that loop back to an object already being written.
    ''' </summary>
    Friend Shared ReadOnly JsonSettings As New JsonSerializerSettings With {
        .ContractResolver = New ReadWritePropertiesResolver(),
        .ReferenceLoopHandling = ReferenceLoopHandling.Ignore,
        .ObjectCreationHandling = ObjectCreationHandling.Replace}

    Private ReadOnly m_Name As String
    Private m_Connection As SqliteConnection
    ''' <summary>
    ''' One EntityTable per entity class, made on first request; SaveChanges walks all of them.
    ''' </summary>
    Private ReadOnly m_Tables As New Dictionary(Of Type, EntityTable)

    Protected Sub New(Name As String)
        m_Name = Name
    End Sub

    Public ReadOnly Property FilePath As String
        Get
            ' A context made with the name "Foo" uses Foo.db in DataFolder.
            Return Path.Combine(DataFolder, m_Name & ".db")
        End Get
    End Property

    Friend Function Connection() As SqliteConnection
        ' The connection is opened once per context, on first need. The folder is created first
        ' because SQLite does not create missing directories. With pooling off, Dispose closes the
        ' file.
        If m_Connection Is Nothing Then
            Directory.CreateDirectory(DataFolder)
            m_Connection = New SqliteConnection(New SqliteConnectionStringBuilder With {.DataSource = FilePath, .Pooling = False, .DefaultTimeout = 30}.ToString())
            m_Connection.Open()
        End If
        Return m_Connection
    End Function

    Public Function Table(Of T As {BaseEntity, New})() As EntityTable(Of T)
        Return CType(Table(GetType(T)), EntityTable(Of T))
    End Function

    Public Function Table(EntityType As Type) As EntityTable
        ' The lock keeps two callers from each creating a table for the same class. The generic
        ' table is built by reflection because the class is only known at run time, and its
        ' constructor is Friend, hence the NonPublic flag.
        SyncLock m_Tables
            Dim result As EntityTable = Nothing
            If Not m_Tables.TryGetValue(EntityType, result) Then
                result = CType(Activator.CreateInstance(GetType(EntityTable(Of )).MakeGenericType(EntityType), BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public, Nothing, New Object() {Me}, Nothing), EntityTable)
                m_Tables.Add(EntityType, result)
            End If
            Return result
        End SyncLock
    End Function

    ''' <summary>Writes every loaded table's changes in one transaction; returns the number of rows written.</summary>
    Public Function SaveChanges() As Integer
        Dim count As Integer = 0
        SyncLock m_Tables
            ' With no table loaded there is nothing to write, and no connection is opened.
            If m_Tables.Count = 0 Then Return 0
            ' All tables write in one transaction. If a Save throws, the transaction is disposed
            ' without Commit and Saved is not reached, so the removed Ids stay listed.
            Using tr = Connection().BeginTransaction()
                For Each tbl In m_Tables.Values
                    count += tbl.Save(tr)
                Next
                tr.Commit()
            End Using
            For Each tbl In m_Tables.Values
                tbl.Saved()
            Next
        End SyncLock
        Return count
    End Function

    ''' <summary>
    ''' VACUUM rebuilds the file to give back the space of deleted rows, and it cannot run inside a
    ''' transaction.
    ''' </summary>
    Public Sub Vacuum()
        Using cmd = Connection().CreateCommand()
            cmd.CommandText = "VACUUM"
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only the connection is closed; loaded tables stay in memory, and a later Connection call
        ' opens a new one.
        If m_Connection IsNot Nothing Then m_Connection.Dispose()
        m_Connection = Nothing
    End Sub

    ''' <summary>Stores only the public properties that can be read and written.</summary>
    Private Class ReadWritePropertiesResolver
        Inherits DefaultContractResolver

        ''' <summary>
        ''' GetSetMethod() without arguments finds only public setters. So properties with a private
        ''' setter, computed read-only ones like IsEmpty, indexers and JsonIgnore ones like Id and
        ''' Key are left out of the JSON.
        ''' </summary>
        Protected Overrides Function GetSerializableMembers(objectType As Type) As List(Of MemberInfo)
            Return objectType.GetProperties(BindingFlags.Instance Or BindingFlags.Public).
                Where(Function(p) p.CanRead AndAlso p.CanWrite AndAlso p.GetIndexParameters().Length = 0 AndAlso
                          p.GetSetMethod() IsNot Nothing AndAlso p.GetCustomAttribute(Of JsonIgnoreAttribute)() Is Nothing).
                Cast(Of MemberInfo)().ToList()
        End Function
    End Class
End Class

''' <summary>The rows of one entity class in one store.</summary>
Public MustInherit Class EntityTable
    Protected ReadOnly Context As BaseDatabaseContext
    Protected ReadOnly Name As String

    Protected Sub New(Context As BaseDatabaseContext, EntityType As Type)
        Me.Context = Context
        ' The class name is the SQL table name, e.g. rows of clsEvent live in [clsEvent].
        Me.Name = EntityType.Name
    End Sub

    Public MustOverride ReadOnly Property Items As IList
    Public MustOverride Sub Add(Entity As BaseEntity)
    Public MustOverride Function Remove(Entity As BaseEntity) As Boolean
    Friend MustOverride Function Save(Transaction As SqliteTransaction) As Integer
    Friend MustOverride Sub Saved()
End Class

Public Class EntityTable(Of T As {BaseEntity, New})
    Inherits EntityTable
    Implements IEnumerable(Of T)

    Private m_Items As List(Of T)
    ''' <summary>
    ''' Id to the JSON last read or written for it; Save compares against it to skip unchanged rows.
    ''' </summary>
    Private ReadOnly m_Stored As New Dictionary(Of Long, String)
    ''' <summary>
    ''' Ids of stored rows taken out since the last successful SaveChanges.
    ''' </summary>
    Private ReadOnly m_Removed As New List(Of Long)

    Friend Sub New(Context As BaseDatabaseContext)
        MyBase.New(Context, GetType(T))
    End Sub

    Private Function Command(Text As String, Optional Transaction As SqliteTransaction = Nothing) As SqliteCommand
        Dim cmd = Context.Connection().CreateCommand()
        cmd.Transaction = Transaction
        cmd.CommandText = Text
        Return cmd
    End Function

    ''' <summary>The rows, loaded from the file on first use.</summary>
    Public ReadOnly Property List As List(Of T)
        Get
            If m_Items Is Nothing Then
                ' The table is created on first use, so an empty or new file needs no setup.
                Using cmd = Command("CREATE TABLE IF NOT EXISTS [" & Name & "] (Id INTEGER PRIMARY KEY, Data TEXT NOT NULL)")
                    cmd.ExecuteNonQuery()
                End Using
                Dim loaded As New List(Of T)
                Using cmd = Command("SELECT Id, Data FROM [" & Name & "]"), rd = cmd.ExecuteReader()
                    While rd.Read()
                        Dim e = JsonConvert.DeserializeObject(Of T)(rd.GetString(1), BaseDatabaseContext.JsonSettings)
                        ' The Id comes from its column because JsonIgnore keeps it out of the
                        ' JSON.
                        e.Id = rd.GetInt64(0)
                        m_Stored(e.Id) = rd.GetString(1)
                        loaded.Add(e)
                    End While
                End Using
                ' Set only after every row is read, so a failing read leaves the table unloaded
                ' and the next access tries again.
                m_Items = loaded
            End If
            Return m_Items
        End Get
    End Property

    Public Overrides ReadOnly Property Items As IList
        Get
            Return List
        End Get
    End Property

    Public Overrides Sub Add(Entity As BaseEntity)
        ' No duplicate check here; the Write methods of the data accesses test Contains first.
        List.Add(CType(Entity, T))
    End Sub

    Public Overrides Function Remove(Entity As BaseEntity) As Boolean
        If Not List.Remove(CType(Entity, T)) Then Return False
        ' A row with Id 0 was never stored, so there is nothing to delete.
        If Entity.Id <> 0 Then m_Removed.Add(Entity.Id)
        Return True
    End Function

    Friend Overrides Function Save(Transaction As SqliteTransaction) As Integer
        ' A table that was never loaded cannot have changes.
        If m_Items Is Nothing Then Return 0
        Dim count As Integer = 0
        For Each Id In m_Removed
            Using cmd = Command("DELETE FROM [" & Name & "] WHERE Id = $id", Transaction)
                cmd.Parameters.AddWithValue("$id", Id)
                count += cmd.ExecuteNonQuery()
            End Using
            m_Stored.Remove(Id)
        Next
        For Each e In m_Items
            Dim data = JsonConvert.SerializeObject(e, BaseDatabaseContext.JsonSettings)
            ' Id 0 means a new row. The second statement returns its rowid, e.g. 7, which becomes
            ' e.Id and the key of m_Stored, so an unchanged next save skips it.
            If e.Id = 0 Then
                Using cmd = Command("INSERT INTO [" & Name & "] (Data) VALUES ($data); SELECT last_insert_rowid();", Transaction)
                    cmd.Parameters.AddWithValue("$data", data)
                    e.Id = CLng(cmd.ExecuteScalar())
                End Using
                count += 1
            ElseIf Not m_Stored.ContainsKey(e.Id) OrElse m_Stored(e.Id) <> data Then
                Using cmd = Command("INSERT OR REPLACE INTO [" & Name & "] (Id, Data) VALUES ($id, $data)", Transaction)
                    cmd.Parameters.AddWithValue("$id", e.Id)
                    cmd.Parameters.AddWithValue("$data", data)
                    count += cmd.ExecuteNonQuery()
                End Using
            Else
                ' Unchanged rows are neither counted nor written.
                Continue For
            End If
            m_Stored(e.Id) = data
        Next
        Return count
    End Function

    Friend Overrides Sub Saved()
        ' Called only after Commit, so the deletes are then in the file.
        m_Removed.Clear()
    End Sub

    Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
        ' Enumerating loads the rows if needed.
        Return List.GetEnumerator()
    End Function

    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function
End Class
