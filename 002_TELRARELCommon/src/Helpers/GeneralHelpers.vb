Imports System.Runtime.CompilerServices
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Constants

Namespace Helpers
''' <summary>
''' Null-safe comparisons, DataTable helpers and the error log. Everything here treats Nothing as a
''' value of its own: Nothing matches only Nothing, and a missing table is empty.
''' </summary>
Public Module GeneralHelpers

#Region "Comparisons"

    ''' <summary>
    ''' True when both are Nothing, or both have a value and the values are equal. This is the
    ''' cache-key comparison of every silo API.
    ''' </summary>
    <Extension>
    Public Function ExactMatch(a As Integer?, b As Integer?) As Boolean
        If a.HasValue <> b.HasValue Then Return False
        Return Not a.HasValue OrElse a.Value = b.Value
    End Function
    <Extension>
    Public Function ExactMatch(a As Long?, b As Long?) As Boolean
        If a.HasValue <> b.HasValue Then Return False
        Return Not a.HasValue OrElse a.Value = b.Value
    End Function
    <Extension>
    Public Function ExactMatch(a As Decimal?, b As Decimal?) As Boolean
        If a.HasValue <> b.HasValue Then Return False
        Return Not a.HasValue OrElse a.Value = b.Value
    End Function
    <Extension>
    Public Function ExactMatch(a As Double?, b As Double?) As Boolean
        If a.HasValue <> b.HasValue Then Return False
        Return Not a.HasValue OrElse a.Value = b.Value
    End Function
    <Extension>
    Public Function ExactMatch(a As Boolean?, b As Boolean?) As Boolean
        If a.HasValue <> b.HasValue Then Return False
        Return Not a.HasValue OrElse a.Value = b.Value
    End Function
    ''' <summary>
    ''' A Boolean receiver: VB does not widen an extension's receiver to Boolean?.
    ''' </summary>
    <Extension>
    Public Function ExactMatch(a As Boolean, b As Boolean?) As Boolean
        Return ExactMatch(New Boolean?(a), b)
    End Function
    <Extension>
    Public Function ExactMatch(a As Date?, b As Date?) As Boolean
        If a.HasValue <> b.HasValue Then Return False
        Return Not a.HasValue OrElse a.Value = b.Value
    End Function
    ''' <summary>
    ''' Strings match case-sensitively, and Nothing does not match "".
    ''' </summary>
    <Extension>
    Public Function ExactMatch(a As String, b As String) As Boolean
        If (a Is Nothing) <> (b Is Nothing) Then Return False
        Return a Is Nothing OrElse String.Equals(a, b, StringComparison.Ordinal)
    End Function
    ' Not an extension: on Object it would also bind a bare ExactMatch(a, b) inside a class to Me.
    Public Function ExactMatch(a As Object, b As Object) As Boolean
        If a Is DBNull.Value Then a = Nothing
        If b Is DBNull.Value Then b = Nothing
        If (a Is Nothing) <> (b Is Nothing) Then Return False
        Return a Is Nothing OrElse a.Equals(b) OrElse (IsNumeric(a) AndAlso IsNumeric(b) AndAlso CDec(a) = CDec(b))
    End Function

    Public Function ExactMatch(Of T)(a As T, b As T) As Boolean
        Return ExactMatch(CObj(a), CObj(b))
    End Function

    ''' <summary>
    ''' False when either value is Nothing.
    ''' </summary>
    <Extension>
    Public Function GreaterThan(a As Integer?, b As Integer?) As Boolean
        Return a.HasValue AndAlso b.HasValue AndAlso a.Value > b.Value
    End Function
    <Extension>
    Public Function GreaterThan(a As Decimal?, b As Decimal?) As Boolean
        Return a.HasValue AndAlso b.HasValue AndAlso a.Value > b.Value
    End Function
    ' A control's Value (Object) compares as a number; late bound it matched both overloads above.
    Public Function GreaterThan(a As Object, b As Object) As Boolean
        Return a IsNot Nothing AndAlso a IsNot DBNull.Value AndAlso b IsNot Nothing AndAlso b IsNot DBNull.Value AndAlso CDec(a) > CDec(b)
    End Function
    <Extension>
    Public Function GreaterThanOrEqual(a As Integer?, b As Integer?) As Boolean
        Return a.HasValue AndAlso b.HasValue AndAlso a.Value >= b.Value
    End Function
    <Extension>
    Public Function GreaterThanOrEqual(a As Decimal?, b As Decimal?) As Boolean
        Return a.HasValue AndAlso b.HasValue AndAlso a.Value >= b.Value
    End Function
    <Extension>
    Public Function LessThan(a As Integer?, b As Integer?) As Boolean
        Return a.HasValue AndAlso b.HasValue AndAlso a.Value < b.Value
    End Function
    <Extension>
    Public Function LessThan(a As Decimal?, b As Decimal?) As Boolean
        Return a.HasValue AndAlso b.HasValue AndAlso a.Value < b.Value
    End Function
    <Extension>
    Public Function LessThanOrEqual(a As Integer?, b As Integer?) As Boolean
        Return a.HasValue AndAlso b.HasValue AndAlso a.Value <= b.Value
    End Function
    Public Function LessThan(Of T)(a As T, b As T) As Boolean
        Return a IsNot Nothing AndAlso b IsNot Nothing AndAlso Comparer(Of T).Default.Compare(a, b) < 0
    End Function
    Public Function GreaterThanOrEqual(Of T)(a As T, b As T) As Boolean
        Return a IsNot Nothing AndAlso b IsNot Nothing AndAlso Comparer(Of T).Default.Compare(a, b) >= 0
    End Function

    Public Function BoolCount(ParamArray values() As Boolean) As Integer
        Return If(values?.Count(Function(v) v), 0)
    End Function

#End Region

#Region "DataTables"

    ''' <summary>
    ''' The row at index, or Nothing when the table is Nothing or has no such row, so that
    ''' .Data.SafeRows(0)?.Field(Of T)(...) never throws.
    ''' </summary>
    <Extension>
    Public Function SafeRows(tbl As DataTable, index As Integer) As DataRow
        If tbl Is Nothing OrElse index < 0 OrElse index >= tbl.Rows.Count Then Return Nothing
        Return tbl.Rows(index)
    End Function

    <Extension>
    Public Function IsEmpty(tbl As DataTable) As Boolean
        Return tbl Is Nothing OrElse tbl.Rows.Count = 0
    End Function

    <Extension>
    Public Function IsNotEmpty(tbl As DataTable) As Boolean
        Return Not IsEmpty(tbl)
    End Function

    <Extension>
    Public Function IsSingleRow(tbl As DataTable) As Boolean
        Return tbl IsNot Nothing AndAlso tbl.Rows.Count = 1
    End Function

    <Extension>
    Public Function IsFirst(row As DataRow) As Boolean
        Return row IsNot Nothing AndAlso row.Table IsNot Nothing AndAlso row.Table.Rows.IndexOf(row) = 0
    End Function

    <Extension>
    Public Function IsLast(row As DataRow) As Boolean
        Return row IsNot Nothing AndAlso row.Table IsNot Nothing AndAlso row.Table.Rows.IndexOf(row) = row.Table.Rows.Count - 1
    End Function

    <Extension>
    Public Function IsNotLast(row As DataRow) As Boolean
        Return Not IsLast(row)
    End Function

    ''' <summary>
    ''' The distinct non-null values of one column, in first-seen order; empty for a missing table.
    ''' </summary>
    <Extension>
    Public Function DistinctValues(Of T)(tbl As DataTable, columnName As String) As List(Of T)
        If tbl Is Nothing Then Return New List(Of T)
        Return tbl.AsEnumerable.Where(Function(r) Not r.IsNull(columnName)).Select(Function(r) r.Field(Of T)(columnName)).Distinct.ToList
    End Function
    <Extension>
    Public Function DistinctValues(tbl As DataTable, columnName As String) As List(Of Integer?)
        Return DistinctValues(Of Integer?)(tbl, columnName)
    End Function

    ''' <summary>
    ''' A copy of the rows whose column matches value (by ExactMatch); an empty table when none do.
    ''' </summary>
    Public Function Filter(tbl As DataTable, columnName As String, value As Object) As DataTable
        If tbl Is Nothing Then Return Nothing
        Dim result As DataTable = tbl.Clone
        For Each r As DataRow In tbl.Rows
            If ExactMatch(r(columnName), value) Then result.ImportRow(r)
        Next
        Return result
    End Function

    ''' <summary>
    ''' The largest non-null value of one column, or Nothing (the default of T) when there is none.
    ''' </summary>
    Public Function Max(Of T)(tbl As DataTable, columnName As String) As T
        If IsEmpty(tbl) Then Return Nothing
        Dim values = tbl.AsEnumerable.Where(Function(r) Not r.IsNull(columnName)).Select(Function(r) r.Field(Of T)(columnName)).ToList
        If values.Count = 0 Then Return Nothing
        Return values.Max
    End Function

#End Region

#Region "Dates and text"

    <Extension>
    Public Function StartOfYear(value As Date) As Date
        Return New Date(value.Year, 1, 1)
    End Function

    <Extension>
    Public Function EndOfYear(value As Date) As Date
        Return New Date(value.Year, 12, 31)
    End Function

    ''' <summary>
    ''' True when text contains value in any letter case; False when either is Nothing.
    ''' </summary>
    <Extension>
    Public Function ContainsIgnoringCase(text As String, value As String) As Boolean
        Return text IsNot Nothing AndAlso value IsNot Nothing AndAlso text.IndexOf(value, StringComparison.OrdinalIgnoreCase) >= 0
    End Function

    ''' <summary>
    ''' n spaces, to indent job log lines.
    ''' </summary>
    Public Function Space(n As Integer) As String
        Return New String(" "c, Math.Max(n, 0))
    End Function

#End Region

#Region "IDs"

    ''' <summary>
    ''' The DBProcData ids of the static lookup silos that read their timeouts by name.
    ''' </summary>
    Public Enum MODID
        modKPIStatus = Enums.DBProcData.usp_GetKPIStatus
        modLastTaxFileYearType = Enums.DBProcData.usp_GetLastTaxFileYearType
    End Enum

#End Region

#Region "Logging"

    Private ReadOnly _log As log4net.ILog = log4net.LogManager.GetLogger("TELRAREL")

    ''' <summary>
    ''' Writes one entry to the application log: errors at Error level (Warn for validations),
    ''' traces of successful calls at Debug level. Errors (not traces) are also saved to the
    ''' ErrorLog table (usp_System_SaveErrorLog) when the data layer is connected; that save goes
    ''' straight to the database, so a failure there is not logged again. Returns True when the
    ''' entry was written.
    ''' </summary>
    Public Function LogError(eventName As String,
                             errorType As Enums.ErrorType,
                             Optional sourceName As String = Nothing,
                             Optional errorText As String = Nothing,
                             Optional userErrorText As String = Nothing,
                             Optional exception As Exception = Nothing,
                             Optional errorNumber As Integer? = Nothing,
                             Optional rowCount As Integer? = Nothing,
                             Optional executionMS As Integer? = Nothing,
                             Optional parameterText As String = Nothing,
                             Optional webUserName As String = Nothing,
                             Optional screenName As String = Nothing,
                             Optional methodName As String = Nothing,
                             Optional information As String = Nothing) As Boolean
        Try
            Dim entry As New Text.StringBuilder
            entry.Append($"{eventName} [{errorType}]")
            If errorNumber.HasValue Then entry.Append($" #{errorNumber}")
            If executionMS.HasValue Then entry.Append($" {executionMS} ms")
            If rowCount.HasValue Then entry.Append($" {rowCount} row(s)")
            If webUserName IsNot Nothing Then entry.Append($" user {webUserName}")
            For Each part In {sourceName, screenName, methodName, errorText, userErrorText, parameterText, information}
                If Not String.IsNullOrEmpty(part) Then entry.Append($"{vbCrLf}{part}")
            Next

            If errorType = Enums.ErrorType.Trace Then
                _log.Debug(entry.ToString)
            ElseIf errorType = Enums.ErrorType.SQLValidation OrElse errorType = Enums.ErrorType.DALValidation OrElse errorType = Enums.ErrorType.LoginValidation Then
                _log.Warn(entry.ToString)
            Else
                _log.Error(entry.ToString, exception)
            End If
            If errorType <> Enums.ErrorType.Trace Then
                SaveErrorLog(eventName, errorType, If(errorText, userErrorText), errorNumber, exception?.ToString, rowCount, executionMS, parameterText, webUserName, screenName)
            End If
            Return True
        Catch
            ' Logging never breaks the caller
            Return False
        End Try
    End Function

    Private Sub SaveErrorLog(eventName As String, errorType As Enums.ErrorType, errorText As String, errorNumber As Integer?, stackTrace As String,
                             rowCount As Integer?, executionMS As Integer?, parameterText As String, userName As String, screenName As String)
        Dim credentials = RENNONOR.DataLayer?.DBConnection?.AppDbCredentials
        If credentials Is Nothing OrElse credentials.Server Is Nothing Then Exit Sub
        Try
            Using conn As New SqlConnection(DAL.Framework.Connection.BuildConnectionString(credentials.Server, credentials.Database, credentials.UserName, credentials.Password))
                conn.Open()
                Using cmd As New SqlCommand("usp_System_SaveErrorLog", conn) With {.CommandType = CommandType.StoredProcedure}
                    cmd.Parameters.AddRange({
                        DAL.Helpers.ParameterHelper.CreateParameter("EventName", SqlDbType.VarChar, ParameterDirection.Input, eventName),
                        DAL.Helpers.ParameterHelper.CreateParameter("ErrorTypeID", SqlDbType.Int, ParameterDirection.Input, CInt(errorType)),
                        DAL.Helpers.ParameterHelper.CreateParameter("ErrorText", SqlDbType.VarChar, ParameterDirection.Input, errorText),
                        DAL.Helpers.ParameterHelper.CreateParameter("ErrorNumber", SqlDbType.Int, ParameterDirection.Input, errorNumber),
                        DAL.Helpers.ParameterHelper.CreateParameter("StackTrace", SqlDbType.VarChar, ParameterDirection.Input, stackTrace),
                        DAL.Helpers.ParameterHelper.CreateParameter("RowCount", SqlDbType.Int, ParameterDirection.Input, rowCount),
                        DAL.Helpers.ParameterHelper.CreateParameter("ExecutionTime", SqlDbType.Int, ParameterDirection.Input, executionMS),
                        DAL.Helpers.ParameterHelper.CreateParameter("ParameterText", SqlDbType.VarChar, ParameterDirection.Input, parameterText),
                        DAL.Helpers.ParameterHelper.CreateParameter("UserName", SqlDbType.VarChar, ParameterDirection.Input, userName),
                        DAL.Helpers.ParameterHelper.CreateParameter("MachineName", SqlDbType.VarChar, ParameterDirection.Input, Environment.MachineName),
                        DAL.Helpers.ParameterHelper.CreateParameter("AppName", SqlDbType.VarChar, ParameterDirection.Input, RENNONOR.AppNamespace),
                        DAL.Helpers.ParameterHelper.CreateParameter("ScreenName", SqlDbType.VarChar, ParameterDirection.Input, screenName),
                        DAL.Helpers.ParameterHelper.CreateParameter("ProcessID", SqlDbType.Int, ParameterDirection.Input, Process.GetCurrentProcess.Id)})
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            _log.Warn($"The error could not be saved to the ErrorLog: {ex.Message}")
        End Try
    End Sub

#End Region

End Module
End Namespace
