Imports System.Runtime.CompilerServices

''' <summary>
''' The parameter helper that the database upgrade steps (001), 100's reports and 126 call on any
''' command: a parameter named as given, with its value (Nothing is written as NULL) and the type
''' the provider infers from it.
''' </summary>
Public Module DbCommandValueExtension

    <Extension()>
    Public Sub AddWithValue(ByVal command As IDbCommand, ByVal parameterName As String, ByVal value As Object)
        Dim parameter As IDbDataParameter = command.CreateParameter()
        parameter.ParameterName = parameterName
        parameter.Value = If(value, DBNull.Value)
        If TypeOf value Is Guid Then parameter.DbType = DbType.Guid
        command.Parameters.Add(parameter)
    End Sub

    ''' <summary>A parameter bound to a source column with all its properties, for the adapter's update commands.</summary>
    <Extension()>
    Public Sub AddParameterWithoutValue(ByVal command As IDbCommand, ByVal parameterName As String, ByVal type As DbType, ByVal size As Integer,
                                        ByVal direction As ParameterDirection, ByVal isNullable As Boolean, ByVal precision As Byte, ByVal scale As Byte,
                                        ByVal sourceColumn As String, ByVal sourceVersion As DataRowVersion)
        command.AddParameterWithoutValue(parameterName, type, size, sourceColumn)
        Dim parameter As IDbDataParameter = DirectCast(command.Parameters(command.Parameters.Count - 1), IDbDataParameter)
        parameter.Direction = direction
        parameter.Precision = precision
        parameter.Scale = scale
        parameter.SourceVersion = sourceVersion
    End Sub

End Module
