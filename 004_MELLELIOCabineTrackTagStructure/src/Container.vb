Imports LogicNP.CryptoLicensing

Namespace Global.RenleTro.CabineTrack.TagStructure

    ''' <summary>
    ''' The licence of the tag-structure library on this machine, as the licensing library
    ''' decides it.
    ''' </summary>
    Public NotInheritable Class Container

        Public Shared ReadOnly Property IsLicensed As Boolean
            Get
                Return New CryptoLicense(Nothing, Nothing).Status = LicenseStatus.Valid
            End Get
        End Property

    End Class

End Namespace
