Namespace RenroVo.Sydarel.CoreUI
''' <summary>
''' Adds a station (given Nothing) or edits the one given. Core matches stations by Name, so the
''' Name of a station being edited cannot be changed.
''' </summary>
Public Class frmStation

    Public Sub New(stn As StationMaster)

        ' This call is required by the designer.
        InitializeComponent()

        If stn Is Nothing Then
            Station = New StationMaster()
            Text = "Add Station"
        Else
            Station = stn
            Text = "Edit Station"
            txtName.ReadOnly = True
        End If

        txtName.Text = Station.Name
        txtDescription.Text = Station.Description
        txtIPAddress.Text = Station.IPAddress
        txtActivationKey.Text = Station.ActivationKey
        txtLicenseKey.Text = Station.LicenseKey

    End Sub

    ''' <summary>
    ''' The station with the entered values, once the dialog has returned OK.
    ''' </summary>
    Public ReadOnly Property Station As StationMaster

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click

        If txtName.Text.Trim() = "" Then
            MessageBox.Show(Me, "Enter the station's name.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        If Not txtName.ReadOnly Then Station.Name = txtName.Text.Trim()
        Station.Description = txtDescription.Text
        Station.IPAddress = txtIPAddress.Text
        Station.ActivationKey = txtActivationKey.Text
        Station.LicenseKey = txtLicenseKey.Text
        DialogResult = DialogResult.OK

    End Sub

End Class
End Namespace
