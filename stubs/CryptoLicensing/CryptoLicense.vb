' Stand-in for LogicNP.CryptoLicensing (not served here). It can decode no license key, so every
' license is refused: the constructor throws, as the real library's callers expect of a key that
' can't be decoded. No key, setting or date makes it pass.
Namespace LogicNP.CryptoLicensing

    Public Class CryptoLicense

        Public Sub New(licenseCode As String, validationKey As String)
            Throw New InvalidOperationException("License refused: this stand-in validates no license key.")
        End Sub

        Public ReadOnly Property MachineCodeAsString As String
            Get
                Throw New InvalidOperationException("License refused: this stand-in validates no license key.")
            End Get
        End Property

    End Class

End Namespace
