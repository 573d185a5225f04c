Imports RenleTro
Imports System.Runtime.Serialization

''' -------------------------------------------------------------
''' <summary>
'''   This class is used for sending a response to the
'''   monitor when a tag observation event has observations
'''   associated with it.  It is a response for a specific
'''   message associated with this type
'''   (monitor initiated)
''' </summary>
''' -------------------------------------------------------------
<Serializable, CLSCompliant(False), DataContract, DebuggerDisplay("{ToString(),nq}")>
Public Class CoreObservationResponse

    Inherits CoreMessage

#Region " Public Fields"

    ''' -------------------------------------------------------------
    ''' <summary>
    '''   The authentication token which verifies
    '''   the responses id on the server, given to the
    '''   client by the auth token response in the first
    '''   place.
    ''' </summary>
    ''' -------------------------------------------------------------
    <DataMember(Order:=0, IsRequired:=True)>
    Public AuthToken As String

    ''' -------------------------------------------------------------
    ''' <summary>
    '''   Used to pass the observations from the core server
    '''   to the client, for the current instance of use.
    '''   The observations list may contain zero values which
    '''   would be a valid way to indicate that there were
    '''   no new observations to pass to the station. (0..n)
    ''' </summary>
    ''' -------------------------------------------------------------
    <DataMember(Order:=1, IsRequired:=False)>
    Public Observationlist As System.Collections.Generic.List(Of Observation)

#End Region

#Region " Construction"

    ''' -------------------------------------------------------------
    ''' <summary>
    '''   Creates a new instance of the CoreObservationResponse
    '''   with initialization values of nothing.
    ''' </summary>
    ''' -------------------------------------------------------------
    Public Sub New()
        ' AuthToken and Observationlist stay Nothing here. Because Observationlist is not
        ' required, a received message can also lack it, so readers may get Nothing as well as an
        ' empty list.
        MyBase.New()
    End Sub

    ''' -------------------------------------------------------------
    ''' <summary>
    '''   Creates a new instance of the observation request
    '''   object with error information.
    ''' </summary>
    ''' <param name="ErrCode">
    '''   A code which identifies the error.
    ''' </param>
    ''' <param name="ErrMsg">
    '''   An error message
    ''' </param>
    ''' -------------------------------------------------------------
    Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
        ' An error response carries no token and no observation list.
        MyBase.New(ErrCode, ErrMsg)
    End Sub

    ''' -------------------------------------------------------------
    ''' <summary>
    '''   Creates a new instance of the CoreObservation Response.
    ''' </summary>
    ''' <param name="AuthToken">
    '''   The authtoken which is to be given to the client
    ''' </param>
    ''' <param name="pObservationList">
    '''   The observations to be sent to the station client.
    ''' </param>
    ''' -------------------------------------------------------------
    Public Sub New(AuthToken As String, ByVal pObservationList As Generic.List(Of Observation))
        ' Chaining first gives the success state and the current timestamp before the token and
        ' list are set.
        Me.New()
        Me.AuthToken = AuthToken
        ' The caller's list reference is stored, not a copy, so later changes to that list show up
        ' in this response.
        Me.Observationlist = pObservationList
    End Sub

#End Region

End Class
