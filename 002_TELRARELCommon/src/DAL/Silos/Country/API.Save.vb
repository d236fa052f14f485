Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.Country
  ''' <summary>
  ''' The save behind the Country list's editable grid (Country.List Save button), written like the
  ''' TaxAuthority save.
  ''' </summary>
  Partial Public Class API

    ''' <summary>
    ''' Inserts or updates a country through usp_SaveCountry. ReturnValue holds the CountryID that
    ''' the procedure sends back. DBProcData holds no number for usp_SaveCountry, so it runs with
    ''' usp_GetCountry's timeout.
    ''' </summary>
    Public Function Save(
                         CountryID As Integer?,
                         CountryName As String,
                         CCHClientCountryCode As String,
                         CCHTaxCountryCode As String,
                         IsBFRApproved As Boolean,
                         IsSelfEmploymentTaxExempt As Boolean,
                         HasTaxCompanySocialSecurityAgreement As Boolean,
                         TaxReturnTypeID As Integer?
                         ) As ProcResult

      Dim sqlParams As New List(Of SqlParameter)
      Dim oSQLConnStr As String = Nothing

      RENNONOR.LastActivityDateTime = Date.Now
      Try
        ' InputOutput, so a Nothing ID is sent in and the procedure writes the saved ID back.
        sqlParams.Add(Helpers.ParameterHelper.CreateParameter("CountryID", SqlDbType.Int, ParameterDirection.InputOutput, CountryID))
        sqlParams.Add(Helpers.ParameterHelper.CreateParameter("CountryName", SqlDbType.VarChar, ParameterDirection.Input, CountryName))
        sqlParams.Add(Helpers.ParameterHelper.CreateParameter("CCHClientCountryCode", SqlDbType.VarChar, ParameterDirection.Input, CCHClientCountryCode))
        sqlParams.Add(Helpers.ParameterHelper.CreateParameter("CCHTaxCountryCode", SqlDbType.VarChar, ParameterDirection.Input, CCHTaxCountryCode))
        sqlParams.Add(Helpers.ParameterHelper.CreateParameter("IsBFRApproved", SqlDbType.Bit, ParameterDirection.Input, IsBFRApproved))
        sqlParams.Add(Helpers.ParameterHelper.CreateParameter("IsSelfEmploymentTaxExempt", SqlDbType.Bit, ParameterDirection.Input, IsSelfEmploymentTaxExempt))
        sqlParams.Add(Helpers.ParameterHelper.CreateParameter("HasTaxCompanySocialSecurityAgreement", SqlDbType.Bit, ParameterDirection.Input, HasTaxCompanySocialSecurityAgreement))
        sqlParams.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnTypeID", SqlDbType.Int, ParameterDirection.Input, TaxReturnTypeID))

        Dim oResult As New ProcResult
        oResult.ProcName = "usp_SaveCountry"
        oResult.RootName = "Country"
        oResult.Parameters = sqlParams
        oResult.ProcType = ProcType.SAVE

        'Call out to the ShowHourGlass delegate if it has been set.
        RENNONOR.ShowDALHourGlass?.Invoke()
        Using sqlDbConn As New Connection
          Dim sqlCmd As SqlCommand
          Dim id As Long = Date.Now.Ticks

          Try
            'Open the database connection
            If Not sqlDbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(sqlDbConn.ConnectionError)
            End If

            sqlCmd = New SqlCommand With {.Connection = sqlDbConn.Conn, .CommandType = Data.CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetCountry), .CommandText = oResult.ProcName}

            'Add the SQL Parameters to the SQL Command
            sqlCmd.Parameters.AddRange(sqlParams.ToArray)

            'Execute the command
            sqlCmd.ExecuteNonQuery()

            'check retVal for exceptions
            If sqlCmd.Parameters("@CountryID").Value Is DBNull.Value Then
              Throw New Exception("No value was returned for CountryID")
            Else
              oResult.ReturnValue = DirectCast(sqlCmd.Parameters("@CountryID").Value, Integer?)
            End If

            oResult.Finalise(oSQLConnStr, id, Nothing, Nothing, Nothing, False)

          Catch sqlEx As SqlException
            oResult.Finalise(oSQLConnStr, id, Nothing, Nothing, sqlEx, False)
          Catch ex As Exception
            oResult.Finalise(oSQLConnStr, id, Nothing, ex, Nothing, False)
          Finally
            ' This is in Finally, so related caches expire even when the save fails.
            CacheExpiry.ExpireSaveRelatedCache()
            'Close and clean up the database connection
            sqlDbConn.CloseConn()
            sqlDbConn.Dispose()
          End Try
        End Using

        ' Errors come back inside the result from Finalise and are not thrown to the caller.
        Return oResult

      Finally
        'Hide the HourGlass
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class
End Namespace
