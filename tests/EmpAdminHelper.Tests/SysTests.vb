Imports System.IO
Imports EmpAdminHelper.Sys
Imports Xunit

''' <summary>The tool's start and stop, and its text tables.</summary>
<Collection("Store")>
Public Class SysTests
    Inherits TempStore

    <Fact>
    Public Sub InitTool_MakesStoresAndDefaultConfig_AndSeesAnotherInstance()
        ' Removes any data folder first, so Init_Tool has to create the database file and the
        ' default settings itself.
        If Directory.Exists(Sys.Path_Data) Then Directory.Delete(Sys.Path_Data, True)
        Dim Errors As New List(Of EAH_Exception)
        ' Starts as True, so the assert below shows that Init_Tool cleared it when no other holder
        ' had the lock file.
        Dim Another As Boolean = True
        Try
            ' The callback gathers the errors Init_Tool reports; a Log.Log warning reaches this
            ' list through it.
            Assert.True(Sys.Init_Tool(Another, Sub(l) Errors.AddRange(l)))
            Assert.False(Another)
            Assert.True(File.Exists(Sys.Path_Data & "EAH_Dat.db"))
            Assert.Equal(eSyncType.None, Sys.DStore.Config.Sync_Type)
            Using da As New Setting_DataAccess
                Assert.NotEmpty(da.GetAll)
            End Using
            Log.Log("seen by the window", Log.eTyp.Warning)
            Assert.Equal("seen by the window", Errors.Single().Text)
            ' The lock file can only be opened with FileShare.None below once this DeInit has let
            ' go of it.
            Sys.DeInit(True)

            ' Another instance holds the stores: this one starts, but knows it.
            Using Other As New FileStream(Sys.Path_Data & "EAH.lock", FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                ' Init_Tool still returns True while the lock file is held exclusively elsewhere;
                ' only the Another flag reports that holder.
                Assert.True(Sys.Init_Tool(Another, Sub(l) Errors.AddRange(l)))
                Assert.True(Another)
                Sys.DeInit(True)
            End Using
        Finally
            ' Runs even after a failed assert, so the stores are released before the data folder
            ' is deleted.
            Sys.DeInit(False)
            Directory.Delete(Sys.Path_Data, True)
        End Try
    End Sub

    <Fact>
    Public Sub Texts_ComeFromTheTranslationFile_ElseTheName()
        Dim FileName = Sys.Path_Config & "Translation.txt"
        Directory.CreateDirectory(Sys.Path_Config)
        Try
            ' The second key has an empty value, and the test expects the entry's name back
            ' instead of an empty text.
            File.WriteAllText(FileName, "Chatbot_Command_Error=Fehler {0}" & vbLf & "Daten_laden_Exception=")
            Assert.Equal("Fehler {0}", Sys.GetTranslation(eTranslation_Entry.Chatbot_Command_Error))
            Assert.Equal("Daten_laden_Exception", Language.GetText(Language.eTexts.Daten_laden_Exception))
            ' The file has no Events_Exported line, so LangHelper returns the key's name.
            Assert.Equal("Events_Exported", LangHelper.GetL(LangHelper.LangKey.Events_Exported))
        Finally
            File.Delete(FileName)
        End Try
    End Sub
End Class
