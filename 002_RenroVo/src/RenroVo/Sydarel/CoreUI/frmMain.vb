Namespace RenroVo.Sydarel.CoreUI
''' <summary>
''' The stations with their live status, and the database status. The station rows come from
''' DBManager; the live status comes from the form's own session with Core, on which Core then
''' sends its callbacks.
''' </summary>
Public Class frmMain

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

#Region "Declarations"

    Private Const CORE_NOT_REACHABLE As String = "Core not reachable"

    ''' <summary>
    ''' Kept open for the life of the form: Core's callbacks travel on its session.
    ''' </summary>
    Private mCoreClient As CoreUIClient
    Private WithEvents mCallbackHandler As New CoreUICallbackHandler()

#End Region

#Region "Form Events"

    Protected Overrides Sub OnLoad(e As EventArgs)

        MyBase.OnLoad(e)

        If App.Configuration.Bounds.Width > 0 AndAlso App.Configuration.Bounds.Height > 0 Then
            Bounds = App.Configuration.Bounds
        End If
        WindowState = App.Configuration.WindowState
        TopMost = App.Configuration.KeepWindowOnTop

        LoadStations()

    End Sub

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)

        MyBase.OnFormClosing(e)

        ' A minimized or maximized window keeps its normal size in RestoreBounds.
        App.Configuration.Bounds = If(WindowState = FormWindowState.Normal, Bounds, RestoreBounds)
        App.Configuration.WindowState = WindowState
        App.Configuration.KeepWindowOnTop = TopMost
        App.Configuration.Write()

        CloseCoreClient()

    End Sub

#End Region

#Region "Button Events"

    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click

        Using dlg As New frmStation(Nothing)
            If dlg.ShowDialog(Me) = DialogResult.OK Then
                Dim ok As Boolean = DBManager.AddStation(dlg.Station, 0)
                LoadStations()
                If Not ok Then ShowFailure("The station could not be added.")
            End If
        End Using

    End Sub

    Private Sub btnEdit_Click(sender As Object, e As EventArgs) Handles btnEdit.Click

        If lvwStations.SelectedItems.Count = 0 Then Return

        Using dlg As New frmStation(CType(lvwStations.SelectedItems(0).Tag, StationMaster))
            If dlg.ShowDialog(Me) = DialogResult.OK Then
                Dim ok As Boolean = DBManager.UpdateStation(dlg.Station)
                LoadStations()
                If Not ok Then ShowFailure("The station could not be updated.")
            End If
        End Using

    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click

        If lvwStations.SelectedItems.Count = 0 Then Return

        Dim name As String = lvwStations.SelectedItems(0).Name
        If MessageBox.Show(Me, String.Format("Delete station {0}?", name), Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            Dim ok As Boolean = DBManager.DeleteStation(name)
            LoadStations()
            If Not ok Then ShowFailure("The station could not be deleted.")
        End If

    End Sub

    Private Sub btnOptions_Click(sender As Object, e As EventArgs) Handles btnOptions.Click

        Using frm As New frmOptions()
            frm.ShowDialog(Me)
        End Using

    End Sub

    Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click

        LoadStations()

    End Sub

#End Region

#Region "Core Callbacks"

    Private Sub mCallbackHandler_StationChanged(EventType As StationEventType, StnInfo As StationInfo) Handles mCallbackHandler.StationChanged

        If InvokeRequired Then

            ' Callbacks arrive on a WCF thread, so the call is re-posted to the UI thread. Once the
            ' form is gone there is nothing to show.
            If IsHandleCreated AndAlso Not IsDisposed Then
                BeginInvoke(New StationChangedDelegate(AddressOf mCallbackHandler_StationChanged), New Object() {EventType, StnInfo})
            End If
            Return

        End If

        If EventType = StationEventType.Removed Then
            lvwStations.Items.RemoveByKey(StnInfo.StnMaster.Name)
        Else
            ShowStationInfo(StnInfo)
        End If

    End Sub

    Private Sub mCallbackHandler_DatabaseConnectionStateChanged(state As ServiceStatus) Handles mCallbackHandler.DatabaseConnectionStateChanged

        If InvokeRequired Then

            If IsHandleCreated AndAlso Not IsDisposed Then
                BeginInvoke(New ServiceStateChangedDelegate(AddressOf mCallbackHandler_DatabaseConnectionStateChanged), New Object() {state})
            End If
            Return

        End If

        ShowDatabaseStatus(state)

    End Sub

#End Region

#Region "Station List"

    ''' <summary>
    ''' Reloads the stations from the database, then merges in Core's live status.
    ''' </summary>
    Private Sub LoadStations()

        Dim stations As List(Of StationMaster) = DBManager.GetStationList()

        lvwStations.BeginUpdate()
        lvwStations.Items.Clear()
        If stations IsNot Nothing Then
            For Each stn As StationMaster In stations
                AddStationItem(stn)
            Next
        End If
        lvwStations.EndUpdate()

        LoadLiveStatus()

    End Sub

    ''' <summary>
    ''' Asks Core for every station's status and the database status on the form's own client,
    ''' which opens the session the callbacks use. A client that is not open (never opened, or
    ''' dropped by Core) is replaced first.
    ''' </summary>
    Private Sub LoadLiveStatus()

        Try
            If mCoreClient Is Nothing OrElse mCoreClient.State <> System.ServiceModel.CommunicationState.Opened Then
                CloseCoreClient()
                mCoreClient = New CoreUIClient(New System.ServiceModel.InstanceContext(mCallbackHandler), App.Configuration.CoreEndpointName)
            End If

            For Each info As StationInfo In mCoreClient.GetAllStations()
                ShowStationInfo(info)
            Next
            For Each state As ServiceStatus In mCoreClient.GetDatabaseStatus()
                ShowDatabaseStatus(state)
            Next
        Catch ex As Exception
            CloseCoreClient()
            lblDatabaseStatus.Text = CORE_NOT_REACHABLE
        End Try

    End Sub

    Private Sub CloseCoreClient()

        If mCoreClient IsNot Nothing Then
            mCoreClient.Close()
            mCoreClient = Nothing
        End If

    End Sub

    Private Function AddStationItem(stn As StationMaster) As ListViewItem

        Dim item As New ListViewItem(New String() {stn.Name, stn.Description, stn.IPAddress, stn.ActivationKey,
                                                   If(String.IsNullOrEmpty(stn.LicenseKey), "No", "Yes"), "", "", "", ""})
        ' The Name is the key: Core matches stations by Name.
        item.Name = stn.Name
        item.Tag = stn
        lvwStations.Items.Add(item)
        Return item

    End Function

    ''' <summary>
    ''' Shows a station's live status in its row; a station not yet listed gets a row of its own.
    ''' </summary>
    Private Sub ShowStationInfo(info As StationInfo)

        Dim item As ListViewItem = lvwStations.Items(info.StnMaster.Name)
        If item Is Nothing Then item = AddStationItem(info.StnMaster)

        item.SubItems(colOnLine.Index).Text = YesNo(info.StnStatus.IsOnLine)
        item.SubItems(colEnabled.Index).Text = YesNo(info.StnStatus.IsEnabled)
        item.SubItems(colRunning.Index).Text = YesNo(info.StnStatus.IsRunning)
        If String.IsNullOrEmpty(info.LastTransaction) Then
            item.SubItems(colLastTransaction.Index).Text = ""
        Else
            item.SubItems(colLastTransaction.Index).Text = String.Format("{0:G}  {1}", info.LastTxTime, info.LastTransaction)
        End If

    End Sub

    Private Sub ShowDatabaseStatus(state As ServiceStatus)

        If String.IsNullOrEmpty(state.ErrMsg) Then
            lblDatabaseStatus.Text = String.Format("{0}: {1}", state.ServiceName, state.State)
        Else
            ' Mono's SqlClient messages span two lines; the status strip shows one.
            lblDatabaseStatus.Text = String.Format("{0}: {1} - {2}", state.ServiceName, state.State, state.ErrMsg.Replace(vbCr, "").Replace(vbLf, " "))
        End If

    End Sub

    Private Shared Function YesNo(value As Boolean) As String

        Return If(value, "Yes", "No")

    End Function

    Private Sub ShowFailure(message As String)

        MessageBox.Show(Me, message, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)

    End Sub

#End Region

End Class
End Namespace
