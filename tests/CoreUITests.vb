Imports System.IO
Imports RenleTro.GalaxyTrack.Sydarel.Core
Imports RenroVo.Sydarel.CoreUI

''' <summary>
''' CoreUI's jobs, through its own classes in this process, against the running Core.
''' </summary>
Module CoreUITests

    ''' <summary>Runs first: App's Shared Sub New must meet the corrupt file.</summary>
    Public Sub ACorruptConfigIsBackedUpAndDefaultsRestored()
        Dim folder As String = AppData.AppDataPaths.GetAppDataPath()
        Dim configFile As String = Path.Combine(folder, "RenroVo.Sydarel.CoreUI.config.xml")
        Directory.CreateDirectory(folder)
        For Each old As String In Directory.GetFiles(folder, "RenroVo.Sydarel.CoreUI.config.xml*")
            File.Delete(old)
        Next
        ' Well-formed, but a value that can't be read: the settings provider throws on it.
        File.WriteAllText(configFile, "<?xml version=""1.0""?><configuration><configSections><section name=""AppConfig"" " &
            "type=""System.Configuration.NameValueSectionHandler,System"" /></configSections>" &
            "<AppConfig><add key=""WindowState"" value=""Sideways"" /></AppConfig></configuration>")

        AreEqual("netPipe_CoreUI", App.Configuration.CoreEndpointName, "default endpoint")
        Check(Directory.GetFiles(folder, "RenroVo.Sydarel.CoreUI.config.xml_*").Length = 1, "the corrupt file is backed up")
        Check(File.ReadAllText(configFile).Contains("netPipe_CoreUI"), "a fresh file with defaults")
    End Sub

    Public Sub DBManagerAddsUpdatesAndDeletesStations()
        Dim stn As New StationMaster With {.Name = "STN-UI", .Description = "from CoreUI", .IPAddress = "127.0.0.1", .ActivationKey = "ACT-UI", .LicenseKey = "LIC-UI"}
        Dim watch As Stopwatch = Stopwatch.StartNew()
        Check(DBManager.AddStation(stn, 0), "added")
        Check(watch.ElapsedMilliseconds < 5000, "AddStation returns at once")
        AreEqual("from CoreUI", Sql("SELECT Description FROM StationMaster WHERE Name = 'STN-UI'"), "row written")
        Check(DBManager.GetStationList().Exists(Function(s) s.Name = "STN-UI" AndAlso s.ActivationKey = "ACT-UI"), "listed")
        WaitFor(Function() CoreStations().Contains("STN-UI"), 10, "Core's list has it")

        stn.Description = "edited"
        Check(DBManager.UpdateStation(stn), "updated")
        AreEqual("edited", Sql("SELECT Description FROM StationMaster WHERE Name = 'STN-UI'"), "row changed")
        Check(Not DBManager.UpdateStation(New StationMaster With {.Name = "NO-SUCH"}), "an unknown name is not updated")

        watch.Restart()
        Check(DBManager.DeleteStation("STN-UI"), "deleted")
        Check(watch.ElapsedMilliseconds < 5000, "DeleteStation returns at once")
        AreEqual(0, CInt(Sql("SELECT COUNT(*) FROM StationMaster WHERE Name = 'STN-UI'")), "row gone")
        WaitFor(Function() Not CoreStations().Contains("STN-UI"), 10, "Core's list drops it")
        Check(Not DBManager.DeleteStation("STN-UI"), "deleting again fails")
    End Sub

    Public Sub UpdateDBConfigWritesCoresConfigWithTheLoginEncrypted()
        Dim coreConfig As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                                                  "RenroVo", "GalaxyTrack Sydarel Core", "RenroVo.Sydarel.Core.config.xml")
        Dim before As String = File.ReadAllText(coreConfig)
        Try
            Dim control As New CoreUIClientControl("netPipe_CoreUI")
            control.UpdateDBConfig("127.0.0.1,1433", "GalaxyTrack", "sydarel", "sydarel-pw", "False")
            Dim written As String = File.ReadAllText(coreConfig)
            Check(written.Contains("value=""127.0.0.1,1433"""), "data source written")
            Check(Not written.Contains("sydarel-pw") AndAlso Not written.Contains("value=""sydarel"""), "login encrypted")
            ' Core goes on with the new settings.
            Check(Not StationService().SetStationStatus(LogOnStation(), New StationStatus()).IsError, "Core still reaches its database")
        Finally
            File.WriteAllText(coreConfig, before)
        End Try
    End Sub

End Module
