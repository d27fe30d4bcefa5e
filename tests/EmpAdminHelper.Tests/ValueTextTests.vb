Imports System.ComponentModel
Imports WELLEVAN
Imports Xunit

Public Class ValueTextTests

    <Fact>
    Public Sub Vector3_TextAndList_RoundTrip()
        ' Parsing splits on commas and tolerates the spaces around each number, including a
        ' leading minus sign.
        Dim v = EAH_Vector3.FromString("1, -2, 3")
        Assert.Equal({1, -2, 3}, v.ToListOfInteger())
        ' Formatting joins the parts with a comma and a space, so rebuilding from the list gives
        ' back the exact input text.
        Assert.Equal("1, -2, 3", EAH_Vector3.FromListOfInteger(v.ToListOfInteger()).ToString())
    End Sub

    <Fact>
    Public Sub Vector3_MissingOrBadParts_StayZero()
        ' A part that is not a number becomes 0 but keeps its place, so 6 still lands in the third
        ' slot.
        Assert.Equal("4, 0, 6", EAH_Vector3.FromString("4, x, 6").ToString())
        Assert.Equal("4, 0, 0", EAH_Vector3.FromString("4").ToString())
        Assert.Equal("7, 8, 0", EAH_Vector3.FromListOfInteger(New List(Of Integer) From {7, 8}).ToString())
        ' A Nothing list gives the zero vector instead of throwing.
        Assert.Equal("0, 0, 0", EAH_Vector3.FromListOfInteger(Nothing).ToString())
    End Sub

    <Fact>
    Public Sub EnumText_DescriptionToValueAndBack()
        Assert.Equal("Turned on", EnumTypeConverter.GetEnumDescription(eStructureActivityType.Turned_On))
        Assert.Equal("Destroyed", EnumTypeConverter.GetEnumDescription(eStructureActivityType.Destroyed))
        ' The converter that TypeDescriptor finds for this enum must also produce the description,
        ' not the member name.
        Assert.Equal("Turned on", TypeDescriptor.GetConverter(GetType(eStructureActivityType)).ConvertToString(eStructureActivityType.Turned_On))
        ' Matching ignores case, so "TURNED ON" still finds Turned_On.
        Assert.Equal(eStructureActivityType.Turned_On, EnumTypeConverter.GetEnumFromDescription("TURNED ON", eStructureActivityType.None))
        Assert.Equal(eSectorIcon.Kite, EnumTypeConverter.GetEnumFromDescription("kite", eSectorIcon.No))
    End Sub

    <Fact>
    Public Sub EnumText_DescriptionHidesName_UnknownGivesNothing()
        ' Only descriptions are matched, so the bare member name returns Nothing.
        Assert.Null(EnumTypeConverter.GetEnumFromDescription("Turned_On", eStructureActivityType.None))
        Assert.Null(EnumTypeConverter.GetEnumFromDescription("Hexagonal", eSectorIcon.No))
    End Sub

End Class
