Imports RenleTro
Imports System.Runtime.Serialization
Imports System.ServiceModel

''' <summary>
''' This contract namespace goes on the wire and must stay identical to the one the service uses; it
''' does not follow the VB namespace, and changing it stops the two sides from matching these
''' members.
''' </summary>
<DataContract(Namespace:="http://schemas.datacontract.org/2004/07/RenleTro.CabinTrack.Melronor.Core")>
Public MustInherit Class CoreMessage

    ''' -------------------------------------------------------------
    ''' <summary>
    '''   The time at which the message was created or cleared.
    ''' </summary>
    ''' -------------------------------------------------------------
    <DataMember(Order:=0, IsRequired:=True)>
    Public CurrentTime As DateTime

    ''' -------------------------------------------------------------
    ''' <summary>
    '''   The err code value that will indicate whether there is
    '''   an error or not.  Zero is used to indicated no error
    '''   so this could be treated as a nullable user
    '''   as well.
    ''' </summary>
    ''' -------------------------------------------------------------
    <DataMember(Order:=1, IsRequired:=True)>
    Public ErrCode As ErrorCode

    ''' -------------------------------------------------------------
    ''' <summary>
    '''   An error message if additional information is needed.
    ''' </summary>
    ''' -------------------------------------------------------------
    <DataMember(Order:=2, IsRequired:=True)>
    Public ErrMsg As String

    ''' <summary>
    ''' The serializer does not run this constructor when reading a message, so these defaults only
    ''' apply to objects built in code. A message built this way reads as success with an empty
    ''' message until SetError is called.
    ''' </summary>
    Public Sub New()
        Me.CurrentTime = DateTime.Now
        Me.ErrCode = ErrorCode.Success
        Me.ErrMsg = ""
    End Sub

    ''' -------------------------------------------------------------
    ''' <summary>
    '''   Creates an error version of the object using the information
    '''   which is passed in.
    ''' </summary>
    ''' <param name="ErrCode">
    '''   the value of the error code, which can
    '''   have a value from the ErrorCodes enumeration.
    ''' </param>
    ''' <param name="ErrMsg">
    '''   The detailed message which has been associated
    '''   with the error.
    ''' </param>
    ''' -------------------------------------------------------------
    Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
        ' Chaining first stamps CurrentTime, then overwrites the success defaults with the given
        ' error.
        Me.New()
        Me.ErrCode = ErrCode
        Me.ErrMsg = ErrMsg
    End Sub

    ''' -------------------------------------------------------------
    ''' <summary>
    '''   Copies the values of error from the core message parameter
    ''' </summary>
    ''' <param name="Msg">
    '''   The source of the error data.  No further error data
    '''   processing currently occurs.
    ''' </param>
    ''' <remarks>
    '''   This is useful when communicating error data to the client
    '''   thru WCF which is commonly based upon a tiered interface between
    '''   various classes where a specific error should not be reported into
    '''   WCF via an exception. In this way the class itself acts as an error
    '''   cache that will be turned into proper serialized data for WCF..  </remarks>
    ''' -------------------------------------------------------------
    Public Sub New(Msg As CoreMessage)
        ' This keeps the source's timestamp rather than taking the current time. A Nothing Msg
        ' throws NullReferenceException.
        Me.CurrentTime = Msg.CurrentTime
        Me.ErrCode = Msg.ErrCode
        Me.ErrMsg = Msg.ErrMsg
    End Sub

    ''' -------------------------------------------------------------
    ''' <summary>
    '''   Sets the error code on the response object.
    ''' </summary>
    ''' <param name="ErrCode">
    '''   the value of the error code, which can
    '''   have a value from the ErrorCodes enumeration.
    ''' </param>
    ''' <param name="ErrMsg">
    '''   The detailed message which has been associated
    '''   with the error.
    ''' </param>
    ''' -------------------------------------------------------------
    Public Sub SetError(ByVal ErrCode As ErrorCode, ByVal ErrMsg As String)
        ' CurrentTime is left as it was, unlike ClearError, so the timestamp still shows when the
        ' message was created or last cleared.
        Me.ErrCode = ErrCode
        Me.ErrMsg = ErrMsg
    End Sub

    ''' -------------------------------------------------------------
    ''' <summary>
    '''   Clears the error state usually prior to starting the
    '''   execution of a method.
    ''' </summary>
    ''' -------------------------------------------------------------
    Public Sub ClearError()
        ' Resets the timestamp as well as the error, so the time marks the start of the new
        ' operation.
        Me.CurrentTime = DateTime.Now
        Me.ErrCode = ErrorCode.Success
        Me.ErrMsg = ""
    End Sub

    ''' -------------------------------------------------------------
    ''' <summary>
    '''   Returns true if there has been an error in the operation,
    '''   which is noted by a non-zero value error code.
    ''' </summary>
    ''' -------------------------------------------------------------
    <IgnoreDataMember>
    Public ReadOnly Property IsError As Boolean
        Get
            Return Me.ErrCode <> ErrorCode.Success
        End Get
    End Property

    ''' -------------------------------------------------------------
    ''' <summary>
    '''   Returns true if there has been a TRANSMISSION
    '''   error in the operation, when the ErrorCodes
    '''   enumeration value is greater than 10.
    ''' </summary>
    ''' -------------------------------------------------------------
    <IgnoreDataMember>
    Public ReadOnly Property IsTxError As Boolean
        Get
            ' ServerFault and the codes after it count as transmission errors; the codes before
            ' it are errors with IsTxError False. New enum values must respect this boundary.
            Return Me.ErrCode >= ErrorCode.ServerFault
        End Get
    End Property

    ''' -------------------------------------------------------------
    ''' <summary>
    '''   Returns the important stuff in a string format.
    ''' </summary>
    ''' -------------------------------------------------------------
    Public Overrides Function ToString() As String
        ' CurrentTime is left out of the text.
        Return String.Format("Code:{0} Msg:{1}", Me.ErrCode.ToString, Me.ErrMsg)
    End Function

End Class

''' <summary>
''' Base-class members are serialized before these, so Order here only ranks members declared in
''' this class.
''' </summary>
<Serializable, CLSCompliant(False), DataContract, DebuggerDisplay("{ToString(),nq}")>
Public Class NextRefResponse

    Inherits CoreMessage

#Region " Fields"

    ''' -------------------------------------------------------------
    ''' <summary>
    '''   The id of the next vehicle entry in the database.
    ''' </summary>
    ''' -------------------------------------------------------------
    <DataMember(Order:=0)>
    Public NextRefNbr As Int32
#End Region

#Region " Construction"

    ''' -------------------------------------------------------------
    ''' <summary>
    '''   New with no parameters initialized to no error.
    ''' </summary>
    ''' -------------------------------------------------------------
    Public Sub New()
        MyBase.New()
    End Sub

    ''' -------------------------------------------------------------
    ''' <summary>
    '''   Creates a new object which is in error state based upon
    '''   the parameters.
    ''' </summary>
    ''' <param name="ErrCode">
    '''   the error code ... used to create an error object.
    ''' </param>
    ''' <param name="ErrMsg">
    '''   the error msg ... used to create an error object.
    ''' </param>
    ''' -------------------------------------------------------------
    Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
    End Sub

    ''' -------------------------------------------------------------
    ''' <summary>
    '''   Creates a new NextRefResponse object
    '''   initialized to the parameter values.
    ''' </summary>
    ''' <param name="Value">
    '''   the next reference number of the item.
    ''' </param>
    ''' -------------------------------------------------------------
    Public Sub New(ByVal Value As Int32)
        ' Starts from the success state, so a value response never carries an error.
        Me.New()
        Me.NextRefNbr = Value
    End Sub

#End Region

    ''' -------------------------------------------------------------
    ''' <summary>
    '''   Returns the important stuff in a string format.
    ''' </summary>
    ''' -------------------------------------------------------------
    Public Overrides Function ToString() As String
        ' Reports only the error state; NextRefNbr does not appear in the text.
        Return MyBase.ToString()
    End Function

End Class

''' -------------------------------------------------------------
''' <summary>
'''   Used for basic, success or failure messages.
''' </summary>
''' -------------------------------------------------------------
<Serializable, CLSCompliant(False), DataContract, DebuggerDisplay("{ToString(),nq}")>
Public Class CoreResponse

    Inherits CoreMessage

    ''' -------------------------------------------------------------
    ''' <summary>
    '''   Creates a new object initialized to no error.
    ''' </summary>
    ''' -------------------------------------------------------------
    Public Sub New()
        MyBase.New()
    End Sub

    ''' -------------------------------------------------------------
    ''' <summary>
    '''   Creates a new object which is in error state based upon
    '''   the parameters.
    ''' </summary>
    ''' <param name="ErrCode">
    '''   the error code ... used to create an error object.
    ''' </param>
    ''' <param name="ErrMsg">
    '''   the error msg ... used to create an error object.
    ''' </param>
    ''' -------------------------------------------------------------
    Public Sub New(ByVal ErrCode As ErrorCode, ByVal ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
    End Sub

    ''' -------------------------------------------------------------
    ''' <summary>
    '''   Returns the important stuff in a string format.
    ''' </summary>
    ''' -------------------------------------------------------------
    Public Overrides Function ToString() As String
        Return String.Format("Code:{0} Msg:{1}", Me.ErrCode.ToString, Me.ErrMsg)
    End Function

End Class
