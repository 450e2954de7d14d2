Imports RenleTro.GalaxyTrack.Sydarel.Core
Imports RenleTro.Logger

Namespace RenroVo.Sydarel.CoreUI
Public Class frmOptions

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub



#Region "Declarations"

    Private CoreUI As CoreUIClientControl

#End Region

#Region "Control Events"

    Protected Overrides Sub OnLoad(e As EventArgs)

        MyBase.OnLoad(e)

        ' Set the tooltips
        SetToolTips()

    End Sub

#End Region

#Region "Form/Control Events & Delegates"

#Region "Button Events"

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click

        If CanSave() Then
            AppLogger.LogMsgUncond(LogLevel.Warning, "CoreUIApplicatioFrom - LogOptionfrmOptionsn - Calling connections To Update Config", params:={})

            CoreUI = New CoreUIClientControl(App.Configuration.CoreEndpointName)


            ' Core's last argument is Integrated Security, the opposite of "Use SQL Login", sent as
            ' the string "True" or "False"; user and password are sent whatever its state.
            CoreUI.UpdateDBConfig(txtGalaxyTrackSQLDataSource.Text, txtGalaxyTrackInitialCatalog.Text, txtGalaxyTrackSqlUser.Text _
                            , txtGalaxyTrackSQLPassword.Text, CStr(Not chkGalaxyTrackUseSqlLogin.Checked))

            AppLogger.LogMsgUncond(LogLevel.Warning, "CoreUIApplicatioFrom - LogOptionfrmOptionsn - finished calling connections- Calling configuration write", params:={})
            ' The service update runs first; if it throws, the local configuration is not written
            ' and the dialog stays open.
            SaveConfiguration()

            Close()

        End If

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click

        Close()

    End Sub

#End Region

#Region "Settings"

    Private Sub SetToolTips()



    End Sub

    ''' <summary>
    ''' Always returns True, so OK always proceeds.
    ''' </summary>
    Private Function CanSave() As Boolean

        Return True

    End Function

    Private Sub SaveConfiguration()

        App.Configuration.Write()


    End Sub


#End Region

#Region "GalaxyTrack Database Function"


    Private Sub btnGalaxyTrackTestSqlConnectionString_Click(sender As Object, e As EventArgs) Handles btnGalaxyTrackTestSqlConnectionString.Click

        ' The entered settings are tried as they stand; any failure, a missing data source
        ' included, is reported rather than thrown.
        Dim builder As New System.Data.SqlClient.SqlConnectionStringBuilder()
        builder.DataSource = txtGalaxyTrackSQLDataSource.Text
        builder.InitialCatalog = txtGalaxyTrackInitialCatalog.Text
        builder.IntegratedSecurity = Not chkGalaxyTrackUseSqlLogin.Checked
        If chkGalaxyTrackUseSqlLogin.Checked Then
            builder.UserID = txtGalaxyTrackSqlUser.Text
            builder.Password = txtGalaxyTrackSQLPassword.Text
        End If
        builder.ConnectTimeout = 5
        ' Under Mono the open Core session leaves an ambient transaction on this thread; joining it
        ' would hold a transaction open on the database.
        builder.Enlist = False

        Try
            Using conn As New System.Data.SqlClient.SqlConnection(builder.ConnectionString)
                conn.Open()
            End Using
            MessageBox.Show(Me, "The database connection succeeded.", "Test Database Connection", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(Me, "The database connection failed: " & ex.Message.Split(ControlChars.Lf)(0).TrimEnd(), "Test Database Connection", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Sub

    Private Sub chkGalaxyTrackUseSqlLogin_CheckedChanged(sender As Object, e As EventArgs) Handles chkGalaxyTrackUseSqlLogin.CheckedChanged

        pnlGalaxyTrackSQLLogin.Enabled = chkGalaxyTrackUseSqlLogin.Checked

    End Sub

    Private Sub CoreUI_ConnectionStatusChanged(sender As Object, isConnected As Boolean)

        If InvokeRequired Then

            ' Status events can arrive off the UI thread, so the call is re-posted to the UI
            ' thread and this invocation returns without touching controls.
            BeginInvoke(New CoreUIClientControl.ConnectionStatusChangedDelegate(AddressOf CoreUI_ConnectionStatusChanged), New Object() {sender, isConnected})
            Return

        End If


    End Sub

#End Region

#End Region

End Class
End Namespace
