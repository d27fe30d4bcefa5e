''' <summary>The playfields in the Dat store.</summary>
Public Class Playfield_DataAccess
    Inherits BaseDatDataAccess

    Protected Overrides ReadOnly Property EntityType As Type
        Get
            Return GetType(clsPlayfield)
        End Get
    End Property

    ''' <summary>The names of all playfields, sorted.</summary>
    Public Shared Function GetPlayfields_s() As List(Of String)
        Using da As New Playfield_DataAccess
            Return da.Items(Of clsPlayfield)().Select(Function(x) x.Name).OrderBy(Function(x) x).ToList()
        End Using
    End Function

    ''' <summary>The playfield with this name, or an empty one (like the other lookups, never Nothing).</summary>
    Public Shared Function Find_Name_s(Name As String) As clsPlayfield
        Using da As New Playfield_DataAccess
            Return If(da.Items(Of clsPlayfield)().FirstOrDefault(Function(x) x.Name = Name), New clsPlayfield)
        End Using
    End Function

    ''' <summary>The planets whose orbit is the given playfield.</summary>
    Public Shared Function GetAll_Planets_s(Orbit_Name As String) As List(Of clsPlayfield)
        Using da As New Playfield_DataAccess
            Return da.Items(Of clsPlayfield)().Where(Function(x) x.IsPlanet AndAlso x.Orbit_Name = Orbit_Name).ToList()
        End Using
    End Function

    ''' <summary>The playfields with at least one automatic structure wipe rule.</summary>
    Public Shared Function GetAutoStructWipe_Playfields_s() As List(Of clsPlayfield)
        Using da As New Playfield_DataAccess
            Return da.Items(Of clsPlayfield)().Where(Function(x) x.WipeStructureAfterHours > 0 OrElse x.WipeStructureAfterNotTouchHours > 0 OrElse x.WipeAfterHoursOnPlayfield > 0).ToList()
        End Using
    End Function

    ''' <summary>Takes the playfield with this name out of the list; saves when Save is True.</summary>
    Public Sub Raus(Name As String, Save As Boolean)
        Dim Playfield = Items(Of clsPlayfield)().FirstOrDefault(Function(x) x.Name = Name)
        If Playfield IsNot Nothing Then Remove(Playfield, Save)
    End Sub
End Class
