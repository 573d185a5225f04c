Imports System.ServiceProcess

Module GlobalFunctions

    ''' <summary>
    ''' Cached in a Static local after the first call, e.g. CommonApplicationData\Company\Product.
    ''' Trim strips invalid path characters only from the ends of each name.
    ''' </summary>
    Function CommonAppData() As String
        Static folder As String = Nothing
        If folder Is Nothing Then
            folder = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData)
            folder = IO.Path.Combine(folder, My.Application.Info.CompanyName.Trim(IO.Path.GetInvalidPathChars))
            folder = IO.Path.Combine(folder, My.Application.Info.ProductName.Trim(IO.Path.GetInvalidPathChars))
        End If
        Return folder
    End Function

End Module
