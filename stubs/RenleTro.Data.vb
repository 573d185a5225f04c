' Stand-in for the maker's data library (RenleTro.Data.SqlConnectionManager), which is not to be
' had: builds SqlClient parameters and reads reader values with a default for NULL.
Imports System.Data
Imports System.Data.SqlClient

Namespace RenleTro.Data

    Public NotInheritable Class SqlConnectionManager

        ''' <summary>Nothing becomes NULL; unsigned values, which SqlClient cannot send, are widened.</summary>
        Public Shared Function AsSqlParameter(Name As String, Value As Object) As SqlParameter
            If TypeOf Value Is UInt16 Then Value = CInt(Value)
            If TypeOf Value Is UInt32 Then Value = CLng(Value)
            Return New SqlParameter(Name, If(Value, DBNull.Value))
        End Function

        ''' <summary>A nullable date that was never set (Date.MinValue) is sent as NULL.</summary>
        Public Shared Function AsSqlParameter(Name As String, Value As Object, IsNullable As Boolean) As SqlParameter
            If IsNullable AndAlso TypeOf Value Is Date AndAlso CDate(Value) = Date.MinValue Then Value = Nothing
            Dim Parameter As SqlParameter = AsSqlParameter(Name, Value)
            Parameter.IsNullable = IsNullable
            Return Parameter
        End Function

        Public Shared Function AsSqlParameter(Name As String, Value As Object, Size As Integer, IsNullable As Boolean) As SqlParameter
            Dim Parameter As SqlParameter = AsSqlParameter(Name, Value, IsNullable)
            Parameter.Size = Size
            Return Parameter
        End Function

        Private Shared Function IsNull(Value As Object) As Boolean
            Return Value Is Nothing OrElse IsDBNull(Value)
        End Function

        Public Shared Function GetIntegerValue(Value As Object, DefaultValue As Integer) As Integer
            Return If(IsNull(Value), DefaultValue, Convert.ToInt32(Value))
        End Function

        Public Shared Function GetStringValue(Value As Object, DefaultValue As String, Trim As Boolean) As String
            If IsNull(Value) Then Return DefaultValue
            Dim Text As String = Convert.ToString(Value)
            Return If(Trim, Text.Trim(), Text)
        End Function

        Public Shared Function GetDateValue(Value As Object, DefaultValue As Date) As Date
            Return If(IsNull(Value), DefaultValue, Convert.ToDateTime(Value))
        End Function

        Public Shared Function GetDoubleValue(Value As Object, DefaultValue As Double) As Double
            Return If(IsNull(Value), DefaultValue, Convert.ToDouble(Value))
        End Function

        Public Shared Function GetBooleanValue(Value As Object, DefaultValue As Boolean) As Boolean
            Return If(IsNull(Value), DefaultValue, Convert.ToBoolean(Value))
        End Function

    End Class

End Namespace
