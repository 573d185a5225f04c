Imports MELLELIO.CabineTrack.TagStructure

' Decodes the tags given on the command line (hex with PC word, or tag URIs) as Zenvilix-128 tags.
Module Program
    Sub Main(Args() As String)
        For Each Arg In Args
            Dim Tag As Zenvilix128 = Nothing
            If Not Zenvilix128.TryParseTagEncodingURI(Arg, Tag) Then Tag = Zenvilix128.TryConvertTagHexToZenvilix128(Arg)
            If Tag Is Nothing Then
                Console.WriteLine("{0}: not a Zenvilix-128 tag", Arg)
            Else
                Console.WriteLine("{0}: {1}  filter={2} idtype={3} unit={4} valid={5}", Arg, Tag.GetTagUriString(), Tag.FilterValue, Tag.IdType, Tag.UnitId, Tag.IsValid())
            End If
        Next
    End Sub
End Module
