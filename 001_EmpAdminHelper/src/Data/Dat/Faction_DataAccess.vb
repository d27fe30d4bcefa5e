''' <summary>The factions in the Dat store. The lookups return an empty faction (IsEmpty) instead of Nothing.</summary>
Public Class Faction_DataAccess
    Inherits BaseDatDataAccess

    Protected Overrides ReadOnly Property EntityType As Type
        Get
            Return GetType(clsFaction)
        End Get
    End Property

    ''' <summary>The faction with this id, or an empty one.</summary>
    Public Shared Function GetEntity_s(Id As Long) As clsFaction
        Using da As New Faction_DataAccess
            Return If(CType(da.GetEntity(Id), clsFaction), New clsFaction)
        End Using
    End Function

    ''' <summary>The faction with this abbreviation, or an empty one.</summary>
    Public Shared Function Find_Abrev_s(Abrev As String) As clsFaction
        Using da As New Faction_DataAccess
            Return If(da.Items(Of clsFaction)().FirstOrDefault(Function(x) x.Abreviation = Abrev), New clsFaction)
        End Using
    End Function

    ''' <summary>Removes the faction with this id from the store; saves when Save is True.</summary>
    Public Sub WriteToDB_Delete(Id As Long, Save As Boolean)
        Remove(Id, Save)
    End Sub
End Class
