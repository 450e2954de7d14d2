Imports System.IO
Imports RenleTro.GalaxyTrack.Sydarel.Core
Imports RenroVo.Sydarel.CoreUI

''' <summary>
''' CoreUI's jobs, through its own classes in this process, against the running Core.
''' </summary>
Module CoreUITests

    ''' <summary>Runs first: App's Shared Sub New must meet the corrupt file.</summary>
    Public Sub ACorruptConfigIsBackedUpAndDefaultsRestored()
        ' Removes the config and every earlier backup (same name plus any suffix), so the count at
        ' the backup check sees only the backup made by this run.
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

        ' Reading App.Configuration is the first touch of App, so its Shared Sub New runs here and
        ' meets the corrupt file. Any earlier test that touched App would make this one pass or
        ' fail for the wrong reason.
        AreEqual("netPipe_CoreUI", App.Configuration.CoreEndpointName, "default endpoint")
        ' Backups match the config name, an underscore, today's date as yyyyMMdd, an underscore
        ' and any suffix. Exactly one is expected, which relies on the deletion loop above.
        Check(Directory.GetFiles(folder, "RenroVo.Sydarel.CoreUI.config.xml_" & Now.ToString("yyyyMMdd") & "_*").Length = 1, "the corrupt file is backed up under today's date")
        Check(File.ReadAllText(configFile).Contains("netPipe_CoreUI"), "a fresh file with defaults")
    End Sub

    Public Sub DBManagerAddsUpdatesAndDeletesStations()
        Dim stn As New StationMaster With {.Name = "STN-UI", .Description = "from CoreUI", .IPAddress = "127.0.0.1", .ActivationKey = "ACT-UI", .LicenseKey = "LIC-UI"}
        Dim watch As Stopwatch = Stopwatch.StartNew()
        ' The elapsed-time bound checks that the call does not block on Core. Whether Core has the
        ' station is checked separately by polling below.
        Check(DBManager.AddStation(stn, 0), "added")
        Check(watch.ElapsedMilliseconds < 5000, "AddStation returns at once")
        ' Reads the row through the Sql helper rather than DBManager, so the write is confirmed
        ' independently of the class under test.
        AreEqual("from CoreUI", Sql("SELECT Description FROM StationMaster WHERE Name = @n", "@n", "STN-UI"), "row written")
        Check(DBManager.GetStationList().Exists(Function(s) s.Name = "STN-UI" AndAlso s.ActivationKey = "ACT-UI"), "listed")
        WaitFor(Function() CoreStations().Contains("STN-UI"), 10, "Core's list has it")

        stn.Description = "edited"
        Check(DBManager.UpdateStation(stn), "updated")
        AreEqual("edited", Sql("SELECT Description FROM StationMaster WHERE Name = @n", "@n", "STN-UI"), "row changed")
        ' A name with no row must give False rather than succeed silently.
        Check(Not DBManager.UpdateStation(New StationMaster With {.Name = "NO-SUCH"}), "an unknown name is not updated")

        watch.Restart()
        Check(DBManager.DeleteStation("STN-UI"), "deleted")
        Check(watch.ElapsedMilliseconds < 5000, "DeleteStation returns at once")
        AreEqual(0, CInt(Sql("SELECT COUNT(*) FROM StationMaster WHERE Name = @n", "@n", "STN-UI")), "row gone")
        WaitFor(Function() Not CoreStations().Contains("STN-UI"), 10, "Core's list drops it")
        ' The row is already gone, so a second delete is expected to report False.
        Check(Not DBManager.DeleteStation("STN-UI"), "deleting again fails")
    End Sub

    Public Sub OptionsTestsTheEnteredSettingsAndItsLoginBoxEnablesThePanel()
        Using frm As New frmOptions()
            frm.Show()
            frm.txtGalaxyTrackSQLDataSource.Text = "127.0.0.1"
            frm.txtGalaxyTrackInitialCatalog.Text = "GalaxyTrack"
            frm.chkGalaxyTrackUseSqlLogin.Checked = True
            Check(frm.pnlGalaxyTrackSQLLogin.Enabled, "Use SQL Login enables the login panel")
            frm.txtGalaxyTrackSqlUser.Text = "sydarel"
            frm.txtGalaxyTrackSQLPassword.Text = "sydarel-pw"
            Dim said As New List(Of String)
            ' Each run clicks Test, records the text of the result box and dismisses it with OK.
            ' Because said grows in call order, said(0) to said(3) belong to the four runs in
            ' turn.
            Dim test As Action = Sub() Answering(Sub(box)
                                                     said.Add(MessageText(box))
                                                     box.DialogResult = DialogResult.OK
                                                 End Sub, AddressOf frm.btnGalaxyTrackTestSqlConnectionString.PerformClick)
            test()
            frm.txtGalaxyTrackSQLPassword.Text = "wrong"
            test()
            frm.txtGalaxyTrackSQLDataSource.Text = ""
            test()
            ' Exactly three means one box per click, with no extra boxes from a single test.
            AreEqual(3, said.Count, "results shown")
            Check(said(0).Contains("succeeded"), "a good connection: " & said(0))
            Check(said(1).Contains("failed"), "a wrong password: " & said(1))
            Check(said(2).Contains("failed"), "no data source: " & said(2))
            frm.chkGalaxyTrackUseSqlLogin.Checked = False
            Check(Not frm.pnlGalaxyTrackSQLLogin.Enabled, "the panel follows the box")
            ' Integrated security fails inside Mono's client with a long message: only its first line is shown.
            frm.txtGalaxyTrackSQLDataSource.Text = "127.0.0.1"
            test()
            ' A long error in this case must be cut to its first line, so no line feed may be left
            ' in the shown text.
            Check(said(3).Contains("failed") AndAlso Not said(3).Contains(vbLf), "integrated security, one line: " & said(3))
        End Using
    End Sub

    Public Sub OptionsOKSendsTheSettingsToCoreAndCancelSendsNothing()
        Dim coreConfig As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                                                "RenroVo", "GalaxyTrack Sydarel Core", "RenroVo.Sydarel.Core.config.xml")
        Dim uiConfig As String = Path.Combine(AppData.AppDataPaths.GetAppDataPath(), "RenroVo.Sydarel.CoreUI.config.xml")
        ' Core's config is restored in Finally, so later tests keep running against the settings
        ' Core started with.
        Dim before As String = File.ReadAllText(coreConfig)
        Try
            ' Cancel runs first, so comparing with before still reflects an untouched file. The
            ' CoreUI config is deleted on each pass, so its presence shows what this button alone
            ' wrote.
            For Each button As String In {"Cancel", "OK"}
                File.Delete(uiConfig)
                Dim frm As New frmOptions()
                frm.Show()
                frm.txtGalaxyTrackSQLDataSource.Text = "127.0.0.1,1433"
                frm.txtGalaxyTrackInitialCatalog.Text = "GalaxyTrack"
                frm.chkGalaxyTrackUseSqlLogin.Checked = True
                frm.txtGalaxyTrackSqlUser.Text = "sydarel"
                frm.txtGalaxyTrackSQLPassword.Text = "sydarel-pw"
                If button = "OK" Then frm.btnOK.PerformClick() Else frm.btnCancel.PerformClick()
                Check(Not frm.Visible, button & " closes the dialog")
                ' For Cancel the expected value is False, meaning neither Core's config nor
                ' CoreUI's may change.
                AreEqual(button = "OK", File.ReadAllText(coreConfig) <> before, button & " changes Core's config")
                AreEqual(button = "OK", File.Exists(uiConfig), button & " writes CoreUI's config")
            Next
            Dim written As String = File.ReadAllText(coreConfig)
            Check(written.Contains("value=""127.0.0.1,1433"""), "data source written")
            Check(written.Contains("""SQLGalaxyTrackIntegratedSecurity"" value=""False"""), "a SQL login, not Integrated Security")
            ' Neither the password nor the plain user value may appear in the written config.
            Check(Not written.Contains("sydarel-pw") AndAlso Not written.Contains("value=""sydarel"""), "login encrypted")
            ' A status call through Core must still succeed after the new settings are written.
            ' This shows the written connection settings still reach the database.
            Check(Not StationService().SetStationStatus(LogOnStation(), New StationStatus()).IsError, "Core still reaches its database")
        Finally
            File.WriteAllText(coreConfig, before)
        End Try
    End Sub

    ''' <summary>Answers each modal dialog the action opens, from a timer on this (the UI) thread.</summary>
    Friend Sub Answering(answer As Action(Of Form), action As Action)
        ' While action() is blocked inside a modal dialog's own message loop, Tick still fires
        ' every 200 ms. Each tick answers every form that is modal at that moment. Disposing the
        ' timer stops it once action returns.
        Using timer As New Timer With {.Interval = 200}
            AddHandler timer.Tick, Sub()
                                       ' ToList takes a snapshot, because answering a dialog can
                                       ' close it and change OpenForms during the loop.
                                       For Each dialog As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                                           answer(dialog)
                                       Next
                                   End Sub
            timer.Start()
            action()
        End Using
    End Sub

    ''' <summary>The text of one of Mono's message boxes.</summary>
    Friend Function MessageText(box As Form) As String
        ' Depends on a private field of Mono's message box form. If that field is absent, GetField
        ' returns Nothing and the call fails with a NullReferenceException.
        Return CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
    End Function

End Module

''' <summary>
''' The main window, run last against a Core started afresh: under Mono, once a session that has
''' taken callbacks ends, Core's listener may take a later connection from the same process for
''' that session's and never answer it.
''' </summary>
Module MainWindowTests

    Public Sub TheMainWindowShowsStationsLiveChangesThemAndKeepsItsPlace()
        ' Set before the form is created, so these checks show what frmMain reads when it opens.
        App.Configuration.Bounds = New Rectangle(40, 30, 900, 500)
        App.Configuration.KeepWindowOnTop = True
        Dim frm As New frmMain()
        frm.Show()
        AreEqual(New Rectangle(40, 30, 900, 500), frm.Bounds, "bounds restored")
        Check(frm.TopMost, "kept on top")
        Check(frm.lvwStations.Items.ContainsKey(Station), "stations listed")
        Check(frm.lblDatabaseStatus.Text.Contains("Ok"), "database status: " & frm.lblDatabaseStatus.Text)

        Dim token As String = LogOnStation()
        ' Setting not-running first gives a known state, so the running status that follows is a
        ' real change that Core must report back.
        StationService().SetStationStatus(token, New StationStatus With {.IsEnabled = True, .IsRunning = False})
        StationService().SetStationStatus(token, New StationStatus With {.IsEnabled = True, .IsRunning = True})
        WaitFor(Function()
                    ' DoEvents lets the form handle pending updates on this thread between polls.
                    ' Without it, the list could not refresh while the test waits.
                    Application.DoEvents()
                    Return frm.lvwStations.Items(Station).SubItems(frm.colRunning.Index).Text = "Yes"
                End Function, 10, "the status change shown")

        Dim entry As Action(Of Form) = Sub(dialog)
                                           Dim stationDialog As frmStation = CType(dialog, frmStation)
                                           stationDialog.txtName.Text = "STN-MAIN"
                                           ' The same handler serves both dialogs: a read-only
                                           ' name box marks the edit dialog, so the description
                                           ' written shows which dialog ran.
                                           stationDialog.txtDescription.Text = If(stationDialog.txtName.ReadOnly, "edited in the window", "added in the window")
                                           stationDialog.btnOK.PerformClick()
                                       End Sub
        Answering(entry, AddressOf frm.btnAdd.PerformClick)
        AreEqual("added in the window", Sql("SELECT Description FROM StationMaster WHERE Name = @n", "@n", "STN-MAIN"), "added")
        frm.lvwStations.Items("STN-MAIN").Selected = True
        Answering(entry, AddressOf frm.btnEdit.PerformClick)
        AreEqual("edited in the window", Sql("SELECT Description FROM StationMaster WHERE Name = @n", "@n", "STN-MAIN"), "edited")
        frm.lvwStations.Items("STN-MAIN").Selected = True
        ' Answers the delete confirmation with Yes, so the row is removed.
        Answering(Sub(confirm) confirm.DialogResult = DialogResult.Yes, AddressOf frm.btnDelete.PerformClick)
        AreEqual(0, CInt(Sql("SELECT COUNT(*) FROM StationMaster WHERE Name = @n", "@n", "STN-MAIN")), "deleted")
        Check(Not frm.lvwStations.Items.ContainsKey("STN-MAIN"), "gone from the list")

        ' Closing is what saves the bounds, both to App.Configuration and to CoreUI's config file,
        ' in the "60, 50, 800, 450" text form that the last check expects.
        frm.Bounds = New Rectangle(60, 50, 800, 450)
        frm.Close()
        AreEqual(New Rectangle(60, 50, 800, 450), App.Configuration.Bounds, "bounds saved")
        Check(File.ReadAllText(Path.Combine(AppData.AppDataPaths.GetAppDataPath(), "RenroVo.Sydarel.CoreUI.config.xml")).Contains("60, 50, 800, 450"), "bounds written")
    End Sub

End Module
