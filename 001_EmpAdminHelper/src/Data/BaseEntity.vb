Imports Newtonsoft.Json

''' <summary>
''' A row of one of the stores: Id is the row's key, the other public read/write properties are its data.
''' </summary>
Public MustInherit Class BaseEntity
    <JsonIgnore>
    Public Property Id As Long
End Class
