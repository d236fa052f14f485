' Saves a tax return type to country link through a stored procedure and reports the CountryID the
' procedure hands back as the result's return value. Save builds the parameters and a ProcResult,
' then runs the procedure on its own connection. It records the save for cache expiry outside the
' web and finalises the result with the timing or error. In its Finally it always clears the
' Country silo's cache, so later Country reads go back to the database.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturnTypeCountry
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "TaxReturnTypeCountry"

    Default ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' CountryID is passed both in and out, and the procedure's output value becomes ReturnValue.
    ''' </summary>
    Public Function Save(CountryID As Integer?, TaxReturnTypeID As Integer?) As ProcResult

        Dim params As New List(Of SqlParameter)
        Dim strSecureName As String = Nothing

        ' Set the last activity date
        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            ' The read-back below looks up '@CountryID', so the name this helper produces must
            ' match that.
            params.Add(ParameterHelper.CreateParameter("CountryID", SqlDbType.Int, ParameterDirection.InputOutput, CountryID))
            params.Add(ParameterHelper.CreateParameter("TaxReturnTypeID", SqlDbType.Int, ParameterDirection.Input, TaxReturnTypeID))
            Dim result As New ProcResult With {
                .ProcName = "usp_SaveTaxReturnTypeCountry",
                .RootName = "TaxReturnTypeCountry",
                .Parameters = params,
                .ProcType = Enums.ProcType.SAVE
            }

            ' Show the HourGlass (if configured to do so)
            RENNONOR.ShowDALHourGlass?.Invoke()

            ' Execute the SP
            Dim dbFramework As New Connection
            Dim dbCommand As SqlCommand
            Dim startTicks As Long = DateTime.Now.Ticks
            Try
                If Not dbFramework.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database,
                                            _appDbCredentials.UserName,
                                            _appDbCredentials.Password) Then

                    Throw New Exception(dbFramework.ConnectionError)
                End If

                dbCommand = New SqlCommand With {
                    .Connection = dbFramework.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxReturnTypeCountry),
                    .CommandText = result.ProcName
                }
                dbCommand.Parameters.AddRange(params.ToArray)
                dbCommand.ExecuteNonQuery()

                ' A null output is treated as a failure: the exception is caught below and
                ' finalised as a general error.
                If dbCommand.Parameters("@CountryID").Value Is DBNull.Value Then _
                    Throw New Exception("No value was returned for CountryID")
                result.ReturnValue = dbCommand.Parameters("@CountryID").Value

                ' The expiry record is written only when RENNONOR.IsWeb is False, and only after a
                ' successful execute.
                If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxReturnTypeCountry)
                result.Finalise(strSecureName, startTicks,,,, False)

            Catch ex As SqlException
                result.Finalise(strSecureName, startTicks, Nothing, Nothing, ex, False)
            Catch ex As Exception
                result.Finalise(strSecureName, startTicks, Nothing, ex, Nothing, False)
            Finally
                ' This sits in Finally, so the Country cache is cleared even when the save failed
                ' or the connection never opened.
                CacheExpiry.ExpireSaveRelatedCache()
                dbFramework?.CloseConn()
                dbFramework.Dispose()
            End Try
            Return result

        Finally
            ' Hide the HourGlass (if configured to do so)
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace
