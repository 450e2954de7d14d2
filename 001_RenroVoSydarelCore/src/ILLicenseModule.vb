' Declares an empty friend class; it only imports licensing namespaces.
Imports System.Security.Permissions
Imports LogicNP.CryptoLicensing
Imports LogicNP.CryptoLicensing.Utility

#Region "LICENSE_MODULE"
Friend Class ILLicenseModule


End Class
#End Region
