Imports System.Runtime.CompilerServices
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework

''' <summary>
''' Finalise under the other argument names callers give it (ex:=, sqlEx:=, ErrMsg:=, startTicks:=,
''' loggedinuser:=, isRowSecurityBlocked:=...), and with a start time given as a Date or a
''' Stopwatch. An extension method is only tried when the item's own Finalise does not take the
''' arguments, so every other call keeps going straight to it. It sits in the root namespace, so
''' the data layer, the helpers and the jobs all see it.
''' </summary>
Friend Module ArgumentSpellings

    ''' <summary>
    ''' Every optional parameter feeds one of the six arguments of the item's own Finalise.
    ''' Spellings of the same argument are collapsed in a fixed order and the first non-Nothing one
    ''' wins, so passing two spellings keeps only the earlier-listed one.
    ''' </summary>
    <Extension>
    Friend Sub Finalise(item As CacheItem,
        Optional webUserName As Object = Nothing, Optional startTimer As Object = Nothing, Optional errorMessage As String = Nothing,
        Optional exception As Exception = Nothing, Optional sqlException As SqlException = Nothing, Optional isWebUIDRequired As Boolean = False,
        Optional loggedinuser As String = Nothing, Optional ProcResult As String = Nothing,
        Optional startTick As Object = Nothing, Optional startTicks As Object = Nothing, Optional queryExecutionTime As Object = Nothing, Optional ExecutionMS As Object = Nothing,
        Optional ErrMsg As String = Nothing, Optional ExtendedErrorMessage As String = Nothing, Optional lastExtendedErrorMessage As String = Nothing, Optional rowSecurityErrorMessage As String = Nothing,
        Optional ex As Exception = Nothing, Optional e As Exception = Nothing, Optional caughtException As Exception = Nothing, Optional generalex As Exception = Nothing, Optional GenEx As Exception = Nothing,
        Optional vbex As Exception = Nothing, Optional nEx As Exception = Nothing, Optional nException As Exception = Nothing, Optional netException As Exception = Nothing,
        Optional genericException As Exception = Nothing, Optional other As Exception = Nothing,
        Optional sqlEx As SqlException = Nothing, Optional sx As SqlException = Nothing, Optional sqlE As SqlException = Nothing, Optional nSqlException As SqlException = Nothing,
        Optional nSQLEx As SqlException = Nothing, Optional sexception As SqlException = Nothing,
        Optional isSecurityError As Boolean = False, Optional isRowSecurityBlocked As Boolean = False, Optional rowSecurity As Boolean = False, Optional RowSecurityError As Boolean = False, Optional RowSecurityIssue As Boolean = False,
        Optional success As Boolean = True, Optional updateCache As Boolean = True)

        ' Plain exceptions are taken in parameter order: exception:= beats ex:=, which beats e:=,
        ' and so on. A SqlException passed under any of these names is still found by the TryCast
        ' on the next line.
        Dim anyException As Exception = FirstOf(exception, ex, e, caughtException, generalex, GenEx, vbex, nEx, nException, netException, genericException, other)
        ' An explicit SqlException argument wins over one reached through anyException. For
        ' example, if only ex:= is given and it holds a SqlException, every sqlException spelling
        ' is Nothing, so the TryCast yields it and it goes out as the SQL exception.
        Dim anySqlException As SqlException = If(sqlException, If(sqlEx, If(sx, If(sqlE, If(nSqlException, If(nSQLEx, If(sexception, TryCast(anyException, SqlException))))))))
        ' The two exception slots are exclusive: once a SqlException is found, the general
        ' exception is passed as Nothing even if a different one was given, so a call with both
        ' ex:= and sqlEx:= reports only the SQL one. The last argument is True when any security
        ' flag is set or success is False.
        item.Finalise(UserName(webUserName, loggedinuser, ProcResult),
                      StartTimeTicks(FirstOf(startTimer, startTick, startTicks, queryExecutionTime, ExecutionMS)),
                      If(errorMessage, If(ErrMsg, If(ExtendedErrorMessage, If(lastExtendedErrorMessage, rowSecurityErrorMessage)))),
                      If(anySqlException Is Nothing, anyException, Nothing),
                      anySqlException,
                      isWebUIDRequired OrElse isSecurityError OrElse isRowSecurityBlocked OrElse rowSecurity OrElse RowSecurityError OrElse RowSecurityIssue OrElse Not success)
        ' A result that is not to be kept in the cache expires at once.
        If Not updateCache Then item.CacheExpiryMins = 0
    End Sub

    ''' <summary>
    ''' Mirrors the CacheItem overload for ProcResult, except that isSecurityError, not
    ''' isWebUIDRequired, is the sixth positional parameter. Positional calls therefore bind
    ''' differently on the two types, though both flags feed the same final argument.
    ''' </summary>
    <Extension>
    Friend Sub Finalise(item As ProcResult,
        Optional webUserName As Object = Nothing, Optional startTimer As Object = Nothing, Optional errorMessage As String = Nothing,
        Optional exception As Exception = Nothing, Optional sqlException As SqlException = Nothing, Optional isSecurityError As Boolean = False,
        Optional loggedinuser As String = Nothing, Optional ProcResult As String = Nothing,
        Optional startTick As Object = Nothing, Optional startTicks As Object = Nothing, Optional queryExecutionTime As Object = Nothing, Optional ExecutionMS As Object = Nothing,
        Optional ErrMsg As String = Nothing, Optional ExtendedErrorMessage As String = Nothing, Optional lastExtendedErrorMessage As String = Nothing, Optional rowSecurityErrorMessage As String = Nothing,
        Optional ex As Exception = Nothing, Optional e As Exception = Nothing, Optional caughtException As Exception = Nothing, Optional generalex As Exception = Nothing, Optional GenEx As Exception = Nothing,
        Optional vbex As Exception = Nothing, Optional nEx As Exception = Nothing, Optional nException As Exception = Nothing, Optional netException As Exception = Nothing,
        Optional genericException As Exception = Nothing, Optional other As Exception = Nothing,
        Optional sqlEx As SqlException = Nothing, Optional sx As SqlException = Nothing, Optional sqlE As SqlException = Nothing, Optional nSqlException As SqlException = Nothing,
        Optional nSQLEx As SqlException = Nothing, Optional sexception As SqlException = Nothing,
        Optional isWebUIDRequired As Boolean = False, Optional isRowSecurityBlocked As Boolean = False, Optional rowSecurity As Boolean = False, Optional RowSecurityError As Boolean = False, Optional RowSecurityIssue As Boolean = False,
        Optional success As Boolean = True, Optional updateCache As Boolean = True)

        ' Exceptions are resolved in the same order as in the CacheItem overload, so both item
        ' types report a given call alike.
        Dim anyException As Exception = FirstOf(exception, ex, e, caughtException, generalex, GenEx, vbex, nEx, nException, netException, genericException, other)
        Dim anySqlException As SqlException = If(sqlException, If(sqlEx, If(sx, If(sqlE, If(nSqlException, If(nSQLEx, If(sexception, TryCast(anyException, SqlException))))))))
        ' The flags are listed in a different order than in the CacheItem overload, but OrElse
        ' makes the result the same: True if any flag is set or success is False.
        item.Finalise(UserName(webUserName, loggedinuser, ProcResult),
                      StartTimeTicks(FirstOf(startTimer, startTick, startTicks, queryExecutionTime, ExecutionMS)),
                      If(errorMessage, If(ErrMsg, If(ExtendedErrorMessage, If(lastExtendedErrorMessage, rowSecurityErrorMessage)))),
                      If(anySqlException Is Nothing, anyException, Nothing),
                      anySqlException,
                      isSecurityError OrElse isWebUIDRequired OrElse isRowSecurityBlocked OrElse rowSecurity OrElse RowSecurityError OrElse RowSecurityIssue OrElse Not success)
    End Sub

    ''' <summary>
    ''' Returns Nothing when every value is Nothing or none is passed. The Class constraint is what
    ''' lets the lambda compare each value with Nothing.
    ''' </summary>
    Private Function FirstOf(Of T As Class)(ParamArray values() As T) As T
        Return values.FirstOrDefault(Function(v) v IsNot Nothing)
    End Function

    ''' <summary>
    ''' Takes the first argument that is a String, and OfType also skips Nothing. Because
    ''' webUserName is Object, a non-string value there is passed over; for example, (42, "user1",
    ''' Nothing) gives "user1".
    ''' </summary>
    Private Function UserName(ParamArray values() As Object) As String
        Return values.OfType(Of String).FirstOrDefault
    End Function

    ''' <summary>
    ''' DateTime ticks from a tick count, a start Date or a running Stopwatch; Nothing otherwise.
    ''' </summary>
    Private Function StartTimeTicks(value As Object) As Long?
        ' A Date gives its own ticks, so the start is read as a point in time, not as a duration.
        If TypeOf value Is Date Then Return DirectCast(value, Date).Ticks
        ' A Stopwatch is turned into the moment it started, which is now minus elapsed. For
        ' example, a Stopwatch showing 2 seconds gives Date.Now.Ticks minus 20,000,000, since one
        ' tick is 100 ns.
        If TypeOf value Is Stopwatch Then Return Date.Now.Ticks - DirectCast(value, Stopwatch).Elapsed.Ticks
        ' Integer and Long are taken as tick counts already; other numeric types such as Double or
        ' Decimal fall through to Nothing.
        If TypeOf value Is Long OrElse TypeOf value Is Integer Then Return Convert.ToInt64(value)
        ' Nothing, which includes a null argument, means no start time is passed on to the item's
        ' Finalise.
        Return Nothing
    End Function

End Module
