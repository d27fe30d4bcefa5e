''' <summary>
''' Numbers the fields in declaration order with no explicit values, from Header at 0 to Ende at 58.
''' Ende equals the count of members before it, so it can size an array or bound a loop over them.
''' Inserting, removing or moving a member shifts the number of every member after it.
''' </summary>
Public Enum eSp_Aufbau
  Header
  Version
  EntityId
  sectorCoordSolarSystem
  sectorCoordStarterSolarSystem
  PlayfieldName
  Start_PlayfieldName
  UnknownAndNew_1
    FactionGroup
    FactionId
    DontUse_0
    LastTickTimeOnline
    LastOnline
    TimePlayed
    DontUse_1
    DontUse_2
    DontUse_3
    DontUse_4
    JetPackOn
    HelmetOn
    IsDead
    selectedInventorySlot
    spawnpointsCount
    DontUse_29
    DontUse_30
    DontUse_30a
    droppedBackpackPlayfield
    droppedBackpackPos
    PlayerKills
    EnemyKills
    Death
    Score
    Credits
    Toolbar
    Backpack
    UnknownAndNew_2
    HasConnectedToolbar
    ConnectedToolbar
    Version_2
    DontUse_5
    PlayerName
    DontUse_6
    DontUse_7
    DontUse_34
    DontUse_8
    DontUse_9
    DontUse_10
    DontUse_11
    DontUse_12
    DontUse_13
    pos1
    rot1
    rot2
    DontUse_14
    Origin_ID
    FactionGroup_2
    FactionID_2
    FactionRole
    Ende
End Enum
