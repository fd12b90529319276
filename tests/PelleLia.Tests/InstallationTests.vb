<Collection("StandIns")>
Public Class InstallationTests
    Public Sub New()
        If IO.Directory.Exists(StandIns.InstalledFolder) Then
            IO.Directory.Delete(StandIns.InstalledFolder, True)
        End If
        ' An empty folder makes DefaultManifest use the server's addins/ URL and makes
        ' Update_IfLocalInstall return at once.
        Global.PelleLia.My.Settings.LocalInstall_Folder = ""
    End Sub

    Private Shared Function InstalledManifest(fileName As String) As String
        Return IO.File.ReadAllText(IO.Path.Combine(StandIns.InstalledFolder, fileName))
    End Function

    <Fact>
    Public Sub DownloadsTheNewestVersionByNumber()
        Dim updateFiles As List(Of String) = UpdateManager.DownloadLatestUpdates(New List(Of String)({"Core"}))

        Assert.Contains("version=""1.10.0.0""", IO.File.ReadAllText(updateFiles.Single()))
    End Sub

    <Fact>
    Public Sub InstallsDownloadedAndDefaultManifestsAndRefusesAMissingOne()
        VSTO_Installation.Install_Word(UpdateManager.DownloadLatestUpdates(New List(Of String)({"Word"})).Single(), True)
        VSTO_Installation.Install_Excel(Nothing, True)

        Assert.Contains("Evrinix.Word.vsto", InstalledManifest("Word.vsto"))
        Assert.Contains("Evrinix.Excel.vsto", InstalledManifest("Excel.vsto"))
        Assert.ThrowsAny(Of Exception)(Sub() VSTO_Installation.Install_ShellFpc(IO.Path.Combine(StandIns.Folder, "missing.vsto"), True))
    End Sub

    <Fact>
    Public Sub AccountMetadataKeepsTheKeysOfBothCalls()
        Dim metadataFile As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
                                                     "Evrinix", "AccountMetadata.txt")
        ' SaveAccountMetadata merges into any existing file, so a leftover file would add its
        ' lines to the asserted result.
        If IO.File.Exists(metadataFile) Then
            IO.File.Delete(metadataFile)
        End If

        UpdateManager.SaveAccountMetadata(New Dictionary(Of String, String) From {{"AccountId", "1001"}})
        UpdateManager.SaveAccountMetadata(New Dictionary(Of String, String) From {{"Products", "Excel Addin|Word Addin"}})

        Assert.Equal({"AccountId=1001", "Products=Excel Addin|Word Addin"}, IO.File.ReadAllLines(metadataFile))
    End Sub

    <Fact>
    Public Sub LocalInstallReinstallsRecordedAddinsFromItsFolderOnly()
        Global.PelleLia.My.Settings.Installed_Excel = True
        Global.PelleLia.My.Settings.Installed_Word = False
        ' No local folder is set, so nothing is installed and the Installed folder is never
        ' created.
        ClickOnce_Local_Install.Update_IfLocalInstall()
        Assert.False(IO.Directory.Exists(StandIns.InstalledFolder))

        Dim localFolder As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "EvrinixLocalInstall")).FullName
        ' Bumping the version shows that the installed copy came from the local folder and not
        ' from the server.
        IO.File.WriteAllText(IO.Path.Combine(localFolder, "Excel.vsto"),
                             IO.File.ReadAllText(IO.Path.Combine(StandIns.Folder, "data", "addins", "Excel.vsto")).Replace("1.0.0.0", "2.0.0.0"))
        Global.PelleLia.My.Settings.LocalInstall_Folder = localFolder
        ClickOnce_Local_Install.Update_IfLocalInstall()

        Assert.Equal({"Excel.vsto"}, IO.Directory.GetFiles(StandIns.InstalledFolder).Select(AddressOf IO.Path.GetFileName))
        Assert.Contains("version=""2.0.0.0""", InstalledManifest("Excel.vsto"))
    End Sub
End Class
