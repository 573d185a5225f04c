' Carries the result of station authentication: a token and station type on success, or
' CoreMessage's error fields on failure, with ToString choosing its text by IsError.
Imports System.Runtime.Serialization

<CLSCompliant(False)> <Serializable> <System.Diagnostics.DebuggerDisplay("{ToString(),nq}")>
<DataContract>
Public Class CoreAuthResponse
    Inherits CoreMessage
    ''' <summary>
    ''' IsRequired makes deserialization fail when the AuthToken element is absent. StationType may
    ''' be missing and then stays Nothing.
    ''' </summary>
    <Runtime.Serialization.DataMember(IsRequired:=True, Order:=0)> _
    Public AuthToken As String
    <Runtime.Serialization.DataMember(IsRequired:=False, Order:=1)> _
    Public StationType As String

    Public Sub New()

    End Sub

    Sub New(ErrCode As ErrorCode, ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
    End Sub

    Public Sub New(AuthToken As String, StationType As String)
        Me.AuthToken = AuthToken
        Me.StationType = StationType
    End Sub

    Public Overrides Function ToString() As String
        If Me.IsError Then
            Return $"ERROR RESPONSE, Error:{Me.ErrCode}, Message: {Me.ErrMsg}"
        Else
            Return $"Authorization Response, Authorization Token = {AuthToken}, Station Type = {StationType}"
        End If
    End Function

End Class
