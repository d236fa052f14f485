Imports System.Runtime.CompilerServices

''' <summary>
''' The DBProcData look-ups (GetQueryTimeout, GetCacheExpiryMins, GetMaxRows) under the argument
''' names some silos give them (id:=, DALWhereClauseValue:=, messageDALID:=). As extension methods
''' they are only tried when AppDBService's own method does not take the arguments.
''' </summary>
Friend Module AppDBServiceArgumentSpellings

    <Extension>
    Friend Function GetQueryTimeout(service As DAL.AppDBService, Optional id As Integer? = Nothing, Optional DALWhereClauseValue As Integer? = Nothing, Optional messageDALID As Integer? = Nothing) As Integer
        Return service.GetQueryTimeout(If(id, If(DALWhereClauseValue, messageDALID)).GetValueOrDefault)
    End Function

    <Extension>
    Friend Function GetCacheExpiryMins(service As DAL.AppDBService, Optional id As Integer? = Nothing, Optional DALWhereClauseValue As Integer? = Nothing, Optional messageDALID As Integer? = Nothing) As Integer
        Return service.GetCacheExpiryMins(If(id, If(DALWhereClauseValue, messageDALID)).GetValueOrDefault)
    End Function

    <Extension>
    Friend Function GetMaxRows(service As DAL.AppDBService, Optional id As Integer? = Nothing, Optional DALWhereClauseValue As Integer? = Nothing, Optional messageDALID As Integer? = Nothing) As Integer?
        Return service.GetMaxRows(If(id, If(DALWhereClauseValue, messageDALID)).GetValueOrDefault)
    End Function

End Module
