' Stand-in for LogicNP.CryptoLicensing, the licensing library, which is not to be had. There is no
' licence service here, so every licence is refused: its status is never Valid, and its machine
' code holds a NUL character, which no activation key carries.
Namespace LogicNP.CryptoLicensing

    Public Enum LicenseStatus
        Valid = 0
        InValid = 1
    End Enum

    Public Class CryptoLicense
        Public Sub New(LicenseCode As String, ValidationKey As String)
        End Sub

        Public ReadOnly Property Status As LicenseStatus
            Get
                Return LicenseStatus.InValid
            End Get
        End Property

        Public ReadOnly Property MachineCodeAsString As String
            Get
                Return ChrW(0) & "no licence service"
            End Get
        End Property
    End Class

End Namespace
