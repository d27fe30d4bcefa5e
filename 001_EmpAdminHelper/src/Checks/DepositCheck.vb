Namespace Functions.DepositCheck
    ''' <summary>
    ''' The ore deposits the structure list knows: the asteroids (ore rocks) the server reports as entities, with
    ''' their playfield and position, for the deposits window (warp there, wipe the playfield's POIs).
    ''' </summary>
    Public Module DepositCheck

        ''' <summary>
        ''' The deposits on one playfield, or on all playfields when Playfield is "", sorted by playfield and kind.
        ''' Deleted entries are left out.
        ''' </summary>
        Public Function GetDeposits(Playfield As String) As List(Of clsDepositCheck)
            Return Structure_DataAccess.GetAll_s().OfType(Of clsStructure)().
                Where(Function(s) Not s.Deleted AndAlso IsDeposit(s.Typ) AndAlso (Playfield = "" OrElse s.Playfield = Playfield)).
                Select(Function(s) New clsDepositCheck With {.Deposit = s.Typ.ToString(), .Playfield = s.Playfield,
                                                             .Coordinates = New clsCoordinates(s.Coordinates.NS, s.Coordinates.Height, s.Coordinates.EW)}).
                OrderBy(Function(d) d.Playfield).ThenBy(Function(d) d.Deposit).ToList()
        End Function

        ''' <summary>The entity kinds that are ore deposits: the asteroid kinds and "au" (gold).</summary>
        Friend Function IsDeposit(Typ As eStruct_Type) As Boolean
            Return Typ = eStruct_Type.au OrElse Typ.ToString().Contains("Asteroid")
        End Function
    End Module
End Namespace

''' <summary>One ore deposit: its kind, playfield and position.</summary>
Public Class clsDepositCheck
    Public Property Deposit As String
    Public Property Playfield As String
    Public Property Coordinates As clsCoordinates
End Class
