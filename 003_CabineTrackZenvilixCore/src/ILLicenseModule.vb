''' <summary>
''' Declares an empty friend class with no members and no behavior.
''' </summary>
Friend Class ILLicenseModule

End Class
