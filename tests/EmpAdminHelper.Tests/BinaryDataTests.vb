Imports System.IO
Imports Eleon.Pda
Imports EmpAdminHelper.Sync
Imports Xunit

''' <summary>
''' Round trips of the binary formats: PDA data and faction data go through BinaryWriter and
''' BinaryReader, and a chat line goes through protobuf.
''' </summary>
Public Class BinaryDataTests

    ''' <summary>
    ''' The chapter touches each kind of field the PDA format holds: strings, lists of strings, a
    ''' Nothing list, nested rewards, repeat data, activation entries, a task with actions and its
    ''' signals, and a second task left blank.
    ''' </summary>
    <Fact>
    Public Sub Pda_WriteThenRead_KeepsChapterTaskAndAction()
        Dim task As New TaskData With {.TaskTitle = "Task",
            .Actions = New List(Of ActionData) From {New ActionData With {.ActionTitle = "Act", .Check = GameEventType.InventoryOpened}}}
        ' The signal is set after construction so that the checks below can see whether the three
        ' signals of a new task are separate objects.
        task.OnCompleteSignal.Type = BlockSignalType.On
        task.OnCompleteSignal.Name = "Door"
        Dim chapter As New ChapterData With {.ChapterTitle = "Chapter", .Description = "Desc",
            .Rewards = New List(Of RewardData) From {New RewardData With {.Item = "Ore", .Count = 2, .Faction = {"Raiders"}}},
            .RepeatConditions = New RepeatData With {.NumRepeats = 3, .NoReminder = True},
            .RewardedChaptersOnSkip = New List(Of String) From {"Next"},
            .PlayfieldTypes = Nothing,
            .Tasks = New List(Of TaskData) From {task, New TaskData()}}
        chapter.ChapterActivation.Add(New ChapterActivationData With {.Names = New List(Of String) From {"Base"}, .NoSkip = True})

        Using ms As New MemoryStream()
            Dim bw As New BinaryWriter(ms)
            Call New PdaData With {.Creator = "Admin", .Chapters = New List(Of ChapterData) From {chapter}}.Write(bw)
            ' The writer is flushed before the stream is rewound, so all written bytes are in the
            ' stream when it is read.
            bw.Flush()
            ms.Position = 0
            Dim back As New PdaData(New BinaryReader(ms))
            ' The reader must stop exactly at the end of the stream; a field that is written but
            ' not read, or read but not written, would leave it short or run it over.
            Assert.Equal(ms.Length, ms.Position)

            Assert.Equal("Admin", back.Creator)
            Dim c = back.Chapters.Single()
            Assert.Equal("Chapter", c.ChapterTitle)
            Assert.Equal("Raiders", c.Rewards(0).Faction.Single())
            ' NumRepeats is a Short, so the expected value is written as 3S for Assert.Equal to
            ' match its type.
            Assert.Equal(3S, c.RepeatConditions.NumRepeats)
            Assert.True(c.RepeatConditions.NoReminder)
            Assert.Equal("Next", c.RewardedChaptersOnSkip.Single())
            Assert.True(c.ChapterActivation.Single().NoSkip)
            ' The list flag keeps Nothing apart from an empty list.
            Assert.Null(c.PlayfieldTypes)
            ' Playfields was never set, and it reads back as an empty list, not Nothing.
            Assert.Empty(c.Playfields)

            ' A task saved with no title reads back with an empty one.
            Assert.Equal("", c.Tasks(1).TaskTitle)
            Dim t = c.Tasks(0)
            Assert.Equal(GameEventType.InventoryOpened, t.Actions.Single().Check)
            Assert.Equal("Door", t.OnCompleteSignal.Name)
            ' Editing one signal of a new task must not change the other two.
            Assert.Equal(BlockSignalType.Off, t.OnActivateSignal.Type)
            Assert.Equal(BlockSignalType.Off, t.OnDeactivateSignal.Type)
        End Using
    End Sub

    ''' <summary>
    ''' BinaryWriter writes an Int32 in 4 bytes, so a total of 5 bytes leaves 1 byte for the group.
    ''' </summary>
    <Fact>
    Public Sub FactionData_WriteThenRead_InFiveBytes()
        Using ms As New MemoryStream()
            Dim bw As New BinaryWriter(ms)
            Call New FactionData With {.Group = FactionGroup.Player, .Id = -12345}.Write(bw)
            bw.Flush()
            Assert.Equal(5L, ms.Length)
            ms.Position = 0
            Dim back As New FactionData()
            back.Read(New BinaryReader(ms))
            Assert.Equal(FactionGroup.Player, back.Group)
            ' A negative id comes back unchanged, so the id is written and read as a signed value.
            Assert.Equal(-12345, back.Id)
        End Using
    End Sub

    <Fact>
    Public Sub Chat_ProtobufRoundTrip_KeepsEveryField()
        ' The player id is larger than Int32 can hold, so this checks that the serialized field
        ' keeps all 64 bits.
        Dim chat As New sChat(New DateTime(2024, 5, 6, 7, 8, 9), "Fac", "Name", "Hi", "Hallo", "#FF0000", 1234567890123L, 3)
        Using ms As New MemoryStream()
            ProtoBuf.Serializer.Serialize(ms, chat)
            ms.Position = 0
            Dim back = ProtoBuf.Serializer.Deserialize(Of sChat)(ms)
            Assert.Equal(chat.Date, back.Date)
            Assert.Equal({"Fac", "Name", "Hi", "Hallo", "#FF0000"}, {back.Faction, back.Name, back.Text, back.Translation, back.Color})
            Assert.Equal(1234567890123L, back.PlayerID)
            Assert.Equal(3, back.Reciever)
        End Using
    End Sub

End Class
