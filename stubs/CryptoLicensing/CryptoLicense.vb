' Stand-in for LogicNP.CryptoLicensing (not served here). It can decode no licence key, so every
' licence is refused: the constructor throws, as the real library's callers expect of a key that
' can't be decoded. No key, setting or date makes it pass.
Namespace LogicNP.CryptoLicensing

    Public Class CryptoLicense

        Public Sub New(licenseCode As String, validationKey As String)
            Throw New InvalidOperationException("Licence refused: this stand-in validates no licence key.")
        End Sub

        Public ReadOnly Property MachineCodeAsString As String
            Get
                Throw New InvalidOperationException("Licence refused: this stand-in validates no licence key.")
            End Get
        End Property

    End Class

End Namespace
