' Reads, saves and deletes tax property rows through stored procedures, opening each connection
' with the credentials passed in at construction. Get applies the row-security and user checks,
' removes expired entries from an in-memory list of CacheItem results, and reuses the matching
' entry with the latest expiry. Only when nothing matches does it run the read procedure, trim the
' table to the configured row limit and store the result in the list. Save and Delete run the same
' checks before touching data, in this order: user lookup, role permission, then row permission.
' When change logging is on, they read the current row first so the change log can hold old and
' new values with readable lookup names. Every public method hides the hourglass on the way out,
' whichever path it took.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxProperty
  ''' <summary>
  ''' Each instance keeps its own cache list, so two API objects built with the same credentials do
  ''' not share cached results.
  ''' </summary>
  Public Class API

    ''' <summary>
    ''' Supplies the server, database, user name and password for every connection that Get, Save
    ''' and Delete open. It is set once in the constructor and never replaced.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Stores the credentials only; no connection is opened until one of the methods runs.
    ''' </summary>
    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Holds the results of earlier Get calls. An item is added only after its data table has been
    ''' filled, so any entry found here already has MasterData and lets Get skip the database.
    ''' Expired items are removed at the start of each Get, not on a timer.
    ''' </summary>
    Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxProperty"

    ''' <summary>
    ''' True only when exactly one cached item carries this id, so no matches and duplicate matches
    ''' both give False. The check ignores expiry, so an expired item still counts until the next
    ''' Get removes it.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    ''' <summary>
    ''' Returns the tax property result for an optional ID: from the cache when a live matching
    ''' entry exists, otherwise from usp_GetTaxProperty. Denials and database errors also come back
    ''' as a CacheItem instead of an exception, so callers must check Success. A call with no
    ''' TaxPropertyID goes through the same matching, so ExactMatch alone decides whether a cached
    ''' result is reused for it.
    ''' </summary>
    Public Function [Get](Optional TaxPropertyID? As Integer = Nothing, Optional WebUID? As Integer = Nothing) As CacheItem

      ' Built before any check so that the early returns below have an object to finalise. It is
      ' replaced if a cached item matches.
      Dim CacheItem As New CacheItem(TaxPropertyID)
      CacheItem.ProcName = "usp_GetTaxProperty"
      CacheItem.RootName = "TaxProperty"
      CacheItem.RootDisplayName = "TaxProperty"
      ' Stays Nothing unless a WebUID is given; Finalise receives it either way.
      Dim CompositeUsername As String = Nothing

      ' Set before any check, so even a refused request updates the last activity time.
      RENNONOR.LastActivityDateTime = Date.Now

      Try

        ' Under row security a caller must identify itself. With no WebUID the item is finalised
        ' with its last argument True and returned without any database access. The outer Finally
        ' still runs, so HideDALHourGlass fires even though ShowDALHourGlass was never called.
        If RENNONOR.IsRowSecurity AndAlso
       Not WebUID.HasValue Then
          CacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return CacheItem
        End If

        If WebUID.HasValue Then
          ' Resolves the web user to a composite user name for Finalise. A failed lookup ends the
          ' call and passes on the lookup's extended error message.
          Dim dbuser = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
          If Not dbuser.Success Then
            CacheItem.Finalise(CompositeUsername, Nothing, dbuser.ExtendedErrorMessage, Nothing, Nothing, False)
            Return CacheItem
          End If
          ' Reads row 0 directly, so a successful user lookup is expected to return at least one
          ' row.
          CompositeUsername = dbuser.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
        End If

        ' Removes expired entries. VB evaluates the For bound once, so the loop runs as many times
        ' as there were items at the start. A BlockingCollection is backed by a FIFO queue by
        ' default, so each take-and-re-add moves one item to the back and each item is visited
        ' once. Example: three items with one expired leaves two in the list.
        For n = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          ' TryTake without a timeout returns False at once if the list is empty, and an expired
          ' item is simply not put back. An item is kept only if ExpiryDateTime is strictly later
          ' than now, so an item expiring at this exact moment is dropped.
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next

        ' Orders by latest expiry first, so when several entries match the same ID, the one that
        ' lives longest is reused.
        For Each item In CacheItemList.OrderByDescending(Function(loopitem) loopitem.ExpiryDateTime)

          ' An entry is skipped unless its TaxPropertyID passes ExactMatch against the requested
          ' value; entries with IsMaxRows set are tested the same way.
          If item.IsMaxRows Then
            If Not item.TaxPropertyID.ExactMatch(TaxPropertyID) Then
              Continue For
            End If
          Else
            If Not item.TaxPropertyID.ExactMatch(TaxPropertyID) Then
              Continue For
            End If
          End If

          ' The cached object itself becomes the working item. Later steps, including ApplyLinq,
          ' act on that shared object, not on a copy made here.
          CacheItem = item

          Exit For

        Next

        ' MasterData is Nothing only for the fresh item built above, because cached entries are
        ' added after their table is set. This block is therefore the cache-miss path.
        If CacheItem.MasterData Is Nothing Then

          ' The tick count becomes the id that CacheExists looks up.
          CacheItem.CacheItemID = Date.Now.Ticks
          ' Timeout, expiry minutes and row cap are read for this procedure from
          ' RENNONOR.DataLayer on each load. A changed setting applies from the next cache miss
          ' and leaves already-cached items as they were.
          CacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetTaxProperty)
          CacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetTaxProperty)
          CacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetTaxProperty)

          Dim cn As New Connection   'define here so we can finally this in all instances
          Dim cmd As SqlCommand
          Dim da As New SqlDataAdapter
          Dim dt As New DataTable
          ' Start time in ticks; Finalise receives it on success and on failure.
          Dim started As Long = Date.Now.Ticks
          ' The parameters are recorded on the item before the command runs, so a failed load
          ' still carries them.
          CacheItem.Parameters = CacheItem.SQLParameters

          Try

            ' Shown only on this database path; a cache hit returns without showing it.
            RENNONOR.ShowDALHourGlass?.Invoke()

            ' A failed open becomes an exception carrying the connection's error text. It is then
            ' reported through the general catch below, with the same timing argument as other
            ' failures.
            If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(cn.ConnectionError)
            End If

            cmd = New SqlCommand With
            {
              .Connection = cn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = CacheItem.QueryTimeout,
              .CommandText = CacheItem.ProcName
            }

            ' The command's parameters come from the same item whose Parameters were set above.
            cmd.Parameters.AddRange(CacheItem.SQLParameters.ToArray)

            da.SelectCommand = cmd

            ' BeginLoadData and EndLoadData turn off notifications, index maintenance and
            ' constraints while Fill adds the rows, then apply them once at the end.
            dt.BeginLoadData()
            da.Fill(dt)
            dt.EndLoadData()

            ' Rows beyond MaxRows are dropped and the item is flagged. Example: MaxRows 500 with
            ' 620 rows returned gives a 500-row table with IsMaxRows True. Exactly 500 rows are
            ' kept whole and not flagged. With no MaxRows configured, the table is kept as filled.
            If CacheItem.MaxRows.HasValue AndAlso
           dt.Rows.Count > CacheItem.MaxRows Then
              CacheItem.IsMaxRows = True
              dt = dt.AsEnumerable.Take(CacheItem.MaxRows).CopyToDataTable
            End If

            CacheItem.MasterData = dt

            ' Added to the cache before Finalise, and only after a successful fill. If an
            ' exception occurs above, the item never enters the list, so the next Get goes back to
            ' the database.
            CacheItemList.Add(CacheItem)

            CacheItem.Finalise(CompositeUsername, started, Nothing, Nothing, Nothing, False)

          Catch MSEx As SqlException

            ' SQL Server errors go in the fifth Finalise argument and other exceptions in the
            ' fourth, so the two kinds stay distinguishable.
            CacheItem.Finalise(CompositeUsername, started, Nothing, Nothing, MSEx, False)

          Catch ex As Exception

            CacheItem.Finalise(CompositeUsername, started, Nothing, ex, Nothing, False)

          Finally

            ' Runs on success and failure alike; the data adapter is disposed here as well.
            If cn IsNot Nothing Then
              cn.CloseConn()
            End If
            cn.Dispose()
            da.Dispose()

          End Try

          ' On failure, the unfinished item is returned without calling ApplyLinq or the max-rows
          ' handler.
          If Not CacheItem.Success Then
            Return CacheItem
          End If

        End If

        ' Also fires for cache hits, because a reused entry keeps the IsMaxRows flag it was stored
        ' with.
        If CacheItem.IsMaxRows Then
          RENNONOR.HandleDALIsMaxRows?.Invoke(CacheItem)
        End If

        ' Callers receive ApplyLinq's result for this WebUID, not the working item directly.
        Return CacheItem.ApplyLinq(WebUID)
      Finally
        ' Runs on every exit, including cache hits and early returns where the hourglass was never
        ' shown.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

    ''' <summary>
    ''' Inserts or updates one tax property through usp_SaveTaxProperty and returns a ProcResult
    ''' whose ReturnValue holds the ID that the procedure sends back. Passing a TaxPropertyID turns
    ''' on the read of old values for the change log; passing Nothing leaves every old value
    ''' Nothing. ClientID is used only by the row-security check.
    ''' </summary>
    Public Function Save(TaxPropertyID? As Integer,
                       TaxReturnID? As Integer,
TSJTypeID? As Integer,
PropertyAddressID? As Integer,
RentDays? As Integer,
ResidentDays? As Integer,
ConvertToRentDate? As Date,
CurrencyID? As Integer,
PurchaseDate? As Date,
PurchasePrice? As Decimal,
CurrentValue? As Decimal,
LandValue? As Decimal,
RentAmt? As Decimal,
OtherIncomeAmt? As Decimal,
SharedOwnershipYNAnswerID? As Integer,
TaxRelationshipID? As Integer,
OtherRelationshipText As String,
OwnershipPercent? As Decimal,
EverRentedYNAnswerID? As Integer,
PropertyImprovementYNAnswerID? As Integer,
PropertyExpenseDocYNAnswerID? As Integer,
PropertyExpenseYNAnswerID? As Integer,
WebUID? As Integer, Optional ClientID? As Integer = Nothing) As ProcResult

      ' The parameters are built before the security checks, so the ProcResult carries them even
      ' when the save is refused.
      Dim prmList As New List(Of SqlParameter)
      Dim CompositeUserName As String = Nothing
      ' True when an existing ID is supplied. It decides whether old values are read. It is also
      ' passed to ChangeLogHelper, and it chooses 2 rather than 1 for ChangeLog.Save.
      Dim ChangeLogAdd As Boolean = TaxPropertyID.HasValue
      ' Default taken from RENNONOR; replaced by the user's own flag when a WebUID is given.
      Dim ChangeLogYN As Boolean = RENNONOR.HasChangeLog

      RENNONOR.LastActivityDateTime = Date.Now

      Try

        ' The only InputOutput parameter. It carries any existing ID in and the saved row's ID
        ' back out, and it is read after ExecuteNonQuery.
        prmList.Add(ParameterHelper.CreateParameter("TaxPropertyID", SqlDbType.Int, ParameterDirection.InputOutput, TaxPropertyID))
        prmList.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
        prmList.Add(ParameterHelper.CreateParameter("TSJTypeID", SqlDbType.Int, ParameterDirection.Input, TSJTypeID))
        prmList.Add(ParameterHelper.CreateParameter("PropertyAddressID", SqlDbType.Int, ParameterDirection.Input, PropertyAddressID))
        prmList.Add(ParameterHelper.CreateParameter("RentDays", SqlDbType.Int, ParameterDirection.Input, RentDays))
        prmList.Add(ParameterHelper.CreateParameter("ResidentDays", SqlDbType.Int, ParameterDirection.Input, ResidentDays))
        prmList.Add(ParameterHelper.CreateParameter("ConvertToRentDate", SqlDbType.Date, ParameterDirection.Input, ConvertToRentDate))
        prmList.Add(ParameterHelper.CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, CurrencyID))
        prmList.Add(ParameterHelper.CreateParameter("PurchaseDate", SqlDbType.Date, ParameterDirection.Input, PurchaseDate))
        prmList.Add(ParameterHelper.CreateParameter("PurchasePrice", SqlDbType.Decimal, ParameterDirection.Input, PurchasePrice))
        prmList.Add(ParameterHelper.CreateParameter("CurrentValue", SqlDbType.Decimal, ParameterDirection.Input, CurrentValue))
        prmList.Add(ParameterHelper.CreateParameter("LandValue", SqlDbType.Decimal, ParameterDirection.Input, LandValue))
        prmList.Add(ParameterHelper.CreateParameter("RentAmt", SqlDbType.Decimal, ParameterDirection.Input, RentAmt))
        prmList.Add(ParameterHelper.CreateParameter("OtherIncomeAmt", SqlDbType.Decimal, ParameterDirection.Input, OtherIncomeAmt))
        prmList.Add(ParameterHelper.CreateParameter("SharedOwnershipYNAnswerID", SqlDbType.Int, ParameterDirection.Input, SharedOwnershipYNAnswerID))
        prmList.Add(ParameterHelper.CreateParameter("TaxRelationshipID", SqlDbType.Int, ParameterDirection.Input, TaxRelationshipID))
        prmList.Add(ParameterHelper.CreateParameter("OtherRelationshipText", SqlDbType.VarChar, ParameterDirection.Input, OtherRelationshipText))
        prmList.Add(ParameterHelper.CreateParameter("OwnershipPercent", SqlDbType.Decimal, ParameterDirection.Input, OwnershipPercent))
        prmList.Add(ParameterHelper.CreateParameter("EverRentedYNAnswerID", SqlDbType.Int, ParameterDirection.Input, EverRentedYNAnswerID))
        prmList.Add(ParameterHelper.CreateParameter("PropertyImprovementYNAnswerID", SqlDbType.Int, ParameterDirection.Input, PropertyImprovementYNAnswerID))
        prmList.Add(ParameterHelper.CreateParameter("PropertyExpenseDocYNAnswerID", SqlDbType.Int, ParameterDirection.Input, PropertyExpenseDocYNAnswerID))
        prmList.Add(ParameterHelper.CreateParameter("PropertyExpenseYNAnswerID", SqlDbType.Int, ParameterDirection.Input, PropertyExpenseYNAnswerID))
        ' WebUID is also sent to the procedure, not only used for the checks in this method.
        prmList.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

        Dim ProcResult As New ProcResult With
        {
          .ProcName = "usp_SaveTaxProperty",
          .RootName = "TaxProperty",
          .Parameters = prmList,
          .ProcType = Enums.ProcType.SAVE
        }

        'Row Security Check - If no access, return.
        If RENNONOR.IsRowSecurity AndAlso
           Not WebUID.HasValue Then
          ' Same rule as Get: under row security, a save without a WebUID is refused before any
          ' user lookup or database write.
          ProcResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return ProcResult
        End If

        If WebUID.HasValue Then
          Dim DBUserResult = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
          If Not DBUserResult.Success Then
            ProcResult.Finalise(CompositeUserName, Nothing, DBUserResult.ExtendedErrorMessage, Nothing, Nothing, False)
            Return ProcResult
          End If
          ' Row 0 is read directly, so a successful user lookup must return a row.
          CompositeUserName = DBUserResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
          ' For the rest of the call, the user's change-log flag replaces RENNONOR.HasChangeLog.
          ChangeLogYN = DBUserResult.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

          ' Role check, passing the fixed value 561 and the user's role ID. A failed call returns
          ' its error; an empty result refuses the save with the role message.
          DBUserResult = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, DBUserResult.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
          If Not DBUserResult.Success Then
            ProcResult.Finalise(CompositeUserName, Nothing, DBUserResult.ExtendedErrorMessage, Nothing, Nothing, False)
            Return ProcResult
          End If

          If DBUserResult.Data.IsEmpty Then
            ProcResult.Finalise(CompositeUserName, Nothing,
                                     "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
            Return ProcResult
          End If

          ' The row check runs after the role check and uses ClientID, which is Nothing when
          ' omitted. Again, an empty result refuses the save.
          DBUserResult = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
          If Not DBUserResult.Success Then
            ProcResult.Finalise(CompositeUserName, Nothing, DBUserResult.ExtendedErrorMessage, Nothing, Nothing, False)
            Return ProcResult
          End If

          If DBUserResult.Data.IsEmpty Then
            ProcResult.Finalise(CompositeUserName, Nothing,
                                     "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
            Return ProcResult
          End If
        End If

        ' The hourglass shows from here on; the outer Finally hides it on every path, including
        ' the refusals above.
        RENNONOR.ShowDALHourGlass?.Invoke()

        ' The first flag is ChangeLogAdd; Delete builds its helper with False, True, False
        ' instead.
        Dim changelog As New ChangeLogHelper(ChangeLogAdd, False, False)

        '######   Get old values from the database if we need them   ######'
        Dim changelogresult As CacheItem = Nothing
        ' Old values start as Nothing. When no row is read, every Compare below receives Nothing
        ' as the previous value.
        Dim ChangeTaxPropertyID, ChangeTaxTaxReturnID, ChangeTSJTypeID, ChangePropertyAddressID, ChangeRentDays, ChangeResidentDays As System.Nullable(Of Integer)
        Dim ChangeConvertToRentDate As System.Nullable(Of Date)
        Dim ChangeCurrencyID As System.Nullable(Of Integer)
        Dim ChangePurchaseDate As System.Nullable(Of Date)
        Dim ChangePurchasePrice, ChangeCurrentValue, ChangeLandValue, ChangeRentAmt, ChangeOtherIncomeAmt As System.Nullable(Of Decimal)
        Dim ChangeSharedOwnershipYNAnswerID, ChangeTaxRelationshipID As System.Nullable(Of Integer)
        Dim ChangeOtherRelationshipText As String
        Dim ChangeOwnershipPercent As System.Nullable(Of Decimal)
        Dim ChangeEverRentedYNAnswerID, ChangePropertyImprovementYNAnswerID, ChangePropertyExpenseDocYNAnswerID, ChangePropertyExpenseYNAnswerID As System.Nullable(Of Integer)

        ' Comparisons run only when change logging is on, while old values are read only for an
        ' existing ID.
        If ChangeLogYN Then

          If ChangeLogAdd Then

            ' Reads the current row before the save. A failed read stops the save before anything
            ' is written, and that Finalise passes no user name.
            changelogresult = RENNONOR.DataLayer.TaxProperty.Get(TaxPropertyID, WebUID)
            If Not changelogresult.Success Then
              ProcResult.Finalise(Nothing, Nothing, changelogresult.ExtendedErrorMessage, Nothing, Nothing, False)
              Return ProcResult
            End If

            ' An ID that matches no row leaves the old values Nothing, so each Compare gets
            ' Nothing as the old value.
            If changelogresult.Data.IsNotEmpty() Then

              ChangeTaxPropertyID = changelogresult.Data.Rows(0).Field(Of System.Nullable(Of Integer))(TaxProperty.Fields.TAXPROPERTYID)
              ChangeTaxTaxReturnID = changelogresult.Data.Rows(0).Field(Of System.Nullable(Of Integer))(TaxProperty.Fields.TAXRETURNID)
              ChangeTSJTypeID = changelogresult.Data.Rows(0).Field(Of System.Nullable(Of Integer))(TaxProperty.Fields.TSJTYPEID)
              ChangePropertyAddressID = changelogresult.Data.Rows(0).Field(Of System.Nullable(Of Integer))(TaxProperty.Fields.PROPERTYADDRESSID)
              ChangeRentDays = changelogresult.Data.Rows(0).Field(Of System.Nullable(Of Integer))(TaxProperty.Fields.RENTDAYS)
              ChangeResidentDays = changelogresult.Data.Rows(0).Field(Of System.Nullable(Of Integer))(TaxProperty.Fields.RESIDENTDAYS)
              ChangeConvertToRentDate = changelogresult.Data.Rows(0).Field(Of System.Nullable(Of Date))(TaxProperty.Fields.CONVERTTORENTDATE)
              ChangeCurrencyID = changelogresult.Data.Rows(0).Field(Of System.Nullable(Of Integer))(TaxProperty.Fields.CURRENCYID)
              ChangePurchaseDate = changelogresult.Data.Rows(0).Field(Of System.Nullable(Of Date))(TaxProperty.Fields.PURCHASEDATE)
              ChangePurchasePrice = changelogresult.Data.Rows(0).Field(Of System.Nullable(Of Decimal))(TaxProperty.Fields.PURCHASEPRICE)
              ChangeCurrentValue = changelogresult.Data.Rows(0).Field(Of System.Nullable(Of Decimal))(TaxProperty.Fields.CURRENTVALUE)
              ChangeLandValue = changelogresult.Data.Rows(0).Field(Of System.Nullable(Of Decimal))(TaxProperty.Fields.LANDVALUE)
              ChangeRentAmt = changelogresult.Data.Rows(0).Field(Of System.Nullable(Of Decimal))(TaxProperty.Fields.RENTAMT)
              ChangeOtherIncomeAmt = changelogresult.Data.Rows(0).Field(Of System.Nullable(Of Decimal))(TaxProperty.Fields.OTHERINCOMEAMT)
              ChangeSharedOwnershipYNAnswerID = changelogresult.Data.Rows(0).Field(Of System.Nullable(Of Integer))(TaxProperty.Fields.SHAREDOWNERSHIPYNANSWERID)
              ChangeTaxRelationshipID = changelogresult.Data.Rows(0).Field(Of System.Nullable(Of Integer))(TaxProperty.Fields.TAXRELATIONSHIPID)
              ChangeOtherRelationshipText = changelogresult.Data.Rows(0).Field(Of String)(TaxProperty.Fields.OTHERRELATIONSHIPTEXT)
              ChangeOwnershipPercent = changelogresult.Data.Rows(0).Field(Of System.Nullable(Of Decimal))(TaxProperty.Fields.OWNERSHIPPERCENT)
              ChangeEverRentedYNAnswerID = changelogresult.Data.Rows(0).Field(Of System.Nullable(Of Integer))(TaxProperty.Fields.EVERRENTEDYNANSWERID)
              ChangePropertyImprovementYNAnswerID = changelogresult.Data.Rows(0).Field(Of System.Nullable(Of Integer))(TaxProperty.Fields.PROPERTYIMPROVEMENTYNANSWERID)
              ChangePropertyExpenseDocYNAnswerID = changelogresult.Data.Rows(0).Field(Of System.Nullable(Of Integer))(TaxProperty.Fields.PROPERTYEXPENSEDOCYNANSWERID)
              ChangePropertyExpenseYNAnswerID = changelogresult.Data.Rows(0).Field(Of System.Nullable(Of Integer))(TaxProperty.Fields.PROPERTYEXPENSEYNANSWERID)

            End If

          End If

          ' Each Compare receives, in order, a label, the new value, the old value, display text
          ' for the new value, display text for the old value, and a flag that is True only for
          ' the two date fields. Display texts are looked up only for ID fields.
          changelog.Compare(Of System.Nullable(Of Integer))("TaxPropertyID", TaxPropertyID, ChangeTaxPropertyID, Nothing, Nothing, False)

          changelog.Compare(Of System.Nullable(Of Integer))("TaxReturnID", TaxReturnID, ChangeTaxTaxReturnID, Nothing, Nothing, False)

          ' Each display lookup runs only when its ID has a value, and the ?. leaves the text
          ' Nothing when SafeRows(0) yields Nothing. These lookups run before the save, so each
          ' lookup field can cost two extra reads even if the save later fails.
          changelog.Compare(Of System.Nullable(Of Integer))("Taxpayer/Spouse/Joint", TSJTypeID, ChangeTSJTypeID,
                                                            If(TSJTypeID.HasValue, RENNONOR.DataLayer.TSJType.Get(TSJTypeID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing),
                                                            If(ChangeTSJTypeID.HasValue, RENNONOR.DataLayer.TSJType.Get(ChangeTSJTypeID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing), False)

          ' The address is logged by its short address text, looked up separately for the new ID
          ' and the old ID.
          changelog.Compare(Of System.Nullable(Of Integer))("Property Address", PropertyAddressID, ChangePropertyAddressID,
                                                            If(PropertyAddressID.HasValue, RENNONOR.DataLayer.Address.Get(PropertyAddressID, WebUID).Data.SafeRows(0)?.Field(Of String)(Address.Fields.SHORTADDRESS), Nothing),
                                                            If(ChangePropertyAddressID.HasValue, RENNONOR.DataLayer.Address.Get(ChangePropertyAddressID, WebUID).Data.SafeRows(0)?.Field(Of String)(Address.Fields.SHORTADDRESS), Nothing), False)

          changelog.Compare(Of System.Nullable(Of Integer))("Rented Days", RentDays, ChangeRentDays, Nothing, Nothing, False)

          changelog.Compare(Of System.Nullable(Of Integer))("Resident Days", ResidentDays, ChangeResidentDays, Nothing, Nothing, False)

          changelog.Compare(Of System.Nullable(Of Date))("Convert To Rent Date", ConvertToRentDate, ChangeConvertToRentDate, Nothing, Nothing, True)

          ' The currency is shown by its code, not its ID.
          changelog.Compare(Of System.Nullable(Of Integer))("Currency", CurrencyID, ChangeCurrencyID,
                                                            If(CurrencyID.HasValue, RENNONOR.DataLayer.Currency.Get(CurrencyID, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Currency.Fields.CURRENCYCODE), Nothing),
                                                            If(ChangeCurrencyID.HasValue, RENNONOR.DataLayer.Currency.Get(ChangeCurrencyID, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Currency.Fields.CURRENCYCODE), Nothing), False)

          changelog.Compare(Of System.Nullable(Of Date))("Purchase Date", PurchaseDate, ChangePurchaseDate, Nothing, Nothing, True)

          changelog.Compare(Of System.Nullable(Of Decimal))("Purchase Price", PurchasePrice, ChangePurchasePrice, Nothing, Nothing, False)

          changelog.Compare(Of System.Nullable(Of Decimal))("Current Value", CurrentValue, ChangeCurrentValue, Nothing, Nothing, False)

          changelog.Compare(Of System.Nullable(Of Decimal))("Land Value", LandValue, ChangeLandValue, Nothing, Nothing, False)

          changelog.Compare(Of System.Nullable(Of Decimal))("Rental Income", RentAmt, ChangeRentAmt, Nothing, Nothing, False)

          changelog.Compare(Of System.Nullable(Of Decimal))("Other Income", OtherIncomeAmt, ChangeOtherIncomeAmt, Nothing, Nothing, False)

          ' Every yes/no answer field is shown by its answer name through the same YNAnswer
          ' lookup, once for the new ID and once for the old ID.
          changelog.Compare(Of System.Nullable(Of Integer))("Ownership Shared?", SharedOwnershipYNAnswerID, ChangeSharedOwnershipYNAnswerID,
                                                            If(SharedOwnershipYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, SharedOwnershipYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                                            If(ChangeSharedOwnershipYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, ChangeSharedOwnershipYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)

          changelog.Compare(Of System.Nullable(Of Integer))("Relationship Type", TaxRelationshipID, ChangeTaxRelationshipID,
                                                            If(TaxRelationshipID.HasValue, RENNONOR.DataLayer.TaxRelationship.Get(TaxRelationshipID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxRelationship.Fields.TAXRELATIONSHIPNAME), Nothing),
                                                            If(ChangeTaxRelationshipID.HasValue, RENNONOR.DataLayer.TaxRelationship.Get(ChangeTaxRelationshipID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxRelationship.Fields.TAXRELATIONSHIPNAME), Nothing), False)

          changelog.Compare(Of String)("Other Relationship", OtherRelationshipText, ChangeOtherRelationshipText, Nothing, Nothing, False)

          changelog.Compare(Of System.Nullable(Of Decimal))("Ownership (%)", OwnershipPercent, ChangeOwnershipPercent, Nothing, Nothing, False)

          changelog.Compare(Of System.Nullable(Of Integer))("Ever Rented?", EverRentedYNAnswerID, ChangeEverRentedYNAnswerID,
                                                            If(EverRentedYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, EverRentedYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                                            If(ChangeEverRentedYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, ChangeEverRentedYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)

          changelog.Compare(Of System.Nullable(Of Integer))("Property Improvement?", PropertyImprovementYNAnswerID, ChangePropertyImprovementYNAnswerID,
                                                            If(PropertyImprovementYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, PropertyImprovementYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                                            If(ChangePropertyImprovementYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, ChangePropertyImprovementYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)

          changelog.Compare(Of System.Nullable(Of Integer))("Document Provided?", PropertyExpenseDocYNAnswerID, ChangePropertyExpenseDocYNAnswerID,
                                                            If(PropertyExpenseDocYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, PropertyExpenseDocYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                                            If(ChangePropertyExpenseDocYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, ChangePropertyExpenseDocYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)

          changelog.Compare(Of System.Nullable(Of Integer))("Property Expenses?", PropertyExpenseYNAnswerID, ChangePropertyExpenseYNAnswerID,
                                                            If(PropertyExpenseYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, PropertyExpenseYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                                                            If(ChangePropertyExpenseYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, ChangePropertyExpenseYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)

        End If


        Dim cn As New Connection   'define here so we can Finally this in all instances
        ' Start time in ticks for Finalise, taken just before the connection is opened.
        Dim started As Long = Date.Now.Ticks

        Try

          ' A failed open becomes an exception and is reported through the general catch.
          If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(cn.ConnectionError)
          End If

          ' The timeout is the save procedure's own setting, read fresh on each call.
          Dim cmd As New SqlCommand With
          {
            .Connection = cn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxProperty),
            .CommandText = ProcResult.ProcName
          }

          cmd.Parameters.AddRange(prmList.ToArray)
          ' ExecuteNonQuery fits here because the result comes back through the output parameter,
          ' not as a result set.
          cmd.ExecuteNonQuery()

          ' A DBNull output means the procedure returned no ID. Throwing sends that into the
          ' general catch, so the save is reported as failed and the change log is skipped. The
          ' name '@TaxPropertyID' must match the name ParameterHelper gave the parameter, or the
          ' indexer throws.
          If cmd.Parameters("@TaxPropertyID").Value Is DBNull.Value Then
            Throw New Exception("No value was returned for TaxPropertyID")
          Else
            ProcResult.ReturnValue = DirectCast(cmd.Parameters("@TaxPropertyID").Value, Integer?)
          End If

          ' Only callers outside the web record a cache-expiry entry for the save procedure.
          If Not RENNONOR.IsWeb Then
            RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxProperty)
          End If

          ProcResult.Finalise(CompositeUserName, started, Nothing, Nothing, Nothing, False)

        Catch MSEx As SqlException

          ProcResult.Finalise(CompositeUserName, started, Nothing, Nothing, MSEx, False)

        Catch ex As Exception

          ProcResult.Finalise(CompositeUserName, started, Nothing, ex, Nothing, False)

        Finally

          ' Runs whether or not the save succeeded, so related caches are expired even after a
          ' failure.
          CacheExpiry.ExpireSaveRelatedCache()

          'Insert ChangeLog
          If ChangeLogYN AndAlso
             ProcResult.Success AndAlso
             changelog.HasChanges Then
            ' The change log is written only after a successful save that changed something. The
            ' saved row is read again by ReturnValue to get its short address and tax return ID,
            ' so the log names the row as it stands after the save.
            Dim SavedInstanceResult = RENNONOR.DataLayer.TaxProperty.Get(ProcResult.ReturnValue, WebUID)
            ' Stays Nothing when the saved row has no tax return ID.
            Dim ChangeTaxReturnFullName As String
            Dim changeTaxReturnID = SavedInstanceResult.Data.SafeRows(0)?.Field(Of Integer?)(TaxProperty.Fields.TAXRETURNID)
            If changeTaxReturnID.HasValue Then
              ChangeTaxReturnFullName = RENNONOR.DataLayer.TaxReturn_Simple.Get(changeTaxReturnID, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
            End If
            ' The second argument is 2 when an existing ID was passed in and 1 otherwise.
            ' ProcResult.ReturnValue is logged as the row key, and the short address comes from
            ' the row read again after the save.
            RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(ChangeLogAdd, 2, 1), changelog.ChangeText, ProcResult.ReturnValue, SavedInstanceResult.Data.SafeRows(0)?.Field(Of String)(TaxProperty.Fields.PROPERTYSHORTADDRESS), changeTaxReturnID, ChangeTaxReturnFullName, Enums.DBChangeLogKey.TaxProperty, WebUID, Nothing, Nothing)
          End If

          ' The connection is closed and disposed after the change log step, whatever the outcome.
          If cn IsNot Nothing Then
            cn.CloseConn()
          End If
          cn.Dispose()

        End Try

        ' Reached after the inner Finally. Any failure has already been recorded on ProcResult by
        ' Finalise.
        Return ProcResult

      Finally
        ' Hides the hourglass on every exit, including refusals that happened before it was shown.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

    ''' <summary>
    ''' Deletes one tax property through usp_DeleteTaxProperty after the same user, role and row
    ''' checks as Save. When change logging is on, it reads the row first, because nothing is left
    ''' to read after the delete. Each stored value is then compared against Nothing.
    ''' </summary>
    Public Function Delete(TaxPropertyID? As Integer, Optional WebUID? As Integer = Nothing, Optional ClientID? As Integer = Nothing) As ProcResult

      Dim prmList As New List(Of SqlParameter)
      Dim CompositeUserName As String = Nothing
      ' Default taken from RENNONOR; replaced by the user's flag when a WebUID is given.
      Dim ChangeLogYN As Boolean = RENNONOR.HasChangeLog

      RENNONOR.LastActivityDateTime = Date.Now

      Try

        ' Both parameters are input only; the delete returns no ID.
        prmList.Add(ParameterHelper.CreateParameter("TaxPropertyID", SqlDbType.Int, ParameterDirection.Input, TaxPropertyID))
        prmList.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

        Dim ProcResult As New ProcResult With
        {
          .ProcName = "usp_DeleteTaxProperty",
          .RootName = "TaxProperty",
          .Parameters = prmList,
          .ProcType = Enums.ProcType.DELETE
        }

        'Row Security Check - If no access, return.
        If RENNONOR.IsRowSecurity AndAlso
           Not WebUID.HasValue Then
          ' Same rule as Get and Save: under row security, a delete without a WebUID is refused
          ' before any lookup.
          ProcResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return ProcResult
        End If

        If WebUID.HasValue Then
          Dim DBUserResult = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
          If Not DBUserResult.Success Then
            ProcResult.Finalise(CompositeUserName, Nothing, DBUserResult.ExtendedErrorMessage, Nothing, Nothing, False)
            Return ProcResult
          End If
          ' Row 0 is read directly, so a successful user lookup must return a row.
          CompositeUserName = DBUserResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
          ChangeLogYN = DBUserResult.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

          ' Same role check as Save, with the same fixed value and the user's role ID; an empty
          ' result refuses the delete.
          DBUserResult = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, DBUserResult.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
          If Not DBUserResult.Success Then
            ProcResult.Finalise(CompositeUserName, Nothing, DBUserResult.ExtendedErrorMessage, Nothing, Nothing, False)
            Return ProcResult
          End If

          If DBUserResult.Data.IsEmpty Then
            ProcResult.Finalise(CompositeUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
            Return ProcResult
          End If

          ' The row check follows the role check and uses ClientID, which may be Nothing; an empty
          ' result refuses the delete.
          DBUserResult = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
          If Not DBUserResult.Success Then
            ProcResult.Finalise(CompositeUserName, Nothing, DBUserResult.ExtendedErrorMessage, Nothing, Nothing, False)
            Return ProcResult
          End If

          If DBUserResult.Data.IsEmpty Then
            ProcResult.Finalise(CompositeUserName, Nothing,
                                   "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
            Return ProcResult
          End If
        End If

        ' Shown only after all checks pass; the outer Finally hides it on every path.
        RENNONOR.ShowDALHourGlass?.Invoke()

        ' Built with False, True, False, while Save passes ChangeLogAdd, False, False.
        Dim changelog As New ChangeLogHelper(False, True, False)

        '#################################################################'
        '######   Get old values from the database if we need them   ######'
        '#################################################################'
        Dim ChangeLogResult As CacheItem = Nothing
        ' The tax return ID and its full name are kept apart from the compared fields because they
        ' go to ChangeLog.Save as separate arguments.
        Dim changeTaxReturnID? As Integer
        Dim changeTaxReturnShortString As String
        Dim Change_TaxPropertyID As System.Nullable(Of Integer)
        Dim Change_TaxReturnID As System.Nullable(Of Integer)
        Dim Change_TSJTypeID As System.Nullable(Of Integer)
        Dim Change_PropertyAddressID As System.Nullable(Of Integer)
        Dim Change_RentDays As System.Nullable(Of Integer)
        Dim Change_ResidentDays As System.Nullable(Of Integer)
        Dim Change_ConvertToRentDate As System.Nullable(Of Date)
        Dim Change_CurrencyID As System.Nullable(Of Integer)
        Dim Change_PurchaseDate As System.Nullable(Of Date)
        Dim Change_PurchasePrice As System.Nullable(Of Decimal)
        Dim Change_CurrentValue As System.Nullable(Of Decimal)
        Dim Change_LandValue As System.Nullable(Of Decimal)
        Dim Change_RentAmt As System.Nullable(Of Decimal)
        Dim Change_OtherIncomeAmt As System.Nullable(Of Decimal)
        Dim Change_SharedOwnershipYNAnswerID As System.Nullable(Of Integer)
        Dim Change_TaxRelationshipID As System.Nullable(Of Integer)
        Dim Change_OtherRelationshipText As String
        Dim Change_OwnershipPercent As System.Nullable(Of Decimal)
        Dim Change_EverRentedYNAnswerID As System.Nullable(Of Integer)
        Dim Change_PropertyImprovementYNAnswerID As System.Nullable(Of Integer)
        Dim Change_PropertyExpenseDocYNAnswerID As System.Nullable(Of Integer)
        Dim Change_PropertyExpenseYNAnswerID As System.Nullable(Of Integer)

        If ChangeLogYN Then

          ' Read before the delete runs. A failed read stops the delete entirely, and nothing is
          ' removed.
          ChangeLogResult = RENNONOR.DataLayer.TaxProperty.Get(TaxPropertyID, WebUID)
          If Not ChangeLogResult.Success Then
            ProcResult.Finalise(Nothing, Nothing, ChangeLogResult.ExtendedErrorMessage, Nothing, Nothing, False)
            Return ProcResult
          End If

          ' SafeRows(0)?. gives Nothing when no row exists, and the full-name lookup is then
          ' skipped.
          changeTaxReturnID = ChangeLogResult.Data.SafeRows(0)?.Field(Of Integer?)(TaxProperty.Fields.TAXRETURNID)
          If changeTaxReturnID.HasValue Then
            changeTaxReturnShortString = RENNONOR.DataLayer.TaxReturn_Simple.Get(changeTaxReturnID, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
          End If

          ' With no row, nothing is compared and, below, no log entry is written.
          If ChangeLogResult.Data.IsNotEmpty() Then

            Change_TaxPropertyID = ChangeLogResult.Data.Rows(0).Field(Of System.Nullable(Of Integer))(TaxProperty.Fields.TAXPROPERTYID)
            Change_TaxReturnID = ChangeLogResult.Data.Rows(0).Field(Of System.Nullable(Of Integer))(TaxProperty.Fields.TAXRETURNID)
            Change_TSJTypeID = ChangeLogResult.Data.Rows(0).Field(Of System.Nullable(Of Integer))(TaxProperty.Fields.TSJTYPEID)
            Change_PropertyAddressID = ChangeLogResult.Data.Rows(0).Field(Of System.Nullable(Of Integer))(TaxProperty.Fields.PROPERTYADDRESSID)
            Change_RentDays = ChangeLogResult.Data.Rows(0).Field(Of System.Nullable(Of Integer))(TaxProperty.Fields.RENTDAYS)
            Change_ResidentDays = ChangeLogResult.Data.Rows(0).Field(Of System.Nullable(Of Integer))(TaxProperty.Fields.RESIDENTDAYS)
            Change_ConvertToRentDate = ChangeLogResult.Data.Rows(0).Field(Of System.Nullable(Of Date))(TaxProperty.Fields.CONVERTTORENTDATE)
            Change_CurrencyID = ChangeLogResult.Data.Rows(0).Field(Of System.Nullable(Of Integer))(TaxProperty.Fields.CURRENCYID)
            Change_PurchaseDate = ChangeLogResult.Data.Rows(0).Field(Of System.Nullable(Of Date))(TaxProperty.Fields.PURCHASEDATE)
            Change_PurchasePrice = ChangeLogResult.Data.Rows(0).Field(Of System.Nullable(Of Decimal))(TaxProperty.Fields.PURCHASEPRICE)
            Change_CurrentValue = ChangeLogResult.Data.Rows(0).Field(Of System.Nullable(Of Decimal))(TaxProperty.Fields.CURRENTVALUE)
            Change_LandValue = ChangeLogResult.Data.Rows(0).Field(Of System.Nullable(Of Decimal))(TaxProperty.Fields.LANDVALUE)
            Change_RentAmt = ChangeLogResult.Data.Rows(0).Field(Of System.Nullable(Of Decimal))(TaxProperty.Fields.RENTAMT)
            Change_OtherIncomeAmt = ChangeLogResult.Data.Rows(0).Field(Of System.Nullable(Of Decimal))(TaxProperty.Fields.OTHERINCOMEAMT)
            Change_SharedOwnershipYNAnswerID = ChangeLogResult.Data.Rows(0).Field(Of System.Nullable(Of Integer))(TaxProperty.Fields.SHAREDOWNERSHIPYNANSWERID)
            Change_TaxRelationshipID = ChangeLogResult.Data.Rows(0).Field(Of System.Nullable(Of Integer))(TaxProperty.Fields.TAXRELATIONSHIPID)
            Change_OtherRelationshipText = ChangeLogResult.Data.Rows(0).Field(Of String)(TaxProperty.Fields.OTHERRELATIONSHIPTEXT)
            Change_OwnershipPercent = ChangeLogResult.Data.Rows(0).Field(Of System.Nullable(Of Decimal))(TaxProperty.Fields.OWNERSHIPPERCENT)
            Change_EverRentedYNAnswerID = ChangeLogResult.Data.Rows(0).Field(Of System.Nullable(Of Integer))(TaxProperty.Fields.EVERRENTEDYNANSWERID)
            Change_PropertyImprovementYNAnswerID = ChangeLogResult.Data.Rows(0).Field(Of System.Nullable(Of Integer))(TaxProperty.Fields.PROPERTYIMPROVEMENTYNANSWERID)
            Change_PropertyExpenseDocYNAnswerID = ChangeLogResult.Data.Rows(0).Field(Of System.Nullable(Of Integer))(TaxProperty.Fields.PROPERTYEXPENSEDOCYNANSWERID)
            Change_PropertyExpenseYNAnswerID = ChangeLogResult.Data.Rows(0).Field(Of System.Nullable(Of Integer))(TaxProperty.Fields.PROPERTYEXPENSEYNANSWERID)

            ' Each field is compared with Nothing as the new value and the stored value as the old
            ' one, so only the old display text is looked up.
            changelog.Compare(Of System.Nullable(Of Integer))("TaxPropertyID", Nothing, Change_TaxPropertyID, Nothing, Nothing, False)

            changelog.Compare(Of System.Nullable(Of Integer))("TaxReturnID", Nothing, Change_TaxReturnID, Nothing, Nothing, False)

            ' Display lookups mirror Save's, but they run only for the stored IDs.
            changelog.Compare(Of System.Nullable(Of Integer))("Taxpayer/Spouse/Joint", Nothing, Change_TSJTypeID, Nothing,
                                                              If(Change_TSJTypeID.HasValue, RENNONOR.DataLayer.TSJType.Get(Change_TSJTypeID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing), False)

            changelog.Compare(Of System.Nullable(Of Integer))("Property Address", Nothing, Change_PropertyAddressID, Nothing,
                                                              If(Change_PropertyAddressID.HasValue, RENNONOR.DataLayer.Address.Get(Change_PropertyAddressID, WebUID).Data.SafeRows(0)?.Field(Of String)(Address.Fields.SHORTADDRESS), Nothing), False)

            changelog.Compare(Of System.Nullable(Of Integer))("Rented Days", Nothing, Change_RentDays, Nothing, Nothing, False)

            changelog.Compare(Of System.Nullable(Of Integer))("Resident Days", Nothing, Change_ResidentDays, Nothing, Nothing, False)

            changelog.Compare(Of System.Nullable(Of Date))("Convert To Rent Date", Nothing, Change_ConvertToRentDate, Nothing, Nothing, True)

            changelog.Compare(Of System.Nullable(Of Integer))("Currency", Nothing, Change_CurrencyID, Nothing,
                                                              If(Change_CurrencyID.HasValue, RENNONOR.DataLayer.Currency.Get(Change_CurrencyID, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Currency.Fields.CURRENCYCODE), Nothing), False)

            changelog.Compare(Of System.Nullable(Of Date))("Purchase Date", Nothing, Change_PurchaseDate, Nothing, Nothing, True)

            changelog.Compare(Of System.Nullable(Of Decimal))("Purchase Price", Nothing, Change_PurchasePrice, Nothing, Nothing, False)

            changelog.Compare(Of System.Nullable(Of Decimal))("Current Value", Nothing, Change_CurrentValue, Nothing, Nothing, False)

            changelog.Compare(Of System.Nullable(Of Decimal))("Land Value", Nothing, Change_LandValue, Nothing, Nothing, False)

            changelog.Compare(Of System.Nullable(Of Decimal))("Rental Income", Nothing, Change_RentAmt, Nothing, Nothing, False)

            changelog.Compare(Of System.Nullable(Of Decimal))("Other Income", Nothing, Change_OtherIncomeAmt, Nothing, Nothing, False)

            changelog.Compare(Of System.Nullable(Of Integer))("Ownership Shared?", Nothing, Change_SharedOwnershipYNAnswerID, Nothing,
                                                              If(Change_SharedOwnershipYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, Change_SharedOwnershipYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)

            changelog.Compare(Of System.Nullable(Of Integer))("Relationship Type", Nothing, Change_TaxRelationshipID, Nothing,
                                                              If(Change_TaxRelationshipID.HasValue, RENNONOR.DataLayer.TaxRelationship.Get(Change_TaxRelationshipID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxRelationship.Fields.TAXRELATIONSHIPNAME), Nothing), False)

            changelog.Compare(Of String)("Other Relationship", Nothing, Change_OtherRelationshipText, Nothing, Nothing, False)

            changelog.Compare(Of System.Nullable(Of Decimal))("Ownership (%)", Nothing, Change_OwnershipPercent, Nothing, Nothing, False)

            changelog.Compare(Of System.Nullable(Of Integer))("Ever Rented?", Nothing, Change_EverRentedYNAnswerID, Nothing,
                                                              If(Change_EverRentedYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, Change_EverRentedYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)

            changelog.Compare(Of System.Nullable(Of Integer))("Property Improvement?", Nothing, Change_PropertyImprovementYNAnswerID, Nothing,
                                                              If(Change_PropertyImprovementYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, Change_PropertyImprovementYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)

            changelog.Compare(Of System.Nullable(Of Integer))("Document Provided?", Nothing, Change_PropertyExpenseDocYNAnswerID, Nothing,
                                                              If(Change_PropertyExpenseDocYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, Change_PropertyExpenseDocYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)

            changelog.Compare(Of System.Nullable(Of Integer))("Property Expenses?", Nothing, Change_PropertyExpenseYNAnswerID, Nothing,
                                                              If(Change_PropertyExpenseYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, Change_PropertyExpenseYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)

          End If

        End If

        ' Start time is taken just after this for Finalise.
        Dim cn As New Connection   'define here so we can Finally this in all instances
        Dim started As Long = Date.Now.Ticks

        Try

          ' A failed open becomes an exception and is reported through the general catch.
          If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(cn.ConnectionError)
          End If

          ' The timeout is the delete procedure's own setting.
          Dim cmd As New SqlCommand With
          {
            .Connection = cn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteTaxProperty),
            .CommandText = ProcResult.ProcName
          }

          cmd.Parameters.AddRange(prmList.ToArray)
          ' No output is read; success is judged only by the absence of an exception.
          cmd.ExecuteNonQuery()

          ' Only callers outside the web record a cache-expiry entry for the delete procedure.
          If Not RENNONOR.IsWeb Then
            RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_DeleteTaxProperty)
          End If

          'Insert ChangeLog
          If ChangeLogYN AndAlso
             ChangeLogResult.Data.IsNotEmpty Then
            ' ChangeLogResult is Nothing when logging is off, and AndAlso stops before .Data is
            ' touched. Unlike Save, the entry is written inside the Try and before Finalise, so an
            ' exception while logging is reported as a failed delete after the procedure has
            ' already run.
            RENNONOR.DataLayer.ChangeLog.Save(Nothing, Enums.ChangeLogType.D, changelog.ChangeText, Change_TaxPropertyID, ChangeLogResult.Data.Rows(0).Field(Of String)(TaxProperty.Fields.PROPERTYSHORTADDRESS), changeTaxReturnID, changeTaxReturnShortString, Enums.DBChangeLogKey.TaxProperty, WebUID, Nothing, Nothing)
          End If

          ' Finalise runs only after both the delete and the change log entry have completed.
          ProcResult.Finalise(CompositeUserName, started, Nothing, Nothing, Nothing, False)

        Catch MSEx As SqlException

          ProcResult.Finalise(CompositeUserName, started, Nothing, Nothing, MSEx, False)

        Catch ex As Exception

          ProcResult.Finalise(CompositeUserName, started, Nothing, ex, Nothing, False)

        Finally

          ' Expires delete-related caches whether or not the delete succeeded.
          CacheExpiry.ExpireDeleteRelatedCache()

          ' Closes and disposes the connection after the cache expiry, on every outcome.
          If cn IsNot Nothing Then
            cn.CloseConn()
          End If
          cn.Dispose()

        End Try

        ' Returned after the inner Finally, with success or failure already recorded by Finalise.
        Return ProcResult

      Finally
        ' Hides the hourglass on every exit, including refusals that happened before it was shown.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

End Namespace
