Imports System.ComponentModel
Imports WELLEVAN
Imports Xunit

''' <summary>
''' The callers name several enum members under other spellings. An alias must carry the number of
''' the member it means (the numbers are stored and exchanged), and where that member has a display
''' text the alias must show the same text, since ToString may pick either name.
''' </summary>
Public Class EnumTests

    ''' <summary>
    ''' Convert.ToInt32 takes the enum's number whatever its underlying type. Equal numbers make the
    ''' alias and the member one value.
    ''' </summary>
    Private Shared Sub Same(Used As [Enum], Meant As [Enum])
        Assert.Equal(Convert.ToInt32(Meant), Convert.ToInt32(Used))
    End Sub

    <Fact>
    Public Sub Aliases_EqualTheMemberTheyMean()
        ' Each pair gives the alias first and the member it stands for second.
        Same(Sync.eDataExchange.Playfield_Log, Sync.eDataExchange.PlayfieldLog)
        Same(Sync.eDataExchange.ePlayfield_Log, Sync.eDataExchange.PlayfieldLog)
        Same(Sync.eDataExchange.Structure_Log, Sync.eDataExchange.StructureLog)
        Same(Sync.eDataExchange.eChatBot_Log, Sync.eDataExchange.ChatBotLog)
        Same(Sync.eDataExchange.ePlayerWarning_Log, Sync.eDataExchange.PlayerWarnings)
        Same(Sync.eDataExchange.eCoordinates_Log, Sync.eDataExchange.CoordinateLog)
        Same(Sync.eDataExchange.All_Files, Sync.eDataExchange.CrossServerWarp_Config)
        Same(Sync.eDataExchange.FactionActivityData, Sync.eDataExchange.FactionActivity)
        Same(Sync.eDataExchange.GetStructures, Sync.eDataExchange.Structures)
        Same(Sync.eDataExchange.PlayerAchievement, Sync.eDataExchange.PlayerAchievements)
        Same(Sync.eServerOption.EmergencyShutDown, Sync.eServerOption.Stop_Now)
        Same(Sync.eServerOption.EmergencyRestartServer, Sync.eServerOption.Restart_Now)
        Same(eTCPAntwortResult.Success, eTCPAntwortResult.Ok)
        Same(eTCPAntwortResult.Acknowledge, eTCPAntwortResult.Ok)
        Same(eTimetableAction.StopServerCrashcount, eTimetableAction.ServerStopSubActions_Direct)
        Same(eTimetableAction.CrashAndRestartServer, eTimetableAction.ServerRestart_Direct)
        Same(eTimetable_Wiederholung.Einmalig, eTimetable_Wiederholung.Specific_Time)
        Same(eEntities.Structure, eEntities.Structures)
        Same(eOwnership.The_World__, eOwnership.Pirates)
        Same(eOwnership.Kein_Owner, eOwnership.None)
        Same(ePlayfieldLogAction.Leave_Server, ePlayfieldLogAction.Logout)
        Same(eWipeOption.Ground, eWipeOption.terrain)
        Same(eOffline_Job_Action.Chat, eOffline_Job_Action.Message_Player)
        Same(eStructureActivityType.Change, eStructureActivityType.Faction_Changed)
    End Sub

    <Fact>
    Public Sub Aliases_ShowTheTextOfTheMemberTheyMean()
        ' An alias shares its number with the member it means, so GetEnumDescription returns that
        ' member's text. The last check shows that the enum's TypeDescriptor converter gives the
        ' same text.
        Assert.Equal("Direct Server Start", EnumTypeConverter.GetEnumDescription(eTimetableAction.StartGame))
        Assert.Equal("Daily at", EnumTypeConverter.GetEnumDescription(eTimetable_Wiederholung.Täglich))
        Assert.Equal("Faction changed", EnumTypeConverter.GetEnumDescription(eStructureActivityType.ChangedFaction))
        Assert.Equal("Destroyed", EnumTypeConverter.GetEnumDescription(eStructureActivityType.Destroy))
        Assert.Equal("Send message to player", TypeDescriptor.GetConverter(GetType(eOffline_Job_Action)).ConvertToString(eOffline_Job_Action.Chat))
    End Sub

    <Fact>
    Public Sub DescriptionOfAnAliasedMember_GivesItsValue()
        ' "daily at" in lower case still finds Daily_At, so the description match ignores case.
        ' The second argument is an unrelated member of the same enum, and the result is the
        ' member the description belongs to.
        Assert.Equal(eTimetable_Wiederholung.Daily_At, EnumTypeConverter.GetEnumFromDescription("daily at", eTimetable_Wiederholung.Täglich))
        Assert.Equal(eStructureActivityType.Name_Changed, EnumTypeConverter.GetEnumFromDescription("Name changed", eStructureActivityType.None))
        Assert.Equal(eStructureActivityType.Destroyed, EnumTypeConverter.GetEnumFromDescription("Destroyed", eStructureActivityType.None))
        Assert.Equal(eTimetableAction.ServerStart_Direct, EnumTypeConverter.GetEnumFromDescription("Direct Server Start", eTimetableAction.AutoChat))
    End Sub

End Class
