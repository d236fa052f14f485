' Builds SqlParameter objects for stored-procedure calls. It also renders a procedure name and its
' parameters as an EXEC statement string, which CacheItem uses in logs and error text.
Imports System.Text
Imports TELRAREL.Common.DAL.Constants
Imports Microsoft.Data.SqlClient

Namespace DAL.Helpers
Public Module ParameterHelper
    ''' <summary>
    ''' The name gets an '@' prefix. A missing value becomes False for Bit parameters and DBNull for
    ''' every other type.
    ''' </summary>
    Public Function CreateParameter(fieldName As String, sqlType As SqlDbType, direction As ParameterDirection, Optional value As Object = Nothing) As SqlParameter
        Dim param As New SqlParameter
        param.ParameterName = $"@{fieldName}"
        param.Direction = direction
        param.SqlDbType = sqlType

        If value Is Nothing Then
            If param.SqlDbType.Equals(SqlDbType.Bit) Then
                param.Value = False
            Else
                param.Value = DBNull.Value
            End If
        Else
            param.Value = value
        End If
        Return param
    End Function
    ''' <summary>
    ''' The same, under the argument names some silos use (ParameterName:=, ParameterSQLDbType:=,
    ''' ParameterDirection:=, ParameterValue:=).
    ''' </summary>
    Public Function CreateParameter(ParameterName As String, ParameterSQLDbType As SqlDbType, ParameterDirection As ParameterDirection?, Optional ParameterValue As Object = Nothing) As SqlParameter
        ' A Nothing direction defaults to Input before delegating to the first overload.
        Return CreateParameter(ParameterName, ParameterSQLDbType, ParameterDirection.GetValueOrDefault(Data.ParameterDirection.Input), ParameterValue)
    End Function

    Friend Function ParameterText(procName As String, sqlParameters As List(Of SqlParameter)) As String
        Dim builder As New StringBuilder

        ' Example: usp_X with @Id = 5 and an NVarChar @Name of O'Neil renders as EXEC dbo.usp_X
        ' @Id=5, @Name='O''Neil'. A Nothing or empty list leaves just the EXEC line.
        builder.Append($"EXEC dbo.{procName}")

        If sqlParameters?.Count > 0 Then
            For Each param As SqlParameter In sqlParameters
                ' The comma is placed by reference comparison with the first list element, so each
                ' later parameter is preceded by ', '.
                If param IsNot sqlParameters(0) Then builder.Append(",")
                builder.Append(" ")
                builder.Append($"{param.ParameterName}=")
                ' DBNull values print as NULL whatever the declared type.
                If param.Value Is DBNull.Value Then
                    builder.Append("NULL")
                Else
                    Dim paramValue As String
                    ' Text and time values are quoted, apostrophes doubled. Dates use year-month-day
                    ' formats, bits print as 0 or 1, and other types use their default string
                    ' form.
                    If param.SqlDbType = SqlDbType.VarChar _
                        OrElse param.SqlDbType = SqlDbType.NVarChar _
                        OrElse param.SqlDbType = SqlDbType.Time Then
                        paramValue = "'" & param.Value.ToString().Replace("'", "''") & "'"
                    ElseIf param.SqlDbType = SqlDbType.Date Then
                        paramValue = $"'" & CDate(param.Value).ToString("yyyy-MM-dd") & "'"
                    ElseIf param.SqlDbType = SqlDbType.DateTime Then
                        paramValue = $"'" & CDate(param.Value).ToString("yyyy-MM-dd HH:mm:ss") & "'"
                    ElseIf param.SqlDbType = SqlDbType.Bit Then
                        paramValue = $"{If(CBool(param.Value), 1, 0)}"
                    Else
                        paramValue = $"{param.Value}"
                    End If
                    builder.Append(paramValue)
                End If
            Next
        End If

        Return builder.ToString
    End Function
End Module
End Namespace
