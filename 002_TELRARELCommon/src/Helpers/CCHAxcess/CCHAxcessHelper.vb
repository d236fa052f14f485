' Moves tax returns and client records between the local database and the CCH web API. Login must
' run first: it loads the retry settings, base address and integrator key from Config and
' RemoteServer, and stores the token that every HTTP helper sends. Import runs
' GenerateTaxReturnImportTemplate, GetTaxYearsToImport and GetCCHReturnIDsToImport, then
' TaxReturnImport for each return: export batch, status poll, log check, zip download and
' extraction, schema check, template-driven parse, save and commit. TaxReturnExport sends
' generated XML files through the import batch endpoint. ClientExport, which needs GetAllOffices
' first, sends the individual before its email, phone and addresses.
Imports TELRAREL.Common.Helpers.CCHAxcess.Models
Imports TELRAREL.Common.Helpers.CCHAxcess.Models.TaxReturnImport
Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports System.Xml.Linq
Imports System.Xml.Schema
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Framework

Namespace Helpers.CCHAxcess
''' <summary>
''' Holds per-instance session state: base address, keys, retry settings, import template and office
''' list. Login, GenerateTaxReturnImportTemplate and GetAllOffices fill it, and the public workflows
''' read it, so an instance must be set up by those calls before its workflows are used.
''' </summary>
Public Class CCHAxcessHelper

    ' Set by Login from the CCH RemoteServer row's server name.
    Private BASE_ADDRESS As String

    ''' <summary>
    ''' These paths are relative to BASE_ADDRESS. The oiptax paths take an OData-style $filter query
    ''' built by HttpGet, while the FirmService and ClientService paths are called bare, with a
    ''' client ID, or with a JSON body.
    ''' </summary>
    Private Const API_RETURNS_EXPORT_BATCH As String = "taxservices/oiptax/api/v1/ReturnsExportBatch"
    Private Const API_RETURNS_IMPORT_BATCH As String = "taxservices/oiptax/api/v1/ReturnsImportBatch"
    Private Const API_BATCH_ITEM_LOG As String = "taxservices/oiptax/api/v1/BatchItemLog"
    Private Const API_BATCH_STATUS As String = "taxservices/oiptax/api/v1/BatchStatus"
    Private Const API_BATCH_OUTPUT_FILE As String = "taxservices/oiptax/api/v1/BatchOutputFiles"
    Private Const API_BATCH_OUTPUT_DOWNLOAD_FILE As String = "taxservices/oiptax/api/v1/BatchOutputDownloadFile"
    Private Const API_RETURNS As String = "taxservices/oiptax/api/v1/Returns"
    Private Const API_RETURN_LATEST_HISTORY As String = "taxservices/oiptax/api/v1/ReturnLatestHistory"
    Private Const API_ADDRESS_TYPE As String = "api/FirmService/v1.0/Firm/AddressType"
    Private Const API_EMAIL_TYPE As String = "api/FirmService/v1.0/Firm/EmailType"
    Private Const API_PHONE_TYPE As String = "api/FirmService/v1.0/Firm/PhoneType"
    Private Const API_OFFICE_FOR_CLIENT As String = "api/FirmService/v1.0/Firm/OfficesForClient"
    Private Const API_FIRM_PRIMARY_SERVICE_TYPES As String = "api/FirmService/v1.0/Firm/FirmPrimaryServiceTypes"
    Private Const API_CLIENT As String = "api/ClientService/v1.0/Client"
    ''' <summary>
    ''' The search action is called with POST and a ClientSearchRequest body, not with a query
    ''' filter.
    ''' </summary>
    Private Const API_CLIENT_SEARCH As String = "api/ClientService/v1.0/Client?action=Search"
    Private Const API_CLIENT_INDIVIDUAL As String = "api/ClientService/v1.0/Client/Individual"
    Private Const API_CLIENT_ADDRESS As String = "api/ClientService/v1.0/Client/Address"
    Private Const API_CLIENT_EMAIL As String = "api/ClientService/v1.0/Client/Email"
    Private Const API_CLIENT_PHONE As String = "api/ClientService/v1.0/Client/Phone"

    ''' <summary>
    ''' Sub-resource names that HttpGet appends after the client ID, giving for example
    ''' Client/&lt;ref&gt;/AddressList.
    ''' </summary>
    Private Const API_CLIENT_ADDRESSLIST As String = "AddressList"
    Private Const API_CLIENT_EMAILLIST As String = "EmailList"
    Private Const API_CLIENT_PHONELIST As String = "PhoneList"

    ''' <summary>
    ''' Activity code passed to ReturnLatestHistory; only returns with a recorded date for this
    ''' activity count as rolled over.
    ''' </summary>
    Private Const ACTIVITY_RCP As String = "RCP"

    ''' <summary>
    ''' Folder names appended to the application base directory to form the download and extract
    ''' folders below.
    ''' </summary>
    Private Const TAX_RETURN_DOWNLOADS_DIRECTORY As String = "Downloads"
    Private Const TAX_RETURN_IMPORT_DIRECTORY As String = "TaxReturnImport"
    Private Const TAX_RETURN_EXPORT_DIRECTORY As String = "TaxReturnExport"
    ''' <summary>
    ''' Type names that BuildClient matches against CCH email, phone and address entries and stamps
    ''' on new ones. The correspondence address is stored under the type Other, and the residential
    ''' address under Home.
    ''' </summary>
    Private Const CLIENT_HOME_EMAIL_TYPE As String = "Home"
    Private Const CLIENT_BUSINESS_PHONE_TYPE As String = "Business"
    Private Const CLIENT_CORRESPONDENCE_ADDRESS_TYPE As String = "Other"
    Private Const CLIENT_RESIDENTIAL_ADDRESS_TYPE As String = "Home"
    ''' <summary>
    ''' Fiscal period given to clients that BuildClient creates as new in CCH.
    ''' </summary>
    Private Const CLIENT_FISCAL_PERIOD As String = "1231"

    ''' <summary>
    ''' Sent as the Integratorkey header on every request. Login reads it from Config and fails if
    ''' it is null.
    ''' </summary>
    Private _integratorKey As String
    ''' <summary>
    ''' Session token from Authenticate, sent as the Security header whenever it is not Nothing.
    ''' Login and Logout clear it, and a 401 retry refreshes it through Login.
    ''' </summary>
    Private _authorizationKey As String

    ''' <summary>
    ''' True when the Config DatabaseID differs from the value Login compares it with. It limits
    ''' return checks to the Training office and rejects clients that sit outside that office.
    ''' </summary>
    Private _isTest As Boolean

    ''' <summary>
    ''' Read-only view of the test flag for callers; only Login sets the backing field.
    ''' </summary>
    Public Property IsTest As Boolean
        Get
            Return _isTest
        End Get
        Private Set(value As Boolean)
            _isTest = value
        End Set
    End Property

    ''' <summary>
    ''' Chooses the TEST or LIVE template set for GeneratorEngine in GenerateTaxReturnXMLFile; Login
    ''' loads it from Config.
    ''' </summary>
    Private _isGeneratorTestTemplate As Boolean

    ''' <summary>
    ''' Number of retries after the first request, not the number of attempts. Login defaults it to
    ''' 1, so a failing request is sent at most twice.
    ''' </summary>
    Private _httpRetryAttemptLimit As Integer

    ''' <summary>
    ''' The wait times below are held in milliseconds: Login multiplies the configured seconds by
    ''' 1000, so the 60-second default becomes 60000.
    ''' </summary>
    Private _httpUnauthorizedRetryWaitTime As Integer

    Private _httpTooManyRequestsRetryWaitTime As Integer

    Private _httpInternalServerErrorRetryWaitTime As Integer

    Private _httpRequestTimeoutRetryWaitTime As Integer

    Private _httpGatewayTimeoutRetryWaitTime As Integer

    ''' <summary>
    ''' Folder that DownloadZipFile creates on demand and that HttpDownloadFile writes the batch zip
    ''' into. Nothing here empties it, and FileMode.Create overwrites a zip of the same name.
    ''' </summary>
    Private ReadOnly _downloadDirectory As String =
        System.AppDomain.CurrentDomain.BaseDirectory & TAX_RETURN_DOWNLOADS_DIRECTORY

    ''' <summary>
    ''' Folder the zip is extracted into. ExtractZipFile deletes it before every extraction, so
    ''' exactly the files of the latest zip are found there.
    ''' </summary>
    Private ReadOnly _extractDirectory As String =
        System.AppDomain.CurrentDomain.BaseDirectory & TAX_RETURN_IMPORT_DIRECTORY

    ''' <summary>
    ''' Built by GenerateTaxReturnImportTemplate and read by every parse step. ParseXMLFile calls
    ''' members on it, so the template must be generated before the first TaxReturnImport, or those
    ''' calls throw on Nothing.
    ''' </summary>
    Private _taxReturnImportTemplate As TaxReturnImportTemplate

    ''' <summary>
    ''' Filled by GetAllOffices. BuildClient looks up the export row's office name in this list, so
    ''' ClientExport needs GetAllOffices first.
    ''' </summary>
    Private _clientOfficeList As List(Of ClientOffice)

    ''' <summary>
    ''' Set by GetTaxServiceType to the single firm service type named Tax Services.
    ''' </summary>
    Private _taxServiceType As FirmPrimaryServiceType

    ''' <summary>
    ''' Loads every CCHTaxReturnField row, since Get is passed Nothing, and turns each row into a
    ''' TaxReturnImportField. These fields decide which worksheets, sections, sub-sections, fields
    ''' and grids ParseXMLFile keeps. Calling the method again replaces the template built before.
    ''' </summary>
    Public Function GenerateTaxReturnImportTemplate() As IAPIResult

        Dim existingTaxReturnFieldsCache = RENNONOR.
            DataLayer.CCHTaxReturnField.Get(Nothing)

        ' A failed read is reported as critical and leaves any earlier template in place.
        If Not existingTaxReturnFieldsCache.Success Then
            Return New APICriticalError(existingTaxReturnFieldsCache.ExtendedErrorMessage)
        End If

        Dim taxReturnImportFieldList As New List(Of TaxReturnImportField)

        ' Values are passed in the order worksheet, section, field name, sub-section, grid.
        ' Field(Of String) gives Nothing for a DBNull column, so a missing sub-section or grid
        ' name arrives as Nothing.
        For Each dataRow As DataRow In existingTaxReturnFieldsCache.Data.Rows
            taxReturnImportFieldList.Add(
                New TaxReturnImportField(
                    dataRow.Field(Of String)(CCHTaxReturnField.Fields.WORKSHEETNAME),
                    dataRow.Field(Of String)(CCHTaxReturnField.Fields.WORKSHEETSECTIONNAME),
                    dataRow.Field(Of String)(CCHTaxReturnField.Fields.FIELDNAME),
                    dataRow.Field(Of String)(CCHTaxReturnField.Fields.WORKSHEETSUBSECTIONNAME),
                    dataRow.Field(Of String)(CCHTaxReturnField.Fields.GRIDNAME)
                )
            )
        Next

        _taxReturnImportTemplate = New TaxReturnImportTemplate(taxReturnImportFieldList)

        Return New APISuccess

    End Function

    ''' <summary>
    ''' Returns the tax years listed by TaxYear_CCHTaxReturnImport, in row order. A read failure is
    ''' critical, while an empty table is a plain error, so the caller gets a non-critical result
    ''' for having nothing to import.
    ''' </summary>
    Public Function GetTaxYearsToImport() As IAPIResult(Of Integer())

        Dim taxYearCache = RENNONOR.
            DataLayer.TaxYear_CCHTaxReturnImport.Get

        If Not taxYearCache.Success Then
            Return New APICriticalError(Of Integer())(taxYearCache.ExtendedErrorMessage)
        End If

        If taxYearCache.IsEmpty Then
            Return New APIError(Of Integer())("No Tax Year(s) to import")
        End If

        ' Field(Of Integer) throws on a DBNull year instead of skipping it.
        Return New APISuccess(Of Integer())(taxYearCache.Data.AsEnumerable.Select(
            Function(x)
                Return x.Field(Of Integer)(TaxYear_CCHTaxReturnImport.Fields.TAXYEAR)
            End Function
        ).ToArray)
    End Function

    ''' <summary>
    ''' Narrows the CCH returns for one tax year and office to those still to import. It takes all
    ''' version-1 returns, keeps those with a recorded roll-over activity, then drops IDs that are
    ''' already imported or suppressed. Each step reports a count through AddInfo with False, and
    ''' any failure returns that step's error unchanged. Example: rolled over {A, B, C, D}, existing
    ''' {B} and suppressed {D} give counts of 1 and 1 and a pending list of {A, C}.
    ''' </summary>
    Public Function GetCCHReturnIDsToImport(taxYear As Integer,
                                            officeName As String,
                                            AddInfo As Action(Of String, Boolean)) As IAPIResult(Of List(Of String))

        'Get all of the available Tax Returns in CCH for the specified Tax Year and Office
        Dim existingTaxReturnList As List(Of String)

        Dim allReturnsResult = GetAllCCHReturnIDs(taxYear, officeName)
        If allReturnsResult.IsError Then
            Return allReturnsResult
        End If

        Dim allChReturnIDs = allReturnsResult.Result

        AddInfo($"Tax Return(s) found: {allChReturnIDs.Count}", False)

        'Get all of the rolled over Tax Returns in CCH
        Dim rolledOverReturnsResult = GetRolledOverCCHReturnIDs(allChReturnIDs)
        If rolledOverReturnsResult.IsError Then
            Return rolledOverReturnsResult
        End If

        Dim rolledOverTaxReturnIDList = rolledOverReturnsResult.Result

        AddInfo($"Rolled over Tax Return(s) found: {rolledOverTaxReturnIDList.Count}", False)

        'Get all of the existing Tax Returns in the database
        Dim existingTaxReturnsResult = GetExistingTaxReturns(taxYear)
        If existingTaxReturnsResult.IsError Then
            Return existingTaxReturnsResult
        End If

        existingTaxReturnList = existingTaxReturnsResult.Result

        ' Counts only the rolled-over IDs that also appear in the database list, so the figure is
        ' the overlap, not the size of that list. String.Equals is ordinal and case-sensitive, so
        ' IDs that differ only in case count as different.
        Dim existingTaxReturnCount = rolledOverTaxReturnIDList.
            Where(
                Function(rolledOverCCHReturnID)
                    Return existingTaxReturnList.Exists(Function(existingTaxReturn) existingTaxReturn.Equals(rolledOverCCHReturnID))
                End Function
            ).ToList.Count

        AddInfo($"Existing Tax Questionnaire(s) found: {existingTaxReturnCount}", False)

        'Get all of the suppressed Tax Returns in the database
        Dim suppressedTaxReturnsResult = GetSuppressedTaxReturns(taxYear)
        If suppressedTaxReturnsResult.IsError Then
            Return suppressedTaxReturnsResult
        End If

        Dim suppressedTaxReturnList = suppressedTaxReturnsResult.Result

        Dim suppressedTaxReturnCount = rolledOverTaxReturnIDList.
            Where(
                Function(rolledOverCCHReturnID)
                    Return suppressedTaxReturnList.Exists(Function(suppressedTaxReturn) suppressedTaxReturn.Equals(rolledOverCCHReturnID))
                End Function
            ).ToList.Count

        AddInfo($"Suppressed Tax Return(s) found: {suppressedTaxReturnCount}", False)

        '12.Exclude Tax Questionnaires
        '13.Exclude Suppressed Tax Returns
        'Return only the returns that are not a Tax Questionnaire or suppressed

        Dim pendingImportRolledOverCCHReturnIDList = rolledOverTaxReturnIDList.
            Where(
                Function(rolledOverCCHReturnID)
                    Return Not existingTaxReturnList.Exists(Function(existingTaxReturn) existingTaxReturn.Equals(rolledOverCCHReturnID))
                End Function
            ).Where(
                Function(rolledOverCCHReturnID)
                    Return Not suppressedTaxReturnList.Exists(Function(suppressedTaxReturn) suppressedTaxReturn.Equals(rolledOverCCHReturnID))
                End Function
            ).ToList

        AddInfo($"Pending import rolled over Tax Return(s) found: {pendingImportRolledOverCCHReturnIDList.Count}", False)

        ' Ends the summary with an empty line.
        AddInfo("", False)

        'Return the pending import rolled over Tax Returns
        Return New APISuccess(Of List(Of String))(pendingImportRolledOverCCHReturnIDList)

    End Function

    ''' <summary>
    ''' Imports one CCH return into the database as a strict chain of steps, returning the first
    ''' error met. It requests an export batch, waits for it to finish, reads and checks its log,
    ''' locates and downloads the output zip, and extracts the single XML file. It then validates
    ''' that file against Payload.xsd, parses it with the import template, deletes it, saves every
    ''' field value under taxReturnImportLogID and commits. Login and
    ''' GenerateTaxReturnImportTemplate must have run first.
    ''' </summary>
    Public Function TaxReturnImport(taxReturnImportLogID As Integer?, cchReturnID As String) As IAPIResult

        'Request the Tax Return import file
        Dim requestTaxReturnFileResult = RequestTaxReturnFile(cchReturnID)
        If requestTaxReturnFileResult.IsError Then
            Return requestTaxReturnFileResult
        End If

        Dim execID = requestTaxReturnFileResult.Result.ExecutionID
        ' Only the first file result and its first sub-item ID are used, matching the single
        ' return ID in the request. The string is parsed with New Guid, which throws on a
        ' malformed value instead of returning an error result.
        Dim subItemExecID = New Guid(requestTaxReturnFileResult.Result.FileResults(0).SubItemExecutionIDs(0))

        'Get the file processing status
        Dim requestFileProcessingStatusResult = GetFileProcessingStatus(execID, "Tax Return XML file request")
        If requestFileProcessingStatusResult.IsError Then
            Return requestFileProcessingStatusResult
        End If

        Dim requestFileProcessingStatusResponse = requestFileProcessingStatusResult.Result

        'Get the file processing log
        Dim requestFileProcessingLogResult = GetFileProcessingLog(subItemExecID, "Tax Return")
        If requestFileProcessingLogResult.IsError Then
            Return requestFileProcessingLogResult
        End If

        Dim requestFileProcessingLog = requestFileProcessingLogResult.Result

        'Parse the file processing log
        Dim parseRequestFileProcessingLogResult = ParseFileProcessingLog(requestFileProcessingLog, requestFileProcessingStatusResponse.BatchStatus, "requesting")
        If parseRequestFileProcessingLogResult.IsError Then
            Return parseRequestFileProcessingLogResult
        End If

        Dim importTaxReturnID = parseRequestFileProcessingLogResult.Result

        'Get the location of the zip file containing the Tax Return import file
        Dim getZipFileLocationResult = GetZipFileLocation(execID)
        If getZipFileLocationResult.IsError Then
            Return getZipFileLocationResult
        End If

        Dim zipFileLocation = getZipFileLocationResult.Result

        'Download the zip file
        Dim downloadZipFileResult = DownloadZipFile(execID, zipFileLocation)
        If downloadZipFileResult.IsError Then
            Return downloadZipFileResult
        End If

        'Extract the zip file
        Dim extractZipFileResult = ExtractZipFile(zipFileLocation)
        If extractZipFileResult.IsError Then
            Return extractZipFileResult
        End If

        Dim importTaxReturnXMLFile = extractZipFileResult.Result

        'Validate the Tax Return import file
        Dim validateXMLFileResult = ValidateXMLFile(importTaxReturnXMLFile, "Tax Return")
        If validateXMLFileResult.IsError Then
            Return validateXMLFileResult
        End If

        'Parse the Tax Return import file
        Dim parseXMLFileResult = ParseXMLFile(importTaxReturnXMLFile)
        If parseXMLFileResult.IsError Then
            Return parseXMLFileResult
        End If

        Dim importTaxReturnData = parseXMLFileResult.Result

        'Delete the Tax Return import file
        Dim deleteTaxReturnXMLFileResult = DeleteTaxReturnXMLFile(importTaxReturnXMLFile, "Tax Return")
        If deleteTaxReturnXMLFileResult.IsError Then
            Return deleteTaxReturnXMLFileResult
        End If

        'Save the imported Tax Return
        Dim saveCCHTaxReturnImportResult = SaveCCHTaxReturnImport(taxReturnImportLogID, importTaxReturnData)
        If saveCCHTaxReturnImportResult.IsError Then
            Return saveCCHTaxReturnImportResult
        End If

        'Commit the imported Tax Return
        Return CommitTaxReturn(taxReturnImportLogID)

    End Function

    ''' <summary>
    ''' Pages through the Returns endpoint for one tax year and office, version 1 only, and returns
    ''' each page's ReturnID in page order. Page numbers start at 1. The first failed request or
    ''' unreadable page ends the method with an error and discards the pages already read.
    ''' </summary>
    Private Function GetAllCCHReturnIDs(taxYear As Integer,
                                        officeName As String) As IAPIResult(Of List(Of String))

        Dim pageIndex As Integer = 0

        Dim pageSize As Integer = 100

        Dim taxReturnInfoList As New List(Of TaxReturnInfo)

        Dim totalRecordCount As Integer?

        ' The total comes from the first page only, and the loop ends once that many returns have
        ' been collected. For example, a TotalCount of 250 with pages of 100 gives PageIndex 1, 2
        ' and 3, returning 100, 100 and 50. A TotalCount of 0 ends the loop after one request.
        ' An empty page ends it too, as when returns leave CCH between pages.
        Do Until (totalRecordCount.HasValue AndAlso
                         taxReturnInfoList.Count >= totalRecordCount.Value)

            pageIndex += 1

            Dim getAllResult = HttpGet(API_RETURNS,
                                       $"TaxYear eq '{taxYear}' and ReturnVersion eq '1' and OfficeName eq '{officeName}' and PageIndex eq '{pageIndex}' and PageSize eq '{pageSize}'")

            If Not getAllResult.Success Then
                Return New APIError(Of List(Of String))($"An error occurred while getting the list of Tax Returns for '{officeName}': {getAllResult.ErrorMessage}")
            End If

            Dim getAllDeserializeResult = DeserializeHttpResponseBody(Of ReturnsResponse)(getAllResult.ResponseBody, "list of Tax Returns")
            If getAllDeserializeResult.IsError Then
                Return New APIError(Of List(Of String))(getAllDeserializeResult.ErrorMessage)
            End If

            ' TotalCount on later pages is ignored, so a total that changes between pages does not
            ' move the stop point.
            If Not totalRecordCount.HasValue Then
                totalRecordCount = getAllDeserializeResult.Result.TotalCount
            End If

            If getAllDeserializeResult.Result.Returns Is Nothing OrElse
                Not getAllDeserializeResult.Result.Returns.Any Then
                Exit Do
            End If

            taxReturnInfoList.AddRange(getAllDeserializeResult.Result.Returns)

        Loop

        'Get all of the CCHReturnIDs for any Tax Returns found
        Return New APISuccess(Of List(Of String))(taxReturnInfoList.Select(
            Function(x)
                Return x.ReturnID
            End Function
        ).ToList)

    End Function

    ''' <summary>
    ''' Asks ReturnLatestHistory about the given IDs in slices of up to 200 and keeps those whose
    ''' latest RCP entry has a LastRecordedDateTime. pageIndex is an offset into the list, not a
    ''' page number. Example: 450 IDs are sent as 0-199, 200-399 and 400-449, with pageSize
    ''' shrinking to 50 for the last slice. An empty list sends no request and returns an empty
    ''' list.
    ''' </summary>
    Private Function GetRolledOverCCHReturnIDs(cchReturnIDList As List(Of String)) As IAPIResult(Of List(Of String))

        Dim rolledOverIDList As New List(Of String)

        Dim pageIndex = 0

        Dim pageSize = 200

        Do Until pageIndex >= cchReturnIDList.Count

            'Test if this will be the last page to get all the Returns
            If pageIndex + pageSize > cchReturnIDList.Count Then

                'Set page size to the count of remaining Returns
                pageSize = cchReturnIDList.Count - pageIndex

            End If

            Dim rolledOverHistoryResult = HttpPost(API_RETURN_LATEST_HISTORY,
                                                   New ReturnLatestHistoryRequest(cchReturnIDList.GetRange(pageIndex, pageSize).ToArray, {ACTIVITY_RCP}))

            If Not rolledOverHistoryResult.Success Then
                Return New APIError(Of List(Of String))($"An error occurred while getting the rolled over Tax Return histories: {rolledOverHistoryResult.ErrorMessage}")
            End If

            Dim rolledOverHistoryDeserializeResult = DeserializeHttpResponseBody(Of ReturnLatestHistory())(rolledOverHistoryResult.ResponseBody, "rolled over Tax Return histories")
            If rolledOverHistoryDeserializeResult.IsError Then
                Return New APIError(Of List(Of String))(rolledOverHistoryDeserializeResult.ErrorMessage)
            End If

            ' Histories with no recorded date are dropped. The IDs kept come from the response,
            ' not the request, so their order follows the service's reply.
            rolledOverIDList.AddRange(
            rolledOverHistoryDeserializeResult.Result.
                Where(
                Function(x)
                    Return x.LastRecordedDateTime.HasValue
                End Function
            ).Select(
                Function(x)
                    Return x.ReturnId
                End Function
            ).ToList)

            ' Advances by a fixed 200. pageSize differs from 200 only on the last slice, after
            ' which this step moves pageIndex past the end and the loop stops.
            pageIndex += 200
        Loop

        'Get all of the CCHReturnIDs for any rolled over Tax Returns found
        Return New APISuccess(Of List(Of String))(rolledOverIDList)

    End Function

    ''' <summary>
    ''' Returns the CCH return IDs that CCHTaxReturnImportLog_HasTaxReturn lists for the year;
    ''' GetCCHReturnIDsToImport excludes these. A null column value becomes Nothing in the list.
    ''' </summary>
    Private Function GetExistingTaxReturns(taxYear As Integer) As IAPIResult(Of List(Of String))

        Dim existingTaxReturnsCache = RENNONOR.
            DataLayer.CCHTaxReturnImportLog_HasTaxReturn.Get(taxYear)

        If Not existingTaxReturnsCache.Success Then
            Return New APIError(Of List(Of String))(existingTaxReturnsCache.ExtendedErrorMessage)
        End If

        Return New APISuccess(Of List(Of String))(existingTaxReturnsCache.Data.AsEnumerable.Select(
            Function(x)
                Return x.Field(Of String)(CCHTaxReturnImportLog_HasTaxReturn.Fields.CCHRETURNID)
            End Function
        ).ToList)

    End Function

    ''' <summary>
    ''' Same shape as GetExistingTaxReturns, but reads CCHTaxReturnImportLog_IsSuppressed; these IDs
    ''' are excluded from import as well.
    ''' </summary>
    Private Function GetSuppressedTaxReturns(taxYear As Integer) As IAPIResult(Of List(Of String))

        Dim getSuppressedTaxReturnsCache = RENNONOR.
            DataLayer.CCHTaxReturnImportLog_IsSuppressed.Get(taxYear)

        If Not getSuppressedTaxReturnsCache.Success Then
            Return New APIError(Of List(Of String))(getSuppressedTaxReturnsCache.ExtendedErrorMessage)
        End If

        Return New APISuccess(Of List(Of String))(getSuppressedTaxReturnsCache.Data.AsEnumerable.Select(
            Function(x)
                Return x.Field(Of String)(CCHTaxReturnImportLog_IsSuppressed.Fields.CCHRETURNID)
            End Function
        ).ToList)

    End Function

    ''' <summary>
    ''' Starts an export batch for one return with the options from ExportConfig. Besides HTTP and
    ''' JSON failures, it turns a FileResults(0) marked IsError into an error carrying its Messages.
    ''' The whole response is returned so the caller can read its execution IDs.
    ''' </summary>
    Private Function RequestTaxReturnFile(cchReturnID As String) As IAPIResult(Of IXResponse)

        Dim requestTaxReturnFileResult = HttpPost(API_RETURNS_EXPORT_BATCH,
                                                  New ExportRequest({cchReturnID}, ExportConfig))

        If Not requestTaxReturnFileResult.Success Then
            Return New APIError(Of IXResponse)($"An error occurred while requesting the Tax Return file: {requestTaxReturnFileResult.ErrorMessage}")
        End If

        Dim requestTaxReturnFileDeserializeResult = DeserializeHttpResponseBody(Of IXResponse)(requestTaxReturnFileResult.ResponseBody, "Tax Return file request")
        If requestTaxReturnFileDeserializeResult.IsError Then
            Return New APIError(Of IXResponse)(requestTaxReturnFileDeserializeResult.ErrorMessage)
        End If

        Dim ixResponse = requestTaxReturnFileDeserializeResult.Result
        ' Only the first file result is checked, because one ID is sent.
        Dim fileResult = ixResponse.FileResults(0)

        If fileResult.IsError Then
            Return New APIError(Of IXResponse)($"An error occurred while requesting the Tax Return file: {fileResult.Messages}")
        End If

        Return New APISuccess(Of IXResponse)(ixResponse)

    End Function

    ''' <summary>
    ''' Lists the output files of a finished batch and returns the single entry. Any count other
    ''' than one is treated as an error, so an empty list fails too.
    ''' </summary>
    Private Function GetZipFileLocation(executionID As Guid) As IAPIResult(Of BatchOutputFile)

        Dim getZipFileLocationResult = HttpGet(API_BATCH_OUTPUT_FILE,
                                               $"BatchGuid eq '{executionID}'")

        If Not getZipFileLocationResult.Success Then
            Return New APIError(Of BatchOutputFile)($"An error occurred while getting zip file location: {getZipFileLocationResult.ErrorMessage}")
        End If

        Dim getZipFileLocationDeserializeResult = DeserializeHttpResponseBody(Of BatchOutputFile())(getZipFileLocationResult.ResponseBody, "Tax Return zip file location")
        If getZipFileLocationDeserializeResult.IsError Then
            Return New APIError(Of BatchOutputFile)(getZipFileLocationDeserializeResult.ErrorMessage)
        End If

        Dim batchOutputFileList = getZipFileLocationDeserializeResult.Result

        If batchOutputFileList.Count <> 1 Then
            Return New APIError(Of BatchOutputFile)("More than one Tax Return zip file location was returned")
        End If

        Return New APISuccess(Of BatchOutputFile)(batchOutputFileList(0))

    End Function

    ''' <summary>
    ''' Creates the download folder if needed, waits one second, then saves the batch output file
    ''' named in zipFileLocation into that folder. The filter names the batch, the batch item and
    ''' the file, so the whole download request is built from the location record.
    ''' </summary>
    Private Function DownloadZipFile(executionID As Guid,
                                     zipFileLocation As BatchOutputFile) As IAPIResult

        If Not Directory.Exists(_downloadDirectory) Then
            Directory.CreateDirectory(_downloadDirectory)
        End If

        'Wait for a moment as sometimes the zip file does not extist when trying to download it
        Threading.Thread.Sleep(1000)

        Dim downloadZipFileResult = HttpDownloadFile(API_BATCH_OUTPUT_DOWNLOAD_FILE, $"BatchGuid eq '{executionID}' and BatchItemGuid eq '{zipFileLocation.BatchItemGuid}' and FileName eq '{zipFileLocation.FileName}'",
                                                     zipFileLocation.FileName, _downloadDirectory)

        If Not downloadZipFileResult.Success Then
            Return New APIError($"An error occurred while downloading the Tax Return zip file: {downloadZipFileResult.ErrorMessage}")
        End If

        Return New APISuccess

    End Function

    ''' <summary>
    ''' Replaces the extract folder with the contents of the downloaded zip and returns the path of
    ''' the only file in it. Deleting first matters: ExtractToDirectory does not overwrite existing
    ''' files, so a file left from an earlier return would either make extraction throw or be
    ''' counted here.
    ''' </summary>
    Private Function ExtractZipFile(zipFileLocation As BatchOutputFile) As IAPIResult(Of String)

        If Directory.Exists(_extractDirectory) Then
            Directory.Delete(_extractDirectory, True)
        End If

        Try
            ' Any extraction exception, such as a missing or corrupt zip, becomes an APIError
            ' carrying its message.
            ZipFile.ExtractToDirectory(Path.Combine(_downloadDirectory, zipFileLocation.FileName), _extractDirectory)
        Catch ex As Exception
            Return New APIError(Of String)($"An error occurred while extracting the Tax Return zip file: {ex.Message}")
        End Try

        If Not Directory.Exists(_extractDirectory) Then
            Return New APIError(Of String)($"The extracted Tax Return folder ""{TAX_RETURN_IMPORT_DIRECTORY}"" could not be found")
        End If

        ' EnumerateFiles lists only the top level, so files inside folders in the zip are not
        ' counted. Zero files also fail this test.
        Dim files = Directory.EnumerateFiles(_extractDirectory)

        If files.Count <> 1 Then
            Return New APIError(Of String)($"The extracted Tax Return folder contains more than one XML file")
        End If

        Return New APISuccess(Of String)(files(0))

    End Function

    ''' <summary>
    ''' Reads the return header from the first TaxReturn element. Then, for each worksheet View the
    ''' template knows, it copies the values of template fields from the view's sections, grids and
    ''' Detail sub-sections into a TaxReturnImportData. Header attributes are read with First, so a
    ''' missing attribute throws instead of returning an error, and TaxYear, ReturnVersion and
    ''' ControlNumber must parse as numbers.
    ''' </summary>
    Private Function ParseXMLFile(fileName As String) As IAPIResult(Of TaxReturnImportData)

        Dim taxReturnElement = XDocument.Load(fileName).Descendants("TaxReturn").First
        Dim returnHeaderElement = taxReturnElement.Descendants("ReturnHeader").First

        Dim taxReturnHeader As New ReturnHeader(
            returnHeaderElement.Attributes("ClientID").First.Value,
            CInt(returnHeaderElement.Attributes("TaxYear").First.Value),
            returnHeaderElement.Attributes("ReturnType").First.Value,
            returnHeaderElement.Attributes("ReturnGroupName").First.Value,
            returnHeaderElement.Attributes("Country").First.Value,
            returnHeaderElement.Attributes("OfficeName").First.Value,
            returnHeaderElement.Attributes("BusinessUnitName").First.Value,
            returnHeaderElement.Attributes("ConfigurationSet").First.Value,
            CInt(returnHeaderElement.Attributes("ReturnVersion").First.Value),
            returnHeaderElement.Attributes("EINorSSN").First.Value,
            CLng(returnHeaderElement.Attributes("ControlNumber").First.Value)
        )

        ' Descendants finds View elements at any depth under TaxReturn.
        Dim viewElements = taxReturnElement.Descendants("View")

        Dim taxReturnImportData = New TaxReturnImportData(taxReturnHeader)

        For Each viewElement In viewElements
            ' Only views whose first attribute is Worksheet are parsed; the attribute is chosen by
            ' position, not by name.
            If viewElement.FirstAttribute.Value.Equals("Worksheet") Then
                ' The worksheet name is the first attribute of the first Identifier in the view,
                ' and it is the key for every template lookup below.
                Dim worksheet = viewElement.Descendants("Identifier").First.FirstAttribute.Value
                If Not _taxReturnImportTemplate.HasWorksheetTemplate(worksheet) Then
                    Continue For
                End If

                ' Every value from this view is stored under this entity number. It is read as the
                ' first attribute of the first Entity inside the first Controls element.
                Dim entityID = CInt(viewElement.Descendants("Controls").First.Descendants("Entity").First.FirstAttribute.Value)

                ' Descendants returns sections at every depth, including those nested inside
                ' Detail elements, so one element can be met here and again as a sub-section
                ' below.
                Dim worksheetSectionElements = viewElement.Descendants("WorkSheetSection")
                For Each worksheetSectionElement In worksheetSectionElements

                    Dim worksheetSection = worksheetSectionElement.Attributes("Name").First.Value

                    ' PageNumber is optional; without it, values are stored with a null page
                    ' number.
                    Dim pageNumber As Integer? = Nothing
                    If worksheetSectionElement.Attributes("PageNumber").Count > 0 Then
                        pageNumber = CInt(worksheetSectionElement.Attributes("PageNumber").First.Value)
                    End If

                    ' A section with no child elements holds no fields or grids, so it is skipped
                    ' before any template check.
                    If worksheetSectionElement.Descendants.Count = 0 Then
                        Continue For
                    End If

                    If _taxReturnImportTemplate.IsWorksheetSectionTemplate(worksheet, worksheetSection) Then

                        ' Sections whose parent is a Detail element are not parsed as top-level
                        ' sections here; only the Detail loop below reads them, with an item
                        ' number.
                        If worksheetSectionElement.Parent.Name.LocalName.Equals("Detail") Then
                            Continue For
                        End If

                        ParseWorksheetSection(taxReturnImportData, worksheet, entityID, worksheetSectionElement, worksheetSection, pageNumber)
                        ' Both the plain fields and the grids of the section are read. ParseGrid
                        ' returns at once if the template has no grid for this section.
                        ParseGrid(taxReturnImportData, worksheet, entityID, worksheetSectionElement, worksheetSection, pageNumber)

                    End If

                    ' This check looks at the worksheet only. The Detail loop therefore runs for
                    ' every section of a worksheet that has any sub-section template, and the name
                    ' test inside filters out the rest.
                    If _taxReturnImportTemplate.HasWorksheetSubSectionTemplate(worksheet) Then

                        ' itemNumber numbers the Detail elements of this section 1, 2, 3 in
                        ' document order, so values from the first Detail carry item 1 and those
                        ' from the second carry item 2.
                        Dim itemNumber = 0
                        Dim detailElements = worksheetSectionElement.Descendants("Detail")
                        For Each detailElement In detailElements

                            itemNumber += 1

                            ' This is also Descendants, so sub-sections at any depth below this
                            ' Detail are visited.
                            Dim subWorksheetSectionElements = detailElement.Descendants("WorkSheetSection")
                            For Each subWorksheetSectionElement In subWorksheetSectionElements

                                Dim worksheetSubSection = subWorksheetSectionElement.Attributes("Name").First.Value
                                If Not _taxReturnImportTemplate.IsWorksheetSubSectionTemplate(worksheet, worksheetSection, worksheetSubSection) Then
                                    Continue For
                                End If

                                ' Sub-section values keep the parent section name and page number,
                                ' and add the sub-section name and item number.
                                ParseWorksheetSection(taxReturnImportData, worksheet, entityID, subWorksheetSectionElement, worksheetSection, pageNumber, worksheetSubSection, itemNumber)
                                ParseGrid(taxReturnImportData, worksheet, entityID, subWorksheetSectionElement, worksheetSection, pageNumber, worksheetSubSection, itemNumber)

                            Next

                        Next

                    End If
                Next
            End If
        Next

        Return New APISuccess(Of TaxReturnImportData)(taxReturnImportData)

    End Function

    ''' <summary>
    ''' For each field the template lists for this worksheet, section and optional sub-section,
    ''' stores the Value attribute of the first FieldData whose Location equals the field name.
    ''' Fields absent from the XML are skipped, so no empty value is stored for them. Every
    ''' FieldData needs a Location attribute, because First throws on one without it.
    ''' </summary>
    Private Sub ParseWorksheetSection(taxReturn As TaxReturnImportData,
                                      worksheet As String,
                                      entityID As Integer,
                                      worksheetSectionElement As XElement,
                                      worksheetSection As String,
                                      Optional pageNo As Integer? = Nothing,
                                      Optional worksheetSubSection As String = Nothing,
                                      Optional itemNo As Integer? = Nothing)

        For Each taxReturnImportField In _taxReturnImportTemplate.GetWorksheetSectionTemplate(worksheet,
                                                                                              worksheetSection,
                                                                                              worksheetSubSection)

            ' The search covers all FieldData descendants, including any inside nested grids or
            ' sub-sections, and takes the first match in document order.
            Dim fieldElement = worksheetSectionElement.Descendants("FieldData").Where(
                Function(x)
                    Return x.Attributes("Location").First.Value.Equals(taxReturnImportField.FieldName)
                End Function
            ).FirstOrDefault

            If fieldElement Is Nothing Then
                Continue For
            End If

            taxReturn.Add(taxReturnImportField, entityID, pageNo, itemNo, fieldElement.Attributes("Value").First.Value)

        Next

    End Sub

    ''' <summary>
    ''' Reads the grid rows of a section. For each GridData whose Description names a template grid,
    ''' it maps column indexes to field locations from the FieldHeader list, then stores the
    ''' template fields found in each Row with a 1-based row number. Example: a header with
    ''' FieldIndex 2 and Location Amount, plus a first row whose RowValue has FieldIndex 2 and Value
    ''' 100, stores 100 for the Amount field with row 1.
    ''' </summary>
    Private Sub ParseGrid(taxReturn As TaxReturnImportData,
                          worksheet As String,
                          entityID As Integer,
                          worksheetSectionElement As XElement,
                          worksheetSection As String,
                          Optional pageNo As Integer? = Nothing,
                          Optional worksheetSubSection As String = Nothing,
                          Optional itemNo As Integer? = Nothing)

        ' Returns early when the template has no grid under this worksheet, section and
        ' sub-section, so GridData elements are never searched for them.
        If Not _taxReturnImportTemplate.HasGridTemplate(worksheet,
                                                        worksheetSection,
                                                        worksheetSubSection) Then
            Exit Sub
        End If

        Dim gridElements = worksheetSectionElement.Descendants("GridData")

        For Each gridElement In gridElements

            ' A fresh Grid is made for each GridData, so column indexes never carry over from one
            ' grid to the next.
            Dim grid = New Grid
            Dim gridName = gridElement.Attributes("Description").First.Value

            If Not _taxReturnImportTemplate.IsGridTemplate(worksheet,
                                                           worksheetSection,
                                                           gridName,
                                                           worksheetSubSection) Then
                Continue For
            End If

            ' Headers are read from the first Fields element only, and each FieldIndex must parse
            ' as an integer.
            Dim fieldHeader = gridElement.Descendants("Fields").First.Descendants("FieldHeader")

            For Each fieldHeaderElement In fieldHeader
                grid.AddColumn(
                    CInt(fieldHeaderElement.Attributes("FieldIndex").First.Value),
                    fieldHeaderElement.Attributes("Location").First.Value
                )
            Next

            Dim rowElements = gridElement.Descendants("Row")

            ' Row numbers restart at 1 for each grid.
            Dim rowNo = 0

            For Each rowElement In rowElements

                rowNo += 1

                For Each importTemplateField In _taxReturnImportTemplate.GetGridTemplate(worksheet,
                                                                                         worksheetSection,
                                                                                         gridName,
                                                                                         worksheetSubSection)

                    Dim rowValueElement = rowElement.Descendants("RowValue").Where(
                        Function(x)
                            ' The RowValue FieldIndex attribute text is compared with
                            ' grid.GetIndex of the template field name. A row that lacks that
                            ' column is skipped instead of being stored as empty.
                            Return x.Attributes("FieldIndex").First.Value.Equals(grid.GetIndex(importTemplateField.FieldName))
                        End Function
                    ).FirstOrDefault

                    If rowValueElement IsNot Nothing Then
                        taxReturn.Add(importTemplateField, entityID, pageNo, itemNo, rowValueElement.Attributes("Value").First.Value, rowNo)
                    End If

                Next

            Next

        Next

    End Sub

    ''' <summary>
    ''' Writes one CCHTaxReturnImport row per collected value under the import log ID, with Nothing
    ''' as the third argument. The entity, item, row and page numbers record where each value came
    ''' from. The first failed save stops the loop with a critical error.
    ''' </summary>
    Private Function SaveCCHTaxReturnImport(taxReturnImportLogID As Integer?,
                                            taxReturnImportData As TaxReturnImportData) As IAPIResult

        For Each taxReturnImportFieldValue In taxReturnImportData.TaxReturnImportFieldValues

            Dim saveResult = RENNONOR.
                DataLayer.CCHTaxReturnImport.Save(
                    taxReturnImportFieldValue.EntityID,
                    taxReturnImportFieldValue.ItemNo,
                    Nothing,
                    taxReturnImportFieldValue.Value,
                    taxReturnImportLogID,
                    taxReturnImportFieldValue.TaxReturnImportField.FieldName,
                    taxReturnImportFieldValue.TaxReturnImportField.WorksheetName,
                    taxReturnImportFieldValue.TaxReturnImportField.WorksheetSectionName,
                    taxReturnImportFieldValue.TaxReturnImportField.GridName,
                    taxReturnImportFieldValue.RowNo,
                    taxReturnImportFieldValue.TaxReturnImportField.WorksheetSubSectionName,
                    taxReturnImportFieldValue.PageNo
                )

            If Not saveResult.Success Then
                Return New APICriticalError(saveResult.ExtendedErrorMessage)
            End If

        Next

        Return New APISuccess

    End Function

    ''' <summary>
    ''' Runs TaxReturn_Commit for the import log, takes its ReturnValue as the tax return ID and
    ''' recalculates that return's totals. A commit failure is a plain error, while a totals failure
    ''' after a successful commit is critical.
    ''' </summary>
    Private Function CommitTaxReturn(taxReturnImportLogID As Integer?) As IAPIResult

        Dim commitTaxReturnResult = RENNONOR.
            DataLayer.TaxReturn_Commit.Execute(taxReturnImportLogID, Nothing)

        If Not commitTaxReturnResult.Success Then
            Return New APIError(commitTaxReturnResult.ExtendedErrorMessage)
        End If

        Dim taxReturnID = commitTaxReturnResult.ReturnValue

        Dim calcTaxReturnTotalsResult = RENNONOR.
            DataLayer.TaxReturn_CalcTotals.Execute(taxReturnID, Nothing, False, Nothing)

        If Not calcTaxReturnTotalsResult.Success Then
            Return New APICriticalError(calcTaxReturnTotalsResult.ExtendedErrorMessage)
        End If

        Return New APISuccess

    End Function

    ''' <summary>
    ''' Exports one local tax return to CCH, returning the first error met. It checks that the CCH
    ''' return ID exists, and, if the return's data asks for it, sends a generated delete file
    ''' through a chain of generate, validate, read, delete, send, poll and log parse. It then runs
    ''' the same chain for the full return file, stores the messages from the last log parse through
    ''' CCHTaxReturnExportLog_Sent, and recalculates the return's totals.
    ''' </summary>
    Public Function TaxReturnExport(taxReturnExportLogID As Integer?, taxReturnID As Integer?, cchReturnID As String) As IAPIResult

        Dim checkTaxReturnExistsInCCHResult = CheckTaxReturnExistsInCCH(cchReturnID)

        If checkTaxReturnExistsInCCHResult.IsError Then
            Return checkTaxReturnExistsInCCHResult
        End If

        'Send the Tax Return delete XML file if the Tax Return is a match and HMRC is required
        Dim generateTaxReturnDeleteXMLFileResult = GenerateTaxReturnXMLFile(taxReturnID, "Tax Return Delete", isDelete:=True)
        If generateTaxReturnDeleteXMLFileResult.IsError Then
            Return generateTaxReturnDeleteXMLFileResult
        End If

        Dim taxReturnDeleteXMLFile = generateTaxReturnDeleteXMLFileResult.Result

        If taxReturnDeleteXMLFile IsNot Nothing Then

            'Validate the Tax Return delete XML file
            Dim validateTaxReturnDeleteXMLFileResult = ValidateXMLFile(taxReturnDeleteXMLFile, "Tax Return Delete")
            If validateTaxReturnDeleteXMLFileResult.IsError Then
                Return validateTaxReturnDeleteXMLFileResult
            End If

            'Read the Tax Return delete XML file as bytes
            Dim readTaxReturnDeleteXMLFileAsBytesResult = ReadTaxReturnXMLFileAsBytes(taxReturnDeleteXMLFile, "Tax Return Delete")
            If readTaxReturnDeleteXMLFileAsBytesResult.IsError Then
                Return readTaxReturnDeleteXMLFileAsBytesResult
            End If

            Dim taxReturnDeleteXMLFileAsBytes = readTaxReturnDeleteXMLFileAsBytesResult.Result

            'Delete the Tax Return delete XML file
            Dim deleteTaxReturnDeleteXMLFileResult = DeleteTaxReturnXMLFile(taxReturnDeleteXMLFile, "Tax Return Delete")
            If deleteTaxReturnDeleteXMLFileResult.IsError Then
                Return deleteTaxReturnDeleteXMLFileResult
            End If

            'Send the Tax Return delete XML file
            Dim sendTaxReturnDeleteXMLFileResult = SendTaxReturnXMLFile(taxReturnDeleteXMLFileAsBytes, "Tax Return Delete")
            If sendTaxReturnDeleteXMLFileResult.IsError Then
                Return sendTaxReturnDeleteXMLFileResult
            End If

            ' The delete batch is polled and its log checked just like the main file, so a failed
            ' delete stops the export before the return itself is sent.
            Dim deleteExecID = sendTaxReturnDeleteXMLFileResult.Result.ExecutionID
            Dim deleteSubItemExecID = New Guid(sendTaxReturnDeleteXMLFileResult.Result.FileResults(0).SubItemExecutionIDs(0))

            'Get the file processing status
            Dim getDeleteFileProcessingStatusResult = GetFileProcessingStatus(deleteExecID, "Tax Return Delete XML file send request")
            If getDeleteFileProcessingStatusResult.IsError Then
                Return getDeleteFileProcessingStatusResult
            End If

            Dim getDeleteFileProcessingStatusResponse = getDeleteFileProcessingStatusResult.Result

            'Get the file processing log
            Dim getDeleteFileProcessingLogResult = Me.GetFileProcessingLog(deleteSubItemExecID, "Tax Return Delete")
            If getDeleteFileProcessingLogResult.IsError Then
                Return getDeleteFileProcessingLogResult
            End If

            Dim getDeleteFileProcessingLog = getDeleteFileProcessingLogResult.Result

            'Parse the file processing log
            Dim parseDeleteFileProcessingLogResult = ParseFileProcessingLog(getDeleteFileProcessingLog, getDeleteFileProcessingStatusResponse.BatchStatus, "processing")
            If parseDeleteFileProcessingLogResult.IsError Then
                Return parseDeleteFileProcessingLogResult
            End If

            Dim deletedTaxReturnID = parseDeleteFileProcessingLogResult.Result

        End If

        'Generate the Tax Return XML export file
        Dim generateTaxReturnFiletResult = GenerateTaxReturnXMLFile(taxReturnID, "Tax Return")
        If generateTaxReturnFiletResult.IsError Then
            Return generateTaxReturnFiletResult
        End If

        Dim taxReturnXMLFile = generateTaxReturnFiletResult.Result

        'Validate the Tax Return XML export file
        Dim validateTaxReturnXMLFileResult = ValidateXMLFile(taxReturnXMLFile, "Tax Return")
        If validateTaxReturnXMLFileResult.IsError Then
            Return validateTaxReturnXMLFileResult
        End If

        'Read the Tax Return XML file as bytes
        Dim readTaxReturnXMLFileAsBytesResult = ReadTaxReturnXMLFileAsBytes(taxReturnXMLFile, "Tax Return")
        If readTaxReturnXMLFileAsBytesResult.IsError Then
            Return readTaxReturnXMLFileAsBytesResult
        End If

        Dim taxReturnXMLFileAsBytes = readTaxReturnXMLFileAsBytesResult.Result

        'Delete the Tax Return export XML file
        Dim deleteTaxReturnXMLFileResult = DeleteTaxReturnXMLFile(taxReturnXMLFile, "Tax Return")
        If deleteTaxReturnXMLFileResult.IsError Then
            Return deleteTaxReturnXMLFileResult
        End If

        'Send the Tax Return export XML file
        Dim sendTaxReturnXMLFileResult = SendTaxReturnXMLFile(taxReturnXMLFileAsBytes, "Tax Return")
        If sendTaxReturnXMLFileResult.IsError Then
            Return sendTaxReturnXMLFileResult
        End If

        Dim execID = sendTaxReturnXMLFileResult.Result.ExecutionID
        Dim subItemExecID = New Guid(sendTaxReturnXMLFileResult.Result.FileResults(0).SubItemExecutionIDs(0))

        'Get the file processing status
        Dim getFileProcessingStatusResult = GetFileProcessingStatus(execID, "Tax Return XML file send request")
        If getFileProcessingStatusResult.IsError Then
            Return getFileProcessingStatusResult
        End If

        Dim getFileProcessingStatusResponse = getFileProcessingStatusResult.Result

        'Get the file processing log
        Dim getFileProcessingLogResult = Me.GetFileProcessingLog(subItemExecID, "Tax Return")
        If getFileProcessingLogResult.IsError Then
            Return getFileProcessingLogResult
        End If

        Dim getFileProcessingLog = getFileProcessingLogResult.Result

        'Parse the file processing log
        Dim parseFileProcessingLogResult = ParseFileProcessingLog(getFileProcessingLog, getFileProcessingStatusResponse.BatchStatus, "processing")
        If parseFileProcessingLogResult.IsError Then
            Return parseFileProcessingLogResult
        End If

        ' A successful parse can still carry message text, and that text is what goes into the
        ' export log. It is Nothing when the log had no lines left to report.
        Dim taxReturnXMLFileOutcome = parseFileProcessingLogResult.Result

        'Update the Tax Return export log
        Dim sentTaxReturnExportLogResult = RENNONOR.
            DataLayer.CCHTaxReturnExportLog_Sent.Execute(taxReturnExportLogID, taxReturnXMLFileOutcome)

        If Not sentTaxReturnExportLogResult.Success Then
            Return New APICriticalError(sentTaxReturnExportLogResult.ExtendedErrorMessage)
        End If

        ' Totals are recalculated only after the export log is marked as sent.
        Dim calcTaxReturnTotalsResult = RENNONOR.
            DataLayer.TaxReturn_CalcTotals.Execute(taxReturnID, Nothing, False, Nothing)

        If Not calcTaxReturnTotalsResult.Success Then
            Return New APICriticalError(calcTaxReturnTotalsResult.ExtendedErrorMessage)
        End If

        Return New APISuccess

    End Function

    ''' <summary>
    ''' Queries Returns for the tax year, client ID and return version taken from the CCH return ID,
    ''' adding the Training office in test mode. It succeeds only when exactly one returned ReturnID
    ''' equals the given ID, ignoring case. No match, or more than one, gives an APIWarning naming
    ''' the ID.
    ''' </summary>
    Private Function CheckTaxReturnExistsInCCH(cchReturnID As String) As IAPIResult

        Dim cchReturnIDObj = New CCHReturnID(cchReturnID)

        Dim filter = $"TaxYear eq '{cchReturnIDObj.TaxYear}' and ClientID eq '{cchReturnIDObj.ClientID}' and ReturnVersion eq '{cchReturnIDObj.ReturnVersion}'"

        ' In test mode, returns outside the Training office are not found, so their exports end
        ' with the warning below.
        If _isTest Then
            filter &= " and OfficeName eq 'Training'"
        End If

        Dim getResult = HttpGet(API_RETURNS, filter)

        If Not getResult.Success Then
            Return New APIError($"An error occurred while checking that CCH Return ID {cchReturnID} exists in CCH: {getResult.ErrorMessage}")
        End If

        Dim getDeserializeResult = DeserializeHttpResponseBody(Of ReturnsResponse)(getResult.ResponseBody, "CCH Return ID check")
        If getDeserializeResult.IsError Then
            Return getDeserializeResult
        End If

        If getDeserializeResult.Result.Returns IsNot Nothing AndAlso
            getDeserializeResult.Result.Returns.Where(
                Function(x)
                    Return x.ReturnID.ToUpper.Equals(cchReturnIDObj.ReturnID.ToUpper)
                End Function
            ).Count = 1 Then
            Return New APISuccess
        End If

        Return New APIWarning($"* CCH Return ID {cchReturnID} does not exist in CCH")

    End Function

    ''' <summary>
    ''' Loads the single TopData_TaxReturn row, takes the delete or normal template ID from it, and
    ''' runs GeneratorEngine with that row. For a delete file, a false match-and-delete flag means
    ''' no file is made and success with Nothing is returned. The path returned is built from the
    ''' row's output path and file name, not from the engine, and is not checked for existence here.
    ''' </summary>
    Private Function GenerateTaxReturnXMLFile(taxReturnID As Integer?, description As String, Optional isDelete As Boolean = False) As IAPIResult(Of String)

        Dim taxReturnDataCache = RENNONOR.
            DataLayer.TopData_TaxReturn.Get(taxReturnID)

        If Not taxReturnDataCache.Success Then
            Return New APIError(Of String)(taxReturnDataCache.ExtendedErrorMessage)
        End If

        ' Zero rows and several rows both fail, with the cache's own message.
        If Not taxReturnDataCache.IsSingleRow Then
            Return New APIError(Of String)(taxReturnDataCache.SingleRowDataErrorMessage)
        End If

        Dim hmrcRequired = taxReturnDataCache.Data.Rows(0).Field(Of Boolean)(TopData_TaxReturn.Fields.ISMATCHANDDELETEREQ)

        'If the Tax Return is not a match or HMRC is not required then do not generate an XML file
        If isDelete AndAlso Not hmrcRequired Then
            'The 'IXResponse' web method will produce a "Required XML file is not attached" error
            Return New APISuccess(Of String)(Nothing)
        End If

        Dim templateID As Integer

        Dim xmlFileName = System.IO.Path.Combine(
            taxReturnDataCache.Data.Rows(0).Field(Of String)(TopData_TaxReturn.Fields.OUTPUTFILEPATH),
            taxReturnDataCache.Data.Rows(0).Field(Of String)(TopData_TaxReturn.Fields.OUTPUTFILENAME)
        )

        If isDelete Then
            templateID = taxReturnDataCache.Data.Rows(0).Field(Of Integer)(TopData_TaxReturn.Fields.DELETETEMPLATEID)
        Else
            templateID = taxReturnDataCache.Data.Rows(0).Field(Of Integer)(TopData_TaxReturn.Fields.TEMPLATEID)
        End If

        Try
            ' The Config flag decides which template version the engine runs. Execute reports
            ' failure through its Boolean result and ErrorMsg, while exceptions thrown by the
            ' engine become critical errors.
            Dim generatorEngine As New CodeGen.GeneratorEngine(If(_isGeneratorTestTemplate, CodeGen.GeneratorEngine.TEMPLATE_VERSION.TEST, CodeGen.GeneratorEngine.TEMPLATE_VERSION.LIVE))
            Dim generatorResult = generatorEngine.Execute(Nothing, templateID, taxReturnDataCache.Data)
            If Not generatorResult Then
                Return New APIError(Of String)($"{description} XML file generation failed: {generatorEngine.ErrorMsg}")
            End If
        Catch ex As Exception
            Return New APICriticalError(Of String)($"An error occurred while generating the {description} XML file: {ex.Message}")
        End Try

        Return New APISuccess(Of String)(xmlFileName)

    End Function

    ''' <summary>
    ''' Reads the whole file into memory so it can be deleted before sending. A read failure becomes
    ''' an error that names the description.
    ''' </summary>
    Private Function ReadTaxReturnXMLFileAsBytes(fileName As String,
                                                 description As String) As IAPIResult(Of Byte())

        Dim taxReturnXMLFileAsBytes As Byte()

        Try
            taxReturnXMLFileAsBytes = System.IO.File.ReadAllBytes(fileName)
        Catch ex As Exception
            Return New APIError(Of Byte())($"An error occurred while reading the {description} XML file as bytes: {ex.Message}")
        End Try

        Return New APISuccess(Of Byte())(taxReturnXMLFileAsBytes)

    End Function

    ''' <summary>
    ''' Sends one XML file, Base64-encoded, to the ReturnsImportBatch endpoint with the ImportConfig
    ''' options. As in RequestTaxReturnFile, a FileResults(0) marked IsError becomes an error, and
    ''' the whole response is returned for its execution IDs.
    ''' </summary>
    Private Function SendTaxReturnXMLFile(taxReturnXMLFileAsBytes As Byte(), description As String) As IAPIResult(Of IXResponse)

        Dim sendTaxReturnXMLFileResult = HttpPost(API_RETURNS_IMPORT_BATCH,
                                                  New ImportRequest({Convert.ToBase64String(taxReturnXMLFileAsBytes)}, ImportConfig))

        If Not sendTaxReturnXMLFileResult.Success Then
            Return New APIError(Of IXResponse)($"An error occurred while sending the {description} XML file: {sendTaxReturnXMLFileResult.ErrorMessage}")
        End If

        Dim sendTaxReturnXMLFileDeserializeResult = DeserializeHttpResponseBody(Of IXResponse)(sendTaxReturnXMLFileResult.ResponseBody, "send Tax Return XML file")
        If sendTaxReturnXMLFileDeserializeResult.IsError Then
            Return New APIError(Of IXResponse)(sendTaxReturnXMLFileDeserializeResult.ErrorMessage)
        End If

        Dim ixResponse = sendTaxReturnXMLFileDeserializeResult.Result
        Dim fileResult = ixResponse.FileResults(0)

        If fileResult.IsError Then
            Return New APIError(Of IXResponse)($"An error occurred while sending the {description} XML file: {fileResult.Messages}")
        End If

        Return New APISuccess(Of IXResponse)(ixResponse)

    End Function

    ''' <summary>
    ''' Fetches the processing log of one batch item by its sub-item ID. The body is deserialized as
    ''' a JSON string rather than used raw, so a body that is not a JSON string gives a deserialize
    ''' error.
    ''' </summary>
    Private Function GetFileProcessingLog(subItemExecutionID As Guid, description As String) As IAPIResult(Of String)

        Dim getFileProcessingLogResult = HttpGet(API_BATCH_ITEM_LOG,
                                                 $"BatchItemGuid eq '{subItemExecutionID}'")

        If Not getFileProcessingLogResult.Success Then
            Return New APIError(Of String)($"An error occurred while getting the {description} file processing log: {getFileProcessingLogResult.ErrorMessage}")
        End If

        Return DeserializeHttpResponseBody(Of String)(getFileProcessingLogResult.ResponseBody, $"get {description} file processing log")

    End Function

    ''' <summary>
    ''' Turns a batch item log into a report and decides the outcome from the batch status. Known
    ''' progress lines are dropped. An "Exception thrown while importing" line is dropped together
    ''' with the next line, but only when that next line mentions InvalidDataAtReturnDetailsLevel.
    ''' The remaining lines are cleaned, prefixed and joined with CRLF, or give Nothing when none
    ''' remain.
    ''' </summary>
    Private Function ParseFileProcessingLog(fileProcessingLog As String,
                                            batchStatus As BatchStatus,
                                            description As String) As IAPIResult(Of String)

        Dim errorsAndWarnings As New List(Of String)
        Dim index As Integer

        ' Splitting on CRLF, CR and LF with empty entries removed gives the same lines for any
        ' line-ending style and drops blank lines.
        Dim logLines As String() =
            fileProcessingLog.Split(New String() {vbCrLf, vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)

        ' IndexOf finds the first line with the same text, so when identical lines repeat, the
        ' neighbour test for every copy uses the first copy's position.
        For Each logLine In logLines

            'Ignore records
            If logLine.Contains("Information: Calc started") OrElse
                logLine.Contains("Information: Calc finished") OrElse
                logLine.Contains("Import started") OrElse
                logLine.Contains("Import ended") OrElse
                logLine.Contains("Import failed at") OrElse
                logLine.Contains("Export started") OrElse
                logLine.Contains("Export ended") OrElse
                logLine.Contains("Export failed at") OrElse
                logLine.Contains("Changes to the return") OrElse
                logLine.Contains("Any changes to the tax") OrElse
                (logLine.Contains("Exception thrown while importing") AndAlso
                logLines.ToList.IndexOf(logLine) + 1 < logLines.Length AndAlso
                logLines(logLines.ToList.IndexOf(logLine) + 1).Contains("InvalidDataAtReturnDetailsLevel")) OrElse
                (logLine.Contains("InvalidDataAtReturnDetailsLevel") AndAlso
                logLines.ToList.IndexOf(logLine) > 0 AndAlso
                logLines(logLines.ToList.IndexOf(logLine) - 1).Contains("Exception thrown while importing")) Then
                Continue For
            End If

            ' A line counts as a numbered message when its first character is a digit. Chars(0)
            ' cannot fail here, because the split removed empty lines.
            Dim isMessage = Integer.TryParse(logLine.Chars(0), index)
            ' Lines saying the return is in use are kept but marked like messages: an asterisk and
            ' no blank line after.
            Dim isWarning = logLine.Contains("Return currently in use")
            Dim isSubItem = logLine.StartsWith("--")

            ' The prefix words and the sub-item dashes are removed wherever they appear in the
            ' line, not only at its start, along with one fixed InvalidDataAtFieldElementLevel
            ' sentence.
            Dim message =
                    logLine.Replace("Information: ", "").
                        Replace("Warning: ", "").
                        Replace("Error: ", "").
                        Replace("--", "").
                        Replace("An error of type InvalidDataAtFieldElementLevel occurred while processing data at ExternalIssue level.", "")

            ' Example: "1. Error: Field is invalid" becomes "1. Field is invalid", then "Field is
            ' invalid" once the text up to the first ". " is cut. If there is no ". ", IndexOf
            ' gives -1 and only the first character is dropped.
            If isMessage Then
                'Remove the message index
                message = message.Substring(message.IndexOf(". ") + 2)
            End If

            ' Numbered, in-use and sub-item lines get "* ", and all other lines get "- " plus an
            ' extra CRLF, which shows as a blank line after them once the lines are joined.
            message = If(isMessage OrElse isWarning OrElse isSubItem,
                        "* ",
                        "- "
                    ) & message

            If Not isMessage AndAlso
                Not isWarning AndAlso
                Not isSubItem Then
                message &= vbCrLf
            End If

            errorsAndWarnings.Add(message)

        Next

        Dim taxReturnID As String = If(errorsAndWarnings.Count > 0,
                                       String.Join(vbCrLf, errorsAndWarnings),
                                       Nothing
                                    )

        ' The status decides the result, not the log. A log full of errors with BAFIN still
        ' succeeds, and an empty log with any other status still fails, with the report as its
        ' text.
        If batchStatus <> BatchStatus.BAFIN Then
            Return New APIError(Of String)($"Error(s) occurred while {description} the Tax Return file: {vbCrLf & vbCrLf}{taxReturnID}")
        End If

        Return New APISuccess(Of String)(taxReturnID)

    End Function

    ''' <summary>
    ''' Loads every office the API returns for the firm into _clientOfficeList, replacing any
    ''' earlier list. A failure leaves the old list in place.
    ''' </summary>
    Public Function GetAllOffices() As IAPIResult

        Dim getAllOfficesResult = HttpGet(API_OFFICE_FOR_CLIENT)

        If Not getAllOfficesResult.Success Then
            Return New APIError($"An error occurred while getting all offices: {getAllOfficesResult.ErrorMessage}")
        End If

        Dim deserializeResult = DeserializeHttpResponseBody(Of ClientOffice())(getAllOfficesResult.ResponseBody, "get all offices")

        If deserializeResult.IsError Then
            Return New APIError(deserializeResult.ErrorMessage)
        End If

        _clientOfficeList = deserializeResult.Result.ToList

        Return New APISuccess

    End Function

    ''' <summary>
    ''' Exports one local client to CCH. It checks by client reference whether CCH already has the
    ''' client and, if so, reads its individual record, addresses, emails and phones. It then builds
    ''' the client with BuildClient, sends it with SendClient and marks the export log as sent. A
    ''' client not yet in CCH skips the reads, so every part is built as new.
    ''' </summary>
    Public Function ClientExport(clientExportLogID As Integer?, clientID As Integer?, clientRef As String) As IAPIResult

        Dim checkClientExistsInCCHResult = CheckClientExistsInCCH(clientRef)
        If checkClientExistsInCCHResult.IsError Then
            Return checkClientExistsInCCHResult
        End If

        Dim clientExistsInCCH = checkClientExistsInCCHResult.Result

        Dim clientIndividual As ClientIndividual = Nothing
        Dim clientAddressList As List(Of ClientAddress) = Nothing
        Dim clientEmailList As List(Of ClientEmail) = Nothing
        Dim clientPhoneList As List(Of ClientPhone) = Nothing

        If clientExistsInCCH Then

            Dim getClientResult = GetClientFromCCH(clientRef)
            If getClientResult.IsError Then
                Return getClientResult
            End If

            clientIndividual = getClientResult.Result

            Dim getClientAddressesResult = GetClientAddresses(clientRef)
            If getClientAddressesResult.IsError Then
                Return getClientAddressesResult
            End If

            Dim clientAddresses = getClientAddressesResult.Result
            ' A null array from the service stays Nothing, which BuildClient treats the same as
            ' having no entries of any type.
            clientAddressList = If(clientAddresses Is Nothing, Nothing, clientAddresses.ToList)

            Dim getClientEmailsResult = GetClientEmails(clientRef)

            If getClientEmailsResult.IsError Then
                Return getClientEmailsResult
            End If

            Dim clientEmails = getClientEmailsResult.Result
            clientEmailList = If(clientEmails Is Nothing, Nothing, clientEmails.ToList)

            Dim getClientPhonesResult = GetClientPhones(clientRef)

            If getClientPhonesResult.IsError Then
                Return getClientPhonesResult
            End If

            Dim clientPhones = getClientPhonesResult.Result
            clientPhoneList = If(clientPhones Is Nothing, Nothing, clientPhones.ToList)

        End If

        Dim buildClientResult = BuildClient(clientID, clientIndividual, clientAddressList, clientEmailList, clientPhoneList)
        If buildClientResult.IsError Then
            Return buildClientResult
        End If

        Dim client = buildClientResult.Result

        'Send the Client
        Dim sendClientResult = SendClient(client)
        If sendClientResult.IsError Then
            Return sendClientResult
        End If

        'Update the Client export log
        Dim sentClientExportLogResult = RENNONOR.
            DataLayer.CCHClientExportLog_Sent.Execute(clientExportLogID)

        If Not sentClientExportLogResult.Success Then
            Return New APIError(sentClientExportLogResult.ExtendedErrorMessage)
        End If

        Return New APISuccess

    End Function

    ''' <summary>
    ''' Reads the firm's primary service types and keeps the one named Tax Services in
    ''' _taxServiceType. SingleOrDefault throws if more than one type has that name, and no match
    ''' gives an error result.
    ''' </summary>
    Private Function GetTaxServiceType() As IAPIResult

        Dim getTaxServiceTypeResult = HttpGet(API_FIRM_PRIMARY_SERVICE_TYPES)
        If Not getTaxServiceTypeResult.Success Then
            Return New APIError($"An error occurred while getting Tax Service Type: {getTaxServiceTypeResult.ErrorMessage}")
        End If

        Dim getTaxServiceTypeDeserializeResult = DeserializeHttpResponseBody(Of FirmPrimaryServiceType())(getTaxServiceTypeResult.ResponseBody, "get Tax Service Type")
        If getTaxServiceTypeDeserializeResult.IsError Then
            Return New APIError(getTaxServiceTypeDeserializeResult.ErrorMessage)
        End If

        _taxServiceType = getTaxServiceTypeDeserializeResult.Result.Where(
            Function(x)
                Return x.Name = "Tax Services"
            End Function
        ).SingleOrDefault

        If _taxServiceType Is Nothing Then
            Return New APIError("")
        End If

        Return New APISuccess

    End Function

    ''' <summary>
    ''' Searches CCH clients with one filter, ClientID equals clientRef, on the first page of 10,
    ''' with DeleteFlag set and the record count requested. A TotalRecordCount of zero means the
    ''' client is new; any other count means it exists. In test mode, the first listed client must
    ''' be in the Training office, or the check fails with an error.
    ''' </summary>
    Private Function CheckClientExistsInCCH(clientRef As String) As IAPIResult(Of Boolean)

        Dim clientSearchRequest = New ClientSearchRequest With {
            .DeleteFlag = True,
            .PageIndex = 1,
            .PageSize = 10,
            .RecordCountRequired = True,
            .Filters = {
                New Filter With {
                    .AndOr = LogicalOperator.And,
                    .Operator = [Operator].Equals,
                    .Field = ClientColumnName.ClientID,
                    .Value = clientRef
                }
            }
        }

        Dim checkClientExistsResult = HttpPost(API_CLIENT_SEARCH, clientSearchRequest)

        If Not checkClientExistsResult.Success Then
            Return New APIError(Of Boolean)($"An error occurred while checking the Client exists in CCH: {checkClientExistsResult.ErrorMessage}")
        End If

        Dim checkClientExistsDeserializeResult = DeserializeHttpResponseBody(Of ClientSearchResponse)(checkClientExistsResult.ResponseBody, "check Client")
        If checkClientExistsDeserializeResult.IsError Then
            Return New APIError(Of Boolean)(checkClientExistsDeserializeResult.ErrorMessage)
        End If

        Dim clientSearchResponse = checkClientExistsDeserializeResult.Result

        ' A new client is judged by the count alone; the client list is read only in test mode.
        If clientSearchResponse.TotalRecordCount = 0 Then
            Return New APISuccess(Of Boolean)(False)
        Else
            If _isTest AndAlso clientSearchResponse.ClientList(0).OfficeName <> "Training" Then
                Return New APIError(Of Boolean)($"An error occurred while checking the Client exists in CCH: This client is not in the Training office")
            End If
            Return New APISuccess(Of Boolean)(True)
        End If

    End Function

    ''' <summary>
    ''' Gets the individual record. HttpGet turns a client ID with no sub-resource into an ?id=
    ''' query.
    ''' </summary>
    Private Function GetClientFromCCH(clientRef As String) As IAPIResult(Of ClientIndividual)

        Dim getClientResult = HttpGet(API_CLIENT,
                                      clientID:=clientRef)

        If Not getClientResult.Success Then
            Return New APIError(Of ClientIndividual)($"An error occurred while getting the Client: {getClientResult.ErrorMessage}")
        End If

        Dim clientDeserializeResult = DeserializeHttpResponseBody(Of ClientIndividual)(getClientResult.ResponseBody, "get Client")

        If clientDeserializeResult.IsError Then
            Return clientDeserializeResult
        End If

        Return New APISuccess(Of ClientIndividual)(clientDeserializeResult.Result)

    End Function

    ''' <summary>
    ''' Gets the address list through the Client/&lt;ref&gt;/AddressList path that HttpGet builds
    ''' from the client ID and sub-resource. The email and phone readers below work the same way
    ''' with their own list names.
    ''' </summary>
    Private Function GetClientAddresses(clientRef As String) As IAPIResult(Of ClientAddress())

        Dim getClientAddressesResult = HttpGet(API_CLIENT,
                                               clientID:=clientRef,
                                               subResource:=API_CLIENT_ADDRESSLIST)

        If Not getClientAddressesResult.Success Then
            Return New APIError(Of ClientAddress())($"An error occurred while getting the Client Addresses: {getClientAddressesResult.ErrorMessage}")
        End If

        Dim clientAddressesDeserializeResult = DeserializeHttpResponseBody(Of ClientAddress())(getClientAddressesResult.ResponseBody, "get Client Addresses")
        If clientAddressesDeserializeResult.IsError Then
            Return clientAddressesDeserializeResult
        End If

        Return New APISuccess(Of ClientAddress())(clientAddressesDeserializeResult.Result)

    End Function

    Private Function GetClientEmails(clientRef As String) As IAPIResult(Of ClientEmail())

        Dim getClientEmailsResult = HttpGet(API_CLIENT,
                                            clientID:=clientRef,
                                            subResource:=API_CLIENT_EMAILLIST)

        If Not getClientEmailsResult.Success Then
            Return New APIError(Of ClientEmail())($"An error occurred while getting the Client Emails: {getClientEmailsResult.ErrorMessage}")
        End If

        Dim clientEmailsDeserializeResult = DeserializeHttpResponseBody(Of ClientEmail())(getClientEmailsResult.ResponseBody, "get Client Emails")
        If clientEmailsDeserializeResult.IsError Then
            Return clientEmailsDeserializeResult
        End If

        Return New APISuccess(Of ClientEmail())(clientEmailsDeserializeResult.Result)

    End Function

    Private Function GetClientPhones(clientRef As String) As IAPIResult(Of ClientPhone())

        Dim getClientPhonesResult = HttpGet(API_CLIENT,
                                            clientID:=clientRef,
                                            subResource:=API_CLIENT_PHONELIST)

        If Not getClientPhonesResult.Success Then
            Return New APIError(Of ClientPhone())($"An error occurred while getting the Client Phones: {getClientPhonesResult.ErrorMessage}")
        End If

        Dim clientPhonesDeserializeResult = DeserializeHttpResponseBody(Of ClientPhone())(getClientPhonesResult.ResponseBody, "get Client Phones")
        If clientPhonesDeserializeResult.IsError Then
            Return clientPhonesDeserializeResult
        End If

        Return New APISuccess(Of ClientPhone())(clientPhonesDeserializeResult.Result)

    End Function

    ''' <summary>
    ''' Builds the Client to send from the single Client_CCHExport row, merging it with the CCH
    ''' records that ClientExport read when the client exists. Home email, business phone,
    ''' residential address and correspondence address are each set on the Client only when new, or
    ''' when the edited copy differs by Equals from the CCH copy. Unchanged parts stay Nothing and
    ''' SendClient skips them, and parts the local row lacks are left Nothing, so nothing is removed
    ''' in CCH.
    ''' </summary>
    Private Function BuildClient(clientID As Integer?,
                                 clientIndividual As ClientIndividual,
                                 clientAddressList As List(Of ClientAddress),
                                 clientEmailList As List(Of ClientEmail),
                                 clientPhoneList As List(Of ClientPhone)) As IAPIResult(Of Client)

        Dim client = New Client

        Dim clientExportDataCache = RENNONOR.
            DataLayer.Client_CCHExport.Get(clientID)

        If Not clientExportDataCache.Success Then
            Return New APIError(Of Client)(clientExportDataCache.ExtendedErrorMessage)
        End If

        If Not clientExportDataCache.IsSingleRow Then
            Return New APIError(Of Client)(clientExportDataCache.SingleRowDataErrorMessage)
        End If

        Dim row = clientExportDataCache.Data.Rows(0)

        Dim officeName = row.Field(Of String)(Client_CCHExport.Fields.CCHOFFICENAME)

        ' Office names are matched exactly. No match is an error, and SingleOrDefault throws if
        ' two offices share the name.
        Dim clientOffice = _clientOfficeList.
            Where(Function(x)
                      Return x.Name = officeName
                  End Function).SingleOrDefault

        If clientOffice Is Nothing Then
            Return New APIError(Of Client)($"* '{officeName}' is not an available office in CCH")
        End If

        If clientIndividual Is Nothing Then

            ' A client new to CCH gets a fresh GUID, IsNew set to True so SendObject posts it, an
            ' empty subordinate ID and the fixed fiscal period.
            clientIndividual = New ClientIndividual() With
            {
                .IsNew = True,
                .ClientId = row.Field(Of String)(Client_CCHExport.Fields.CLIENTREF),
                .ClientSubordinateID = "",
                .FirstName = row.Field(Of String)(Client_CCHExport.Fields.FIRSTNAME),
                .MiddleName = row.Field(Of String)(Client_CCHExport.Fields.MIDDLENAME),
                .LastName = row.Field(Of String)(Client_CCHExport.Fields.LASTNAME),
                .FederalTaxID = row.Field(Of String)(Client_CCHExport.Fields.SOCIALSECURITYNO),
                .ClientSortName = row.Field(Of String)(Client_CCHExport.Fields.CCHCLIENTSORTNAME),
                .PrimaryClientFlag = True,
                .FiscalPeriod = CLIENT_FISCAL_PERIOD,
                .Guid = Guid.NewGuid
            }

        Else

            ' For an existing client, Social Security numbers that differ stop the build with a
            ' warning. Dashes are removed before comparing, and a CCH value equal to the literal
            ' checked first is never treated as a mismatch.
            If Not clientIndividual.FederalTaxID.Equals("666-66-6666") AndAlso
                Not clientIndividual.FederalTaxID.Replace("-", "").Equals(row.Field(Of String)(Client_CCHExport.Fields.SOCIALSECURITYNO).Replace("-", "")) Then
                Return New APIWarning(Of Client)("* This client has a different Social Security No in CCH")
            End If

        End If

        ' These values are set on new and existing individuals alike, so an update always sends
        ' them.
        clientIndividual.ClientClassCd = 0
        clientIndividual.ClientStatusCode = 0
        clientIndividual.ClientTypeCode = 4
        clientIndividual.TimeStampString = ""
        clientIndividual.PrimaryClientFlag = True
        clientIndividual.OfficeGuid = clientOffice.Guid
        clientIndividual.ReturnGroupCode = row.Field(Of String)(Client_CCHExport.Fields.CCHRETURNGROUPNAME)
        clientIndividual.Occupation = row.Field(Of String)(Client_CCHExport.Fields.OCCUPATION)

        ' The birth date is set only when the row has one; otherwise the birth date already in the
        ' CCH record is left as it is.
        If row.Field(Of Date?)(Client_CCHExport.Fields.BIRTHDATE).HasValue Then
            clientIndividual.BirthDateTime = row.Field(Of Date)(Client_CCHExport.Fields.BIRTHDATE)
        End If

        client.ClientIndividual = clientIndividual

        ' homeEmail holds an untouched clone of the CCH Home email and importHomeEmail an edited
        ' clone. Comparing the two below decides whether anything is sent.
        Dim homeEmail As ClientEmail = Nothing
        Dim importHomeEmail As ClientEmail = Nothing

        ' Without a local email address neither copy is made, so the email part stays Nothing.
        If row.Field(Of String)(Client_CCHExport.Fields.EMAILADDRESS) IsNot Nothing Then

            If clientEmailList IsNot Nothing Then
                ' Single throws if CCH holds more than one Home email.
                If clientEmailList.Exists(Function(x) x.EmailType.Equals(CLIENT_HOME_EMAIL_TYPE)) Then
                    homeEmail = clientEmailList.Single(Function(x) x.EmailType.Equals(CLIENT_HOME_EMAIL_TYPE)).Clone
                    importHomeEmail = clientEmailList.Single(Function(x) x.EmailType.Equals(CLIENT_HOME_EMAIL_TYPE)).Clone
                    importHomeEmail.IsPrimary = True
                    importHomeEmail.EmailAddress = row.Field(Of String)(Client_CCHExport.Fields.EMAILADDRESS)
                End If
            End If

            ' When CCH has no Home email, a new primary one is built with a fresh GUID.
            If importHomeEmail Is Nothing Then
                importHomeEmail = New ClientEmail() With
                {
                    .IsNew = True,
                    .IsPrimary = True,
                    .EmailAddress = row.Field(Of String)(Client_CCHExport.Fields.EMAILADDRESS),
                    .EmailType = CLIENT_HOME_EMAIL_TYPE,
                    .Guid = Guid.NewGuid
                }
            End If

        End If

        ' Of the three checks below, the second assigns a new email and the third an edited one.
        ' When both copies exist and ClientEmail.Equals finds them equal, nothing is assigned.
        If homeEmail IsNot Nothing AndAlso
            importHomeEmail Is Nothing Then
            client.HomeEmail = importHomeEmail
        End If

        If homeEmail Is Nothing AndAlso
            importHomeEmail IsNot Nothing Then
            client.HomeEmail = importHomeEmail
        End If

        If homeEmail IsNot Nothing AndAlso
            importHomeEmail IsNot Nothing AndAlso
            Not homeEmail.Equals(importHomeEmail) Then
            client.HomeEmail = importHomeEmail
        End If

        ' Phones follow the email pattern with the Business type. The country code comes from the
        ' residential country code column for both new and updated phones.
        Dim businessPhone As ClientPhone = Nothing
        Dim importBusinessPhone As ClientPhone = Nothing

        If row.Field(Of String)(Client_CCHExport.Fields.PHONENO) IsNot Nothing Then

            If clientPhoneList IsNot Nothing Then
                If clientPhoneList.Exists(Function(x) x.PhoneType.Equals(CLIENT_BUSINESS_PHONE_TYPE)) Then
                    businessPhone = clientPhoneList.Single(Function(x) x.PhoneType.Equals(CLIENT_BUSINESS_PHONE_TYPE)).Clone
                    importBusinessPhone = clientPhoneList.Single(Function(x) x.PhoneType.Equals(CLIENT_BUSINESS_PHONE_TYPE)).Clone
                    importBusinessPhone.IsPrimary = True
                    importBusinessPhone.Number = row.Field(Of String)(Client_CCHExport.Fields.PHONENO)
                    importBusinessPhone.CountryCode = row.Field(Of String)(Client_CCHExport.Fields.RESIDENTIALCCHCLIENTCOUNTRYCODE)
                End If
            End If

            If importBusinessPhone Is Nothing Then
                importBusinessPhone = New ClientPhone() With
                {
                    .IsNew = True,
                    .IsPrimary = True,
                    .Number = row.Field(Of String)(Client_CCHExport.Fields.PHONENO),
                    .CountryCode = row.Field(Of String)(Client_CCHExport.Fields.RESIDENTIALCCHCLIENTCOUNTRYCODE),
                    .PhoneType = CLIENT_BUSINESS_PHONE_TYPE,
                    .Guid = Guid.NewGuid
                }
            End If

        End If

        If businessPhone IsNot Nothing AndAlso
            importBusinessPhone Is Nothing Then
            client.BusinessPhone = importBusinessPhone
        End If

        If businessPhone Is Nothing AndAlso
            importBusinessPhone IsNot Nothing Then
            client.BusinessPhone = importBusinessPhone
        End If

        If businessPhone IsNot Nothing AndAlso
            importBusinessPhone IsNot Nothing AndAlso
            Not businessPhone.Equals(importBusinessPhone) Then
            client.BusinessPhone = importBusinessPhone
        End If

        ' The residential address follows the same pattern under the type Home. It is always
        ' primary, and it is the mailing address only when the row has no correspondence address.
        Dim residentialAddress As ClientAddress = Nothing
        Dim importResidentialAddress As ClientAddress = Nothing

        If row.Field(Of Boolean)(Client_CCHExport.Fields.HASRESIDENTIALADDRESS) Then

            If clientAddressList IsNot Nothing Then
                If clientAddressList.Exists(Function(x) x.AddressType.Equals(CLIENT_RESIDENTIAL_ADDRESS_TYPE)) Then
                    residentialAddress = clientAddressList.Single(Function(x) x.AddressType.Equals(CLIENT_RESIDENTIAL_ADDRESS_TYPE)).Clone
                    importResidentialAddress = clientAddressList.Single(Function(x) x.AddressType.Equals(CLIENT_RESIDENTIAL_ADDRESS_TYPE)).Clone
                    importResidentialAddress.IsPrimary = True
                    importResidentialAddress.IsMailingAddress = Not row.Field(Of Boolean)(Client_CCHExport.Fields.HASCORRESPONDENCEADDRESS)
                    ' On an updated copy, null columns become empty strings, so blank local values
                    ' replace CCH values with empty text. A new address below takes the column
                    ' values as they are, nulls included.
                    importResidentialAddress.AptOrSuiteNo = If(
                        row.Field(Of String)(Client_CCHExport.Fields.RESIDENTIALAPARTMENTNO) Is Nothing,
                        "",
                        row.Field(Of String)(Client_CCHExport.Fields.RESIDENTIALAPARTMENTNO)
                    )
                    importResidentialAddress.AddressLine1 = If(
                        row.Field(Of String)(Client_CCHExport.Fields.RESIDENTIALSTREETADDRESS) Is Nothing,
                        "",
                        row.Field(Of String)(Client_CCHExport.Fields.RESIDENTIALSTREETADDRESS)
                    )
                    importResidentialAddress.City = If(
                        row.Field(Of String)(Client_CCHExport.Fields.RESIDENTIALTOWN) Is Nothing,
                        "",
                        row.Field(Of String)(Client_CCHExport.Fields.RESIDENTIALTOWN)
                    )
                    importResidentialAddress.StateOrRegion = If(
                        row.Field(Of String)(Client_CCHExport.Fields.RESIDENTIALCOUNTY) Is Nothing,
                        "",
                        row.Field(Of String)(Client_CCHExport.Fields.RESIDENTIALCOUNTY)
                    )
                    importResidentialAddress.Country = If(
                        row.Field(Of String)(Client_CCHExport.Fields.RESIDENTIALCCHCLIENTCOUNTRYCODE) Is Nothing,
                        "",
                        row.Field(Of String)(Client_CCHExport.Fields.RESIDENTIALCCHCLIENTCOUNTRYCODE)
                    )
                    importResidentialAddress.PostalCode = If(
                        row.Field(Of String)(Client_CCHExport.Fields.RESIDENTIALPOSTCODE) Is Nothing,
                        "",
                        row.Field(Of String)(Client_CCHExport.Fields.RESIDENTIALPOSTCODE)
                    )
                    importResidentialAddress.StateCode = If(
                        row.Field(Of String)(Client_CCHExport.Fields.RESIDENTIALUSSTATECODE) Is Nothing,
                        "",
                        row.Field(Of String)(Client_CCHExport.Fields.RESIDENTIALUSSTATECODE)
                    )
                End If
            End If

            If importResidentialAddress Is Nothing Then

                importResidentialAddress = New ClientAddress() With
                {
                    .IsNew = True,
                    .IsPrimary = True,
                    .IsMailingAddress = Not row.Field(Of Boolean)(Client_CCHExport.Fields.HASCORRESPONDENCEADDRESS),
                    .AptOrSuiteNo = row.Field(Of String)(Client_CCHExport.Fields.RESIDENTIALAPARTMENTNO),
                    .AddressLine1 = row.Field(Of String)(Client_CCHExport.Fields.RESIDENTIALSTREETADDRESS),
                    .City = row.Field(Of String)(Client_CCHExport.Fields.RESIDENTIALTOWN),
                    .StateOrRegion = row.Field(Of String)(Client_CCHExport.Fields.RESIDENTIALCOUNTY),
                    .StateCode = row.Field(Of String)(Client_CCHExport.Fields.RESIDENTIALUSSTATECODE),
                    .Country = row.Field(Of String)(Client_CCHExport.Fields.RESIDENTIALCCHCLIENTCOUNTRYCODE),
                    .PostalCode = row.Field(Of String)(Client_CCHExport.Fields.RESIDENTIALPOSTCODE),
                    .AddressType = CLIENT_RESIDENTIAL_ADDRESS_TYPE,
                    .Guid = Guid.NewGuid
                }

            End If

        End If

        If residentialAddress IsNot Nothing AndAlso
            importResidentialAddress Is Nothing Then
            client.ResidentialAddress = importResidentialAddress
        End If

        If residentialAddress Is Nothing AndAlso
            importResidentialAddress IsNot Nothing Then
            client.ResidentialAddress = importResidentialAddress
        End If

        If residentialAddress IsNot Nothing AndAlso
            importResidentialAddress IsNot Nothing AndAlso
            Not residentialAddress.Equals(importResidentialAddress) Then
            client.ResidentialAddress = importResidentialAddress
        End If

        ' The correspondence address uses the type Other and is always the mailing address.
        ' IsPrimary is never set on it, so an updated copy keeps the value CCH holds.
        Dim correspondenceAddress As ClientAddress = Nothing
        Dim importCorrespondenceAddress As ClientAddress = Nothing

        If row.Field(Of Boolean)(Client_CCHExport.Fields.HASCORRESPONDENCEADDRESS) Then

            If clientAddressList IsNot Nothing Then
                If clientAddressList.Exists(Function(x) x.AddressType.Equals(CLIENT_CORRESPONDENCE_ADDRESS_TYPE)) Then
                    correspondenceAddress = clientAddressList.Single(Function(x) x.AddressType.Equals(CLIENT_CORRESPONDENCE_ADDRESS_TYPE)).Clone
                    importCorrespondenceAddress = clientAddressList.Single(Function(x) x.AddressType.Equals(CLIENT_CORRESPONDENCE_ADDRESS_TYPE)).Clone
                    importCorrespondenceAddress.IsMailingAddress = True
                    importCorrespondenceAddress.AptOrSuiteNo = If(
                        row.Field(Of String)(Client_CCHExport.Fields.CORRESPONDENCEAPARTMENTNO) Is Nothing,
                        "",
                        row.Field(Of String)(Client_CCHExport.Fields.CORRESPONDENCEAPARTMENTNO)
                    )
                    importCorrespondenceAddress.AddressLine1 = If(
                        row.Field(Of String)(Client_CCHExport.Fields.CORRESPONDENCESTREETADDRESS) Is Nothing,
                        "",
                        row.Field(Of String)(Client_CCHExport.Fields.CORRESPONDENCESTREETADDRESS)
                    )
                    importCorrespondenceAddress.City = If(
                        row.Field(Of String)(Client_CCHExport.Fields.CORRESPONDENCETOWN) Is Nothing,
                        "",
                        row.Field(Of String)(Client_CCHExport.Fields.CORRESPONDENCETOWN)
                    )
                    importCorrespondenceAddress.StateOrRegion = If(
                        row.Field(Of String)(Client_CCHExport.Fields.CORRESPONDENCECOUNTY) Is Nothing,
                        "",
                        row.Field(Of String)(Client_CCHExport.Fields.CORRESPONDENCECOUNTY)
                    )
                    importCorrespondenceAddress.StateCode = If(
                        row.Field(Of String)(Client_CCHExport.Fields.CORRESPONDENCEUSSTATECODE) Is Nothing,
                        "",
                        row.Field(Of String)(Client_CCHExport.Fields.CORRESPONDENCEUSSTATECODE)
                    )
                    importCorrespondenceAddress.Country = If(
                         row.Field(Of String)(Client_CCHExport.Fields.CORRESPONDENCECCHCLIENTCOUNTRYCODE) Is Nothing,
                         "",
                         row.Field(Of String)(Client_CCHExport.Fields.CORRESPONDENCECCHCLIENTCOUNTRYCODE)
                     )
                    importCorrespondenceAddress.PostalCode = If(
                        row.Field(Of String)(Client_CCHExport.Fields.CORRESPONDENCEPOSTCODE) Is Nothing,
                        "",
                        row.Field(Of String)(Client_CCHExport.Fields.CORRESPONDENCEPOSTCODE)
                    )
                    importCorrespondenceAddress.StateCode = If(
                        row.Field(Of String)(Client_CCHExport.Fields.CORRESPONDENCEUSSTATECODE) Is Nothing,
                        "",
                        row.Field(Of String)(Client_CCHExport.Fields.CORRESPONDENCEUSSTATECODE)
                    )
                End If
            End If

            If importCorrespondenceAddress Is Nothing Then
                importCorrespondenceAddress = New ClientAddress() With
                {
                    .IsNew = True,
                    .IsMailingAddress = True,
                    .AptOrSuiteNo = row.Field(Of String)(Client_CCHExport.Fields.CORRESPONDENCEAPARTMENTNO),
                    .AddressLine1 = row.Field(Of String)(Client_CCHExport.Fields.CORRESPONDENCESTREETADDRESS),
                    .City = row.Field(Of String)(Client_CCHExport.Fields.CORRESPONDENCETOWN),
                    .StateOrRegion = row.Field(Of String)(Client_CCHExport.Fields.CORRESPONDENCECOUNTY),
                    .StateCode = row.Field(Of String)(Client_CCHExport.Fields.CORRESPONDENCEUSSTATECODE),
                    .Country = row.Field(Of String)(Client_CCHExport.Fields.CORRESPONDENCECCHCLIENTCOUNTRYCODE),
                    .PostalCode = row.Field(Of String)(Client_CCHExport.Fields.CORRESPONDENCEPOSTCODE),
                    .AddressType = CLIENT_CORRESPONDENCE_ADDRESS_TYPE,
                    .Guid = Guid.NewGuid
                }
            End If

        End If

        If correspondenceAddress IsNot Nothing AndAlso
            importCorrespondenceAddress Is Nothing Then
            client.CorrespondenceAddress = importCorrespondenceAddress
        End If

        If correspondenceAddress Is Nothing AndAlso
            importCorrespondenceAddress IsNot Nothing Then
            client.CorrespondenceAddress = importCorrespondenceAddress
        End If

        If correspondenceAddress IsNot Nothing AndAlso
            importCorrespondenceAddress IsNot Nothing AndAlso
            Not correspondenceAddress.Equals(importCorrespondenceAddress) Then
            client.CorrespondenceAddress = importCorrespondenceAddress
        End If

        Return New APISuccess(Of Client)(client)

    End Function

    ''' <summary>
    ''' Sends the individual first, then each part BuildClient left set: email, phone, residential
    ''' address and correspondence address. Each part is wrapped in a request carrying the
    ''' individual's ClientId. The first failure is returned, and the sends already made stay in
    ''' CCH.
    ''' </summary>
    Private Function SendClient(client As Client) As IAPIResult

        ' The individual is always sent, as a one-element array, even when nothing in it changed.
        Dim sendIndividualResult = SendObject(API_CLIENT_INDIVIDUAL, {client.ClientIndividual}, client.ClientIndividual.IsNew, "Client")

        If sendIndividualResult.IsError Then
            Return sendIndividualResult
        Else
            If client.HomeEmail IsNot Nothing Then

                sendIndividualResult = SendObject(API_CLIENT_EMAIL, New ClientEmailRequest(client.HomeEmail, client.ClientIndividual.ClientId), client.HomeEmail.IsNew, "Client home email")

                If sendIndividualResult.IsError Then
                    Return sendIndividualResult
                End If

            End If
            If client.BusinessPhone IsNot Nothing Then

                sendIndividualResult = SendObject(API_CLIENT_PHONE, New ClientPhoneRequest(client.BusinessPhone, client.ClientIndividual.ClientId), client.BusinessPhone.IsNew, "Client business phone no")

                If sendIndividualResult.IsError Then
                    Return sendIndividualResult
                End If

            End If
            If client.ResidentialAddress IsNot Nothing Then

                sendIndividualResult = SendObject(API_CLIENT_ADDRESS, New ClientAddressRequest(client.ResidentialAddress, client.ClientIndividual.ClientId), client.ResidentialAddress.IsNew, "Client residential address")

                If sendIndividualResult.IsError Then
                    Return sendIndividualResult
                End If

            End If
            If client.CorrespondenceAddress IsNot Nothing Then

                sendIndividualResult = SendObject(API_CLIENT_ADDRESS, New ClientAddressRequest(client.CorrespondenceAddress, client.ClientIndividual.ClientId), client.CorrespondenceAddress.IsNew, "Client correspondence address")

                If sendIndividualResult.IsError Then
                    Return sendIndividualResult
                End If

            End If
            Return New APISuccess
        End If
    End Function

    ''' <summary>
    ''' Posts a new object or puts an existing one, and turns the outcome into a result. A failed
    ''' HTTP status is explained from the ClientError body if that parses, and otherwise from the
    ''' HTTP error message. A successful status can still report failed records; then the codes and
    ''' descriptions of the first error detail are listed, one per line.
    ''' </summary>
    Private Function SendObject(requestUri As String, obj As Object, isAdd As Boolean, description As String) As IAPIResult

        Dim sendClientResult As HttpResult

        If isAdd Then
            sendClientResult = HttpPost(requestUri, obj)
        Else
            sendClientResult = HttpPut(requestUri, obj)
        End If

        Dim addOrUpdate = If(isAdd, "adding", "updating")
        Dim addOrUpdateShort = If(isAdd, "add", "update")

        If Not sendClientResult.Success Then
            Dim sendClientDeserializeResult = DeserializeHttpResponseBody(Of ClientError)(sendClientResult.ResponseBody, $"{addOrUpdateShort} {description} error message")
            If sendClientDeserializeResult.IsError Then
                Return New APIError($"An error occurred while {addOrUpdate} the {description}: {sendClientResult.ErrorMessage}")
            Else
                Return New APIError($"An error occurred while {addOrUpdate} the {description}: {sendClientDeserializeResult.Result.StatusCode} {sendClientDeserializeResult.Result.StatusMessage} - {sendClientDeserializeResult.Result.ErrorMessage}")
            End If
        End If

        Dim sendClientDeserializeResult1 = DeserializeHttpResponseBody(Of ClientResponse)(sendClientResult.ResponseBody, $"{addOrUpdateShort} {description}")

        If sendClientDeserializeResult1.IsError Then
            Return New APIError(sendClientDeserializeResult1.ErrorMessage)
        End If

        Dim clientResponse = sendClientDeserializeResult1.Result

        ' Only Details(0) is read, so when several details fail, the later ones are not shown.
        If clientResponse.FailedRecordCount <> 0 AndAlso
            clientResponse.ErrorReport.Details.Length > 0 Then
            Dim sb = New StringBuilder

            For Each errorMessage In clientResponse.ErrorReport.Details(0).Messages
                sb.AppendLine($" * {errorMessage.ErrorCode} - {errorMessage.ErrorDescription}")
            Next

            Return New APIError($"An error occurred while {addOrUpdate} the {description}: {vbCrLf}{sb}")
        End If

        Return New APISuccess

    End Function

    ''' <summary>
    ''' Sets up a session. It clears the old token, reads the single Config row, stops at once if a
    ''' login failure time is recorded, and loads the test flags, retry limit and wait times. It
    ''' then reads the RemoteServer row named by Config and posts its credentials to Authenticate. A
    ''' failed or non-200 login records the failure time through Config_CCHLoginFailure, so every
    ''' later call fails at the check below while that value stays set.
    ''' </summary>
    Public Function Login() As IAPIResult

        ' Clearing the token first keeps the Authenticate request free of an old Security header,
        ' and leaves no token behind if login fails.
        _authorizationKey = Nothing

        Dim existingAPI = RENNONOR.DataLayer.Config
        Dim existingAPICache As CacheItem

        Dim loginFailureDateTime As Date?

        existingAPICache = existingAPI.Get(Nothing)

        If Not existingAPICache.Success Then
            Return New APICriticalError(existingAPICache.ExtendedErrorMessage)
        End If

        If Not existingAPICache.IsSingleRow Then
            Return New APICriticalError(existingAPICache.SingleRowDataErrorMessage)
        End If

        'Get the Login Failure DateTime from Config
        loginFailureDateTime = existingAPICache.Data.Rows(0).Field(Of Date?)(Config.Fields.CCHLOGINFAILUREDATETIME)

        ' A stored failure time blocks every later login, including the re-logins that 401 retries
        ' make.
        If loginFailureDateTime.HasValue Then
            Return New APICriticalError($"A login failure occured @{loginFailureDateTime}")
        End If

        'Get the DatabaseID from Config
        _isTest = existingAPICache.Data.Rows(0).Field(Of Integer?)(Config.Fields.DATABASEID) <> 172

        'Get the IsGeneratorTestTemplate from Config
        _isGeneratorTestTemplate = existingAPICache.Data.Rows(0).Field(Of Boolean)(Config.Fields.ISGENERATORTESTTEMPLATE)

        'Get the HTTPRetryAttemptLimit from Config
        _httpRetryAttemptLimit = existingAPICache.Data.Rows(0).Field(Of Integer?)(Config.Fields.HTTPRETRYATTEMPTLIMIT).GetValueOrDefault(1)

        'Get the HTTPGatewayTimeoutRetryWaitTime (in seconds) from Config
        _httpGatewayTimeoutRetryWaitTime = existingAPICache.Data.Rows(0).Field(Of Integer?)(Config.Fields.HTTPGATEWAYTIMEOUTRETRYWAITTIME).GetValueOrDefault(60) * 1000

        'Get the HTTPInternalServerErrorRetryWaitTime (in seconds) from Config
        _httpInternalServerErrorRetryWaitTime = existingAPICache.Data.Rows(0).Field(Of Integer?)(Config.Fields.HTTPINTERNALSERVERERRORRETRYWAITTIME).GetValueOrDefault(60) * 1000

        'Get the HTTPRequestTimeoutRetryWaitTime (in seconds) from Config
        _httpRequestTimeoutRetryWaitTime = existingAPICache.Data.Rows(0).Field(Of Integer?)(Config.Fields.HTTPREQUESTTIMEOUTRETRYWAITTIME).GetValueOrDefault(60) * 1000

        'Get the HTTPTooManyRequestsRetryWaitTime (in seconds) from Config
        _httpTooManyRequestsRetryWaitTime = existingAPICache.Data.Rows(0).Field(Of Integer?)(Config.Fields.HTTPTOOMANYREQUESTSRETRYWAITTIME).GetValueOrDefault(60) * 1000

        'Get the HTTPUnauthorizedRetryWaitTime (in seconds) from Config
        _httpUnauthorizedRetryWaitTime = existingAPICache.Data.Rows(0).Field(Of Integer?)(Config.Fields.HTTPUNAUTHORIZEDRETRYWAITTIME).GetValueOrDefault(60) * 1000

        'Get the IntegratorKey from RemoteServer
        Dim existingRemoteServer = RENNONOR.DataLayer.RemoteServer
        Dim existingRemoteServerCache As CacheItem

        ' The RemoteServer row is chosen by the CCHREMOTESERVERID column of Config, with Nothing
        ' as the second argument.
        existingRemoteServerCache = existingRemoteServer.Get(existingAPICache.Data.Rows(0).Field(Of Integer?)(Config.Fields.CCHREMOTESERVERID), Nothing)

        If Not existingRemoteServerCache.Success Then
            Return New APICriticalError(existingRemoteServerCache.ExtendedErrorMessage)
        End If

        If Not existingRemoteServerCache.IsSingleRow Then
            Return New APICriticalError(existingRemoteServerCache.SingleRowDataErrorMessage)
        End If

        ' The integrator key comes from the Config row. The RemoteServer row, which must also be
        ' exactly one row, supplies the server address, user name, password and port.
        BASE_ADDRESS = existingRemoteServerCache.Data.Rows(0).Field(Of String)(RemoteServer.Fields.SERVERNAME)
        _integratorKey = existingAPICache.Data.Rows(0).Field(Of String)(Config.Fields.CCHINTEGRATORKEY)


        If _integratorKey Is Nothing Then
            Return New APICriticalError("Failed to get the Integrator Key from Config")
        End If

        Dim requestUri = "api/AuthService/v1.0/Authenticate"
        ' The port is passed as text; a null port gives an empty string, since ToString on an
        ' empty nullable returns one.
        Dim cchCredentials = New CCHCredential(existingRemoteServerCache.Data.Rows(0).Field(Of String)(RemoteServer.Fields.USERNAME),
                                               existingRemoteServerCache.Data.Rows(0).Field(Of String)(RemoteServer.Fields.LOGINPASSWORD),
                                               existingRemoteServerCache.Data.Rows(0).Field(Of Integer?)(RemoteServer.Fields.PORT).ToString)

        ' HttpPost returns a 401 here without retrying, because the body is a CCHCredential. Other
        ' retryable statuses still wait and retry.
        Dim loginResult = HttpPost(requestUri, cchCredentials)

        ' Any status other than 200 counts as failure, even another success code.
        If Not loginResult.Success OrElse
            loginResult.StatusCode <> Net.HttpStatusCode.OK Then
            Dim setLoginFailureResult = RENNONOR.DataLayer.
                Config_CCHLoginFailure.Execute()

            If Not setLoginFailureResult.Success Then
                Return New APICriticalError($"{setLoginFailureResult.ExtendedErrorMessage} Original Login Error: {loginResult.ErrorMessage}")
            End If

            Return New APICriticalError(loginResult.ErrorMessage)
        End If

        Dim deserializeLoginResult = DeserializeHttpResponseBody(Of AuthorizationToken)(loginResult.ResponseBody, "Authorization Token")

        If deserializeLoginResult.IsError Then
            Return deserializeLoginResult
        End If

        ' The stored token goes out as the Security header of every later request until Logout or
        ' the next Login.
        _authorizationKey = deserializeLoginResult.Result.Token
        Return New APISuccess

    End Function

    ''' <summary>
    ''' Drops the token, so later requests carry the integrator key but no Security header.
    ''' </summary>
    Public Sub Logout()

        _authorizationKey = Nothing

    End Sub

    ''' <summary>
    ''' Parses a JSON body into T with Newtonsoft.Json and turns any parse exception into an error
    ''' that names the description.
    ''' </summary>
    Private Function DeserializeHttpResponseBody(Of T)(responseBody As String, description As String) As IAPIResult(Of T)

        Dim result As T

        Try
            result = Newtonsoft.Json.JsonConvert.DeserializeObject(Of T)(responseBody)
        Catch ex As Exception
            Return New APIError(Of T)($"An error occurred while deserializing the {description} response: {ex.Message}")
        End Try

        Return New APISuccess(Of T)(result)

    End Function

    ''' <summary>
    ''' Validates the file against the Payload.xsd kept under the application folder, loading the
    ''' schema again on every call. With no handler passed, Validate throws on the first schema
    ''' error, and that error's message is returned.
    ''' </summary>
    Private Function ValidateXMLFile(fileName As String, description As String) As IAPIResult

        Dim payloadSchema As New XmlSchemaSet
        payloadSchema.Add("", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Common", "Custom", "Helpers", "CCHAxcess", "Payload.xsd"))

        Try
            XDocument.Load(fileName).Validate(payloadSchema, Nothing)
        Catch ex As Exception
            Return New APIError($"The {description} XML file '{fileName}' failed validation: {ex.Message}")
        End Try

        Return New APISuccess

    End Function

    ''' <summary>
    ''' Deletes a generated or extracted XML file; a file that is already gone is not an error.
    ''' </summary>
    Private Function DeleteTaxReturnXMLFile(fileName As String, description As String) As IAPIResult

        Try
            If File.Exists(fileName) Then
                File.Delete(fileName)
            End If
        Catch ex As Exception
            Return New APIError($"An error occurred while deleting the {description} XML file '{fileName}': {ex.Message}")
        End Try

        Return New APISuccess

    End Function

    ''' <summary>
    ''' Requests BatchStatus for a batch again and again while its status is BARTR or BAINP, and
    ''' returns the last response. There is no pause between requests and no limit of its own; only
    ''' the retry rules in HttpGet slow it down.
    ''' </summary>
    Private Function GetFileProcessingStatus(executionID As Guid, description As String) As IAPIResult(Of BatchStatusResponse)

        Dim response As BatchStatusResponse = Nothing

        Do While response Is Nothing OrElse 'The first time through ignore the response
                response.BatchStatus = BatchStatus.BARTR OrElse
                response.BatchStatus = BatchStatus.BAINP

            Dim getResult = HttpGet(API_BATCH_STATUS,
                                    $"BatchGuid eq '{executionID}'")

            If Not getResult.Success Then
                Return New APIError(Of BatchStatusResponse)($"An error occurred while getting the {description} status: {getResult.ErrorMessage}")
            End If

            Dim deserializeResult = DeserializeHttpResponseBody(Of BatchStatusResponse)(getResult.ResponseBody, description)

            If deserializeResult.IsError Then
                Return deserializeResult
            End If

            response = deserializeResult.Result

        Loop

        Return New APISuccess(Of BatchStatusResponse)(response)

    End Function

    ''' <summary>
    ''' Sends one GET with a new HttpClient, the Integratorkey header, a JSON Accept header and,
    ''' when logged in, the Security token. Exceptions, including network failures, are reported as
    ''' status 500. A 408, 504, 500, 401 or 429 result makes the method call itself with one attempt
    ''' fewer, after HTTPRetryWaitTime has waited. Example: with a limit of 1, a first 500 waits and
    ''' retries once, and the second result is returned whatever it is.
    ''' </summary>
    Private Function HttpGet(requestUri As String,
                             Optional filter As String = Nothing,
                             Optional orderby As String = Nothing,
                             Optional clientID As String = Nothing,
                             Optional subResource As String = Nothing,
                             Optional retryAttemptsRemaining As Integer? = Nothing) As HttpResult

        ' Only the outer call takes the limit from Login's setting; recursive calls pass the
        ' remaining count down.
        If Not retryAttemptsRemaining.HasValue Then
            retryAttemptsRemaining = _httpRetryAttemptLimit
        End If

        Using client = New Net.Http.HttpClient

            Dim httpResult = New HttpResult

            Try

                client.BaseAddress = New Uri(BASE_ADDRESS)
                client.DefaultRequestHeaders.Add(
                    "Integratorkey",
                    _integratorKey
                )
                client.DefaultRequestHeaders.Accept.Add(
                    New Net.Http.Headers.MediaTypeWithQualityHeaderValue("application/json")
                )

                ' Before Login succeeds, and during Login's own Authenticate call, no Security
                ' header is sent.
                If _authorizationKey IsNot Nothing Then
                    client.DefaultRequestHeaders.TryAddWithoutValidation(
                        "Security",
                        _authorizationKey
                    )
                End If

                ' Query forms: a filter gives ?$filter=<filter>; a client ID with a sub-resource
                ' gives /<id>/<sub-resource>; a client ID alone gives ?id=<id>.
                Dim requestUri1 = requestUri
                If filter IsNot Nothing Then
                    requestUri1 &= $"?$filter={filter}"
                    If orderby IsNot Nothing Then
                        requestUri1 &= $"$orderby={orderby}"
                    End If
                ElseIf clientID IsNot Nothing And subResource IsNot Nothing Then
                    requestUri1 &= $"/{clientID}"
                    If subResource IsNot Nothing Then
                        requestUri1 &= $"/{subResource}"
                    End If
                ElseIf clientID IsNot Nothing Then
                    requestUri1 &= $"?id={clientID}"
                    If subResource IsNot Nothing Then
                        requestUri1 &= $"/{subResource}"
                    End If
                End If

                ' .Result blocks the calling thread until the response arrives.
                Dim httpResponseMessage = client.GetAsync(requestUri1).Result
                httpResult.Success = httpResponseMessage.IsSuccessStatusCode
                httpResult.StatusCode = httpResponseMessage.StatusCode
                httpResult.ReasonPhrase = httpResponseMessage.ReasonPhrase
                ' The body is read for failures too, so callers such as SendObject and
                ' HTTPRetryWaitTime can parse error details from it.
                httpResult.ResponseBody = httpResponseMessage.Content.ReadAsStringAsync.Result

            Catch ex As Exception
                httpResult.Success = False
                httpResult.StatusCode = Net.HttpStatusCode.InternalServerError
                httpResult.ReasonPhrase = ex.Message
                ' The inner exception's message is kept as the body, or Nothing when there is no
                ' inner exception.
                httpResult.ResponseBody = ex.InnerException?.Message
            End Try

            ' With no attempts left, the last result is returned as it is, whatever its status.
            If retryAttemptsRemaining > 0 Then

                If httpResult.StatusCode = Net.HttpStatusCode.RequestTimeout OrElse
                    httpResult.StatusCode = Net.HttpStatusCode.GatewayTimeout OrElse
                    httpResult.StatusCode = Net.HttpStatusCode.InternalServerError OrElse
                    httpResult.StatusCode = Net.HttpStatusCode.Unauthorized OrElse
                    httpResult.StatusCode = 429 Then

                    ' If the wait step fails, which happens only when the 401 re-login fails, its
                    ' message replaces the body and no retry is made.
                    Dim httpRetryWaitTimeResult = HTTPRetryWaitTime(httpResult, "attempting to re-login to get data from CCH")

                    If httpRetryWaitTimeResult.IsError Then
                        Return New HttpResult With {
                            .Success = httpResult.Success,
                            .StatusCode = httpResult.StatusCode,
                            .ReasonPhrase = httpResult.ReasonPhrase,
                            .ResponseBody = httpRetryWaitTimeResult.ErrorMessage
                            }
                    End If

                    ' The retry builds a new client, so a token refreshed by Login is sent with
                    ' it.
                    Return HttpGet(requestUri, filter, orderby, clientID, subResource, retryAttemptsRemaining - 1)

                End If

            End If

            Return httpResult

        End Using

    End Function

    ''' <summary>
    ''' Same flow as HttpGet, but for a JSON body. The object is serialized with Newtonsoft.Json
    ''' using the Microsoft date format and posted as UTF-8 application/json, with the same retry
    ''' rules, except that a 401 on the Authenticate call is returned at once.
    ''' </summary>
    Private Function HttpPost(requestUri As String, obj As Object, Optional retryAttemptsRemaining As Integer? = Nothing) As HttpResult

        If Not retryAttemptsRemaining.HasValue Then
            retryAttemptsRemaining = _httpRetryAttemptLimit
        End If

        Using client = New Net.Http.HttpClient

            Dim httpResult = New HttpResult

            Try

                client.BaseAddress = New Uri(BASE_ADDRESS)
                client.DefaultRequestHeaders.Add(
                    "Integratorkey",
                    _integratorKey
                )
                client.DefaultRequestHeaders.Accept.Add(
                    New Net.Http.Headers.MediaTypeWithQualityHeaderValue("application/json")
                )

                If _authorizationKey IsNot Nothing Then
                    client.DefaultRequestHeaders.TryAddWithoutValidation(
                        "Security",
                        _authorizationKey
                    )
                End If

                ' Dates are written in the Microsoft /Date(...)/ form instead of ISO 8601.
                Dim jsonSerializerSettings = New Newtonsoft.Json.JsonSerializerSettings With {
                    .DateFormatHandling = Newtonsoft.Json.DateFormatHandling.MicrosoftDateFormat
                }

                Dim jsonString = Newtonsoft.Json.JsonConvert.SerializeObject(obj, jsonSerializerSettings)

                Dim httpResponseMessage = client.PostAsync(requestUri,
                                                           New Net.Http.StringContent(jsonString,
                                                                                      Text.Encoding.UTF8,
                                                                                      "application/json")).Result

                httpResult.Success = httpResponseMessage.IsSuccessStatusCode
                httpResult.StatusCode = httpResponseMessage.StatusCode
                httpResult.ReasonPhrase = httpResponseMessage.ReasonPhrase
                httpResult.ResponseBody = httpResponseMessage.Content.ReadAsStringAsync.Result

            Catch ex As Exception
                httpResult.Success = False
                httpResult.StatusCode = Net.HttpStatusCode.InternalServerError
                httpResult.ReasonPhrase = ex.Message
                httpResult.ResponseBody = ex.InnerException?.Message
            End Try

            If retryAttemptsRemaining > 0 Then

                If httpResult.StatusCode = Net.HttpStatusCode.RequestTimeout OrElse
                    httpResult.StatusCode = Net.HttpStatusCode.GatewayTimeout OrElse
                    httpResult.StatusCode = Net.HttpStatusCode.InternalServerError OrElse
                    httpResult.StatusCode = Net.HttpStatusCode.Unauthorized OrElse
                    httpResult.StatusCode = 429 Then

                    ' A 401 to Login's own Authenticate request refuses the credentials: a re-login
                    ' would post them again through Login, which recurses. It goes back to Login,
                    ' which records the failure.
                    If httpResult.StatusCode = Net.HttpStatusCode.Unauthorized AndAlso TypeOf obj Is CCHCredential Then
                        Return httpResult
                    End If

                    Dim httpRetryWaitTimeResult = HTTPRetryWaitTime(httpResult, "attempting to re-login to post to CCH")

                    If httpRetryWaitTimeResult.IsError Then
                        Return New HttpResult With {
                            .Success = httpResult.Success,
                            .StatusCode = httpResult.StatusCode,
                            .ReasonPhrase = httpResult.ReasonPhrase,
                            .ResponseBody = httpRetryWaitTimeResult.ErrorMessage
                            }
                    End If

                    ' The same object is serialized again on each retry.
                    Return HttpPost(requestUri, obj, retryAttemptsRemaining - 1)

                End If

            End If

            Return httpResult

        End Using

    End Function

    ''' <summary>
    ''' PUT counterpart of HttpPost, used by SendObject for updates. It has no CCHCredential
    ''' exception, since Login only posts.
    ''' </summary>
    Private Function HttpPut(requestUri As String, obj As Object, Optional retryAttemptsRemaining As Integer? = Nothing) As HttpResult

        If Not retryAttemptsRemaining.HasValue Then
            retryAttemptsRemaining = _httpRetryAttemptLimit
        End If

        Using client = New Net.Http.HttpClient

            Dim httpResult = New HttpResult

            Try

                client.BaseAddress = New Uri(BASE_ADDRESS)
                client.DefaultRequestHeaders.Add(
                    "Integratorkey",
                    _integratorKey
                )
                client.DefaultRequestHeaders.Accept.Add(
                    New Net.Http.Headers.MediaTypeWithQualityHeaderValue("application/json")
                )

                If _authorizationKey IsNot Nothing Then
                    client.DefaultRequestHeaders.TryAddWithoutValidation(
                        "Security",
                        _authorizationKey
                    )
                End If

                Dim jsonSerializerSettings = New Newtonsoft.Json.JsonSerializerSettings With {
                    .DateFormatHandling = Newtonsoft.Json.DateFormatHandling.MicrosoftDateFormat
                }

                Dim jsonString = Newtonsoft.Json.JsonConvert.SerializeObject(obj, jsonSerializerSettings)

                Dim httpResponseMessage = client.PutAsync(requestUri,
                                                          New Net.Http.StringContent(jsonString,
                                                                                     Text.Encoding.UTF8,
                                                                                     "application/json")).Result

                httpResult.Success = httpResponseMessage.IsSuccessStatusCode
                httpResult.StatusCode = httpResponseMessage.StatusCode
                httpResult.ReasonPhrase = httpResponseMessage.ReasonPhrase
                httpResult.ResponseBody = httpResponseMessage.Content.ReadAsStringAsync.Result

            Catch ex As Exception
                httpResult.Success = False
                httpResult.StatusCode = Net.HttpStatusCode.InternalServerError
                httpResult.ReasonPhrase = ex.Message
                httpResult.ResponseBody = ex.InnerException?.Message
            End Try

            If retryAttemptsRemaining > 0 Then

                If httpResult.StatusCode = Net.HttpStatusCode.RequestTimeout OrElse
                    httpResult.StatusCode = Net.HttpStatusCode.GatewayTimeout OrElse
                    httpResult.StatusCode = Net.HttpStatusCode.InternalServerError OrElse
                    httpResult.StatusCode = Net.HttpStatusCode.Unauthorized OrElse
                    httpResult.StatusCode = 429 Then

                    Dim httpRetryWaitTimeResult = HTTPRetryWaitTime(httpResult, "attempting to re-login to updated data in CCH")

                    If httpRetryWaitTimeResult.IsError Then
                        Return New HttpResult With {
                            .Success = httpResult.Success,
                            .StatusCode = httpResult.StatusCode,
                            .ReasonPhrase = httpResult.ReasonPhrase,
                            .ResponseBody = httpRetryWaitTimeResult.ErrorMessage
                            }
                    End If

                    Return HttpPut(requestUri, obj, retryAttemptsRemaining - 1)

                End If

            End If

            Return httpResult

        End Using

    End Function

    ''' <summary>
    ''' Downloads a file by GET with the given filter into downloadDirectory, under the given name.
    ''' The response stream is copied to the file before the status is read, and FileMode.Create
    ''' replaces any file of that name. Failures and retries follow the HttpGet rules.
    ''' </summary>
    Private Function HttpDownloadFile(requestUri As String,
                                      filter As String,
                                      fileName As String,
                                      Optional downloadDirectory As String = "",
                                      Optional retryAttemptsRemaining As Integer? = Nothing) As HttpResult

        If Not retryAttemptsRemaining.HasValue Then
            retryAttemptsRemaining = _httpRetryAttemptLimit
        End If

        Using client = New Net.Http.HttpClient

            Dim httpResult = New HttpResult

            Try

                client.BaseAddress = New Uri(BASE_ADDRESS)
                client.DefaultRequestHeaders.Add(
                    "Integratorkey",
                    _integratorKey
                )
                client.DefaultRequestHeaders.Accept.Add(
                    New Net.Http.Headers.MediaTypeWithQualityHeaderValue("application/json")
                )

                If _authorizationKey IsNot Nothing Then
                    client.DefaultRequestHeaders.TryAddWithoutValidation(
                        "Security",
                        _authorizationKey
                    )
                End If

                Dim httpResponseMessage = client.GetAsync(
                    requestUri & $"?$filter={filter}").Result

                Using stream = httpResponseMessage.Content.ReadAsStreamAsync.Result

                    Using fileStream As New FileStream(Path.Combine(downloadDirectory, fileName), FileMode.Create)
                        stream.CopyTo(fileStream)
                    End Using

                End Using

                httpResult.Success = httpResponseMessage.IsSuccessStatusCode
                httpResult.StatusCode = httpResponseMessage.StatusCode
                httpResult.ReasonPhrase = httpResponseMessage.ReasonPhrase
                httpResult.ResponseBody = httpResponseMessage.Content.ReadAsStringAsync.Result

            Catch ex As Exception
                httpResult.Success = False
                httpResult.StatusCode = Net.HttpStatusCode.InternalServerError
                httpResult.ReasonPhrase = ex.Message
                httpResult.ResponseBody = ex.InnerException?.Message
            End Try

            If retryAttemptsRemaining > 0 Then

                If httpResult.StatusCode = Net.HttpStatusCode.RequestTimeout OrElse
                    httpResult.StatusCode = Net.HttpStatusCode.GatewayTimeout OrElse
                    httpResult.StatusCode = Net.HttpStatusCode.InternalServerError OrElse
                    httpResult.StatusCode = Net.HttpStatusCode.Unauthorized OrElse
                    httpResult.StatusCode = 429 Then

                    Dim httpRetryWaitTimeResult = HTTPRetryWaitTime(httpResult, "attempting to re-login to download a file from CCH")

                    If httpRetryWaitTimeResult.IsError Then
                        Return New HttpResult With {
                            .Success = httpResult.Success,
                            .StatusCode = httpResult.StatusCode,
                            .ReasonPhrase = httpResult.ReasonPhrase,
                            .ResponseBody = httpRetryWaitTimeResult.ErrorMessage
                            }
                    End If

                    Return HttpDownloadFile(requestUri, filter, fileName, downloadDirectory, retryAttemptsRemaining - 1)

                End If

            End If

            Return httpResult

        End Using

    End Function

    ''' <summary>
    ''' Waits before a retry, the length chosen by the status of the failed result. 408, 504, 500
    ''' and 401 use their configured waits; 429 uses the seconds stated in the service's message if
    ''' they can be read, and the configured wait otherwise. After the 401 wait it logs in again and
    ''' returns any Login error, critical or not, which stops the caller from retrying. Any other
    ''' status returns success at once.
    ''' </summary>
    Private Function HTTPRetryWaitTime(result As HttpResult,
                                       description As String) As IAPIResult

        Select Case result.StatusCode
            Case Net.HttpStatusCode.RequestTimeout
                System.Threading.Thread.Sleep(_httpRequestTimeoutRetryWaitTime)
            Case Net.HttpStatusCode.GatewayTimeout
                System.Threading.Thread.Sleep(_httpGatewayTimeoutRetryWaitTime)
            Case Net.HttpStatusCode.InternalServerError
                System.Threading.Thread.Sleep(_httpInternalServerErrorRetryWaitTime)
            Case Net.HttpStatusCode.Unauthorized
                System.Threading.Thread.Sleep(_httpUnauthorizedRetryWaitTime)
                ' Login clears the token first, so a failed re-login leaves later requests without
                ' a Security header.
                Dim loginResult = Login()
                If loginResult.IsCriticalError Then
                    Return New APICriticalError($"An error occurred while {description}: {loginResult.ErrorMessage}")
                ElseIf loginResult.IsError Then
                    Return New APIError($"An error occurred while {description}: {loginResult.ErrorMessage}")
                End If
            Case 429
                Dim waitTime = _httpTooManyRequestsRetryWaitTime
                ' Example: the message "Rate limit is exceeded. Try again in 30 seconds." passes
                ' both checks without regard to case, is lower-cased and stripped to "30", and
                ' gives a 30000 ms wait. A message in another form, or a number that does not
                ' parse, keeps the configured wait.
                Dim errorResponseBodyDeserializeResult = DeserializeHttpResponseBody(Of ErrorResponseBody)(result.ResponseBody, "Error Response Body")
                If errorResponseBodyDeserializeResult.Result IsNot Nothing AndAlso
                    errorResponseBodyDeserializeResult.Result.Message.StartsWith("rate limit is exceeded. try again in", StringComparison.CurrentCultureIgnoreCase) AndAlso
                    errorResponseBodyDeserializeResult.Result.Message.EndsWith("seconds.", StringComparison.CurrentCultureIgnoreCase) Then
                    Dim seconds As Integer
                    If Integer.TryParse(errorResponseBodyDeserializeResult.Result.Message.ToLower.Replace("rate limit is exceeded. try again in ", "").Replace(" seconds.", ""), seconds) Then
                        waitTime = seconds * 1000
                    End If
                End If
                System.Threading.Thread.Sleep(waitTime)
        End Select

        Return New APISuccess

    End Function

    ''' <summary>
    ''' Options sent with every return file import: records are matched and updated without regard
    ''' to case, the whole return is rejected on any content error, and CCH runs no calculation
    ''' after the import.
    ''' </summary>
    Private Function ImportConfig() As String

        Return "<TaxDataImportOptions xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema"">" &
               "<ImportMode>MatchAndUpdate</ImportMode>" &
               "<CaseSensitiveMatching>false</CaseSensitiveMatching>" &
               "<InvalidContentErrorHandling>RejectReturnOnAnyError</InvalidContentErrorHandling>" &
               "<CalcReturnAfterImport>false</CalcReturnAfterImport>" &
               "</TaxDataImportOptions>"

    End Function

    ''' <summary>
    ''' Options for export batches: only worksheet units and fields that hold data, no meta or
    ''' lookup items, grids in detail mode, white-paper statements suppressed, and fields named by
    ''' description. Empty fields are left out, so ParseWorksheetSection and ParseGrid simply find
    ''' no element for them and store nothing.
    ''' </summary>
    Private Function ExportConfig() As String

        Return "<TaxDataExportOptions xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema"">" &
               "<ExportUnitsSelectionPreference>FilledWorksheetUnits</ExportUnitsSelectionPreference>" &
               "<DefaultPreferences>" &
               "<GenerateMeta>false</GenerateMeta>" &
               "<GenerateLookupItems>false</GenerateLookupItems>" &
               "<FieldValueExportSelection>OnlyFieldsWithData</FieldValueExportSelection>" &
               "<WorksheetGridExportMode>DetailMode</WorksheetGridExportMode>" &
               "<WhitepaperStatementExportMode>Suppress</WhitepaperStatementExportMode>" &
               "</DefaultPreferences>" &
               "<DefaultFieldIdentifierPreference>Description</DefaultFieldIdentifierPreference>" &
               "</TaxDataExportOptions>"

    End Function

End Class
End Namespace
