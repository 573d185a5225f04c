' Stand-in for LogicNP.CryptoLicensing, the licensing library, which is not to be had. There is no
' licence service here, so every licence is refused: its status is never Valid, and its machine
' code is a new random value for each licence, which no caller can know or store in advance.
Imports System.Security.Cryptography

Namespace LogicNP.CryptoLicensing

    Public Enum LicenseStatus
        Valid = 0
        InValid = 1
    End Enum

    Public Class CryptoLicense
        Private ReadOnly mMachineCode As String

        Public Sub New(LicenseCode As String, ValidationKey As String)
            Dim Bytes(31) As Byte
            Using Random As RandomNumberGenerator = RandomNumberGenerator.Create()
                Random.GetBytes(Bytes)
            End Using
            mMachineCode = Convert.ToBase64String(Bytes)
        End Sub

        Public ReadOnly Property Status As LicenseStatus
            Get
                Return LicenseStatus.InValid
            End Get
        End Property

        Public ReadOnly Property MachineCodeAsString As String
            Get
                Return mMachineCode
            End Get
        End Property
    End Class

End Namespace
