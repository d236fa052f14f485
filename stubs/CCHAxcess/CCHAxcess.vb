' Stand-in for the CCH Axcess web API, an outside server that cannot be had here. It answers only the
' requests that TELRAREL.Common.Helpers.CCHAxcess.CCHAxcessHelper makes, written from that helper's
' requests and models: Authenticate; the firm's offices; client search, the individual and its
' address, email and phone lists, each added (POST) and updated (PUT); the returns list and their
' latest history; export batches (a zip of the held return's XML) and import batches (MatchAndUpdate:
' the file sent replaces the held return it matches), their status, item log, output files and the
' download. Every request but Authenticate needs the integrator key and the token Authenticate gave
' (HTTP 401 otherwise).
' It keeps what it is sent in its data folder: clients.json, and a return as returns/*.xml (a
' TaxReturn whose ReturnHeader gives the list's columns and the return ID
' "{TaxYear}{ReturnType}:{ClientID}:V{ReturnVersion}"). A return file put in returns/ by hand is a
' return rolled over into its tax year: its RCP (roll over) activity is recorded at the file's time.
'
'   mono CCHAxcess.exe [--url http://127.0.0.1:5082/] [--data DIR] [--key KEY] [--user NAME]
'                      [--password PASSWORD] [--offices "Main Office,Training"]
Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml.Linq
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Module Program

    Public Const DefaultUrl As String = "http://127.0.0.1:5082/"

    Public Sub Main(args As String())
        Dim url As String = If(Arg(args, "--url"), DefaultUrl)
        Dim firm As New Firm(If(Arg(args, "--data"), Path.Combine(Path.GetTempPath(), "telrarel-cch-axcess")),
                             If(Arg(args, "--key"), "telrarel-integrator"),
                             If(Arg(args, "--user"), "telrarel"),
                             If(Arg(args, "--password"), "telrarel"),
                             If(Arg(args, "--offices"), "Main Office,Training").Split(","c))
        Start(url, firm)
        Console.WriteLine($"CCH Axcess stand-in listening on {url}, data in {firm.DataFolder}")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    ''' <summary>
    ''' Starts answering on url; the listener runs on a background thread until it is stopped.
    ''' </summary>
    Public Function Start(url As String, firm As Firm) As HttpListener
        If Not url.EndsWith("/") Then url &= "/"
        Dim listener As New HttpListener()
        listener.Prefixes.Add(url)
        listener.Start()
        Dim listenLoop As New Threading.Thread(
            Sub()
                Do
                    Dim context As HttpListenerContext
                    Try
                        context = listener.GetContext()
                    Catch ex As Exception
                        ' The listener was closed.
                        Exit Do
                    End Try
                    Threading.ThreadPool.QueueUserWorkItem(Sub() firm.Answer(context))
                Loop
            End Sub) With {.IsBackground = True}
        listenLoop.Start()
        Return listener
    End Function

    Private Function Arg(args As String(), name As String) As String
        Dim i As Integer = Array.IndexOf(args, name)
        Return If(i >= 0 AndAlso i + 1 < args.Length, args(i + 1), Nothing)
    End Function

End Module

''' <summary>
''' The firm's account: its offices, clients, returns and batches. One request is answered at a time.
''' </summary>
Public Class Firm

    Public ReadOnly Property DataFolder As String
    Private ReadOnly _integratorKey, _userName, _password As String
    Private ReadOnly _offices As New JArray()
    Private ReadOnly _tokens As New HashSet(Of String)
    Private ReadOnly _clients As JObject
    Private ReadOnly _batches As New Dictionary(Of Guid, Batch)
    Private _nextInternalId As Long

    Public Sub New(dataFolder As String, integratorKey As String, userName As String, password As String, officeNames As String())
        Me.DataFolder = dataFolder
        _integratorKey = integratorKey
        _userName = userName
        _password = password
        Directory.CreateDirectory(Path.Combine(dataFolder, "returns"))
        For Each name In officeNames
            _offices.Add(New JObject(New JProperty("Guid", NameGuid(name).ToString()), New JProperty("Name", name.Trim()),
                                     New JProperty("IsPrimary", _offices.Count = 0), New JProperty("Status", "Active")))
        Next
        _clients = If(File.Exists(ClientsFile), JObject.Parse(File.ReadAllText(ClientsFile)), New JObject())
        _nextInternalId = 1 + _clients.Properties().Count * 10
    End Sub

    Private ReadOnly Property ClientsFile As String
        Get
            Return Path.Combine(DataFolder, "clients.json")
        End Get
    End Property

    Public Sub Answer(context As HttpListenerContext)
        Dim status As Integer = 200
        Dim reply As Object
        Try
            Dim request = context.Request
            Dim body As JToken = Nothing
            Using reader As New StreamReader(request.InputStream, Encoding.UTF8)
                Dim text As String = reader.ReadToEnd()
                If Not String.IsNullOrWhiteSpace(text) Then body = JToken.Parse(text)
            End Using
            Dim route As String = request.Url.AbsolutePath.Trim("/"c).ToLowerInvariant()
            Dim filter As Dictionary(Of String, String) = Filters(request.QueryString("$filter"))
            SyncLock Me
                If route = "api/authservice/v1.0/authenticate" Then
                    reply = Authenticate(body)
                Else
                    If request.Headers("Integratorkey") <> _integratorKey OrElse Not _tokens.Contains(If(request.Headers("Security"), "")) Then
                        Throw New Refusal("The integrator key or the security token is not valid", 401)
                    End If
                    reply = Dispatch(request.HttpMethod, route, request.QueryString, filter, body)
                End If
            End SyncLock
        Catch ex As Refusal
            status = ex.Status
            reply = New JObject(New JProperty("Message", ex.Message))
        Catch ex As Exception
            Console.Error.WriteLine(ex)
            status = 500
            reply = New JObject(New JProperty("Message", ex.Message))
        End Try
        Try
            Dim bytes As Byte() = If(TypeOf reply Is Byte(), DirectCast(reply, Byte()), Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(reply)))
            context.Response.StatusCode = status
            context.Response.ContentType = If(TypeOf reply Is Byte(), "application/octet-stream", "application/json")
            context.Response.ContentLength64 = bytes.Length
            context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            context.Response.OutputStream.Close()
        Catch ex As Exception
            Console.Error.WriteLine(ex)
        End Try
    End Sub

    Private Function Dispatch(method As String, route As String, query As Specialized.NameValueCollection, filter As Dictionary(Of String, String), body As JToken) As Object
        Const Clients As String = "api/clientservice/v1.0/client"
        Const Returns As String = "taxservices/oiptax/api/v1/"
        Select Case True
            Case method = "GET" AndAlso route = "api/firmservice/v1.0/firm/officesforclient" : Return _offices
            Case method = "POST" AndAlso route = Clients AndAlso query("action") = "Search" : Return Search(body)
            Case method = "GET" AndAlso route = Clients : Return KnownClient(query("id"))("Individual")
            Case method = "GET" AndAlso route.StartsWith(Clients & "/") AndAlso route.EndsWith("list")
                Dim parts = route.Substring(Clients.Length + 1).Split("/"c)
                Return KnownClient(Uri.UnescapeDataString(parts(0)))(If(parts(1) = "addresslist", "AddressList", If(parts(1) = "emaillist", "EmailList", "PhoneList")))
            Case route = Clients & "/individual" AndAlso (method = "POST" OrElse method = "PUT") : Return SaveIndividuals(DirectCast(body, JArray), method = "POST")
            Case route = Clients & "/address" AndAlso (method = "POST" OrElse method = "PUT") : Return SaveListItems(body, "ClientAddress", "AddressList", method = "POST")
            Case route = Clients & "/email" AndAlso (method = "POST" OrElse method = "PUT") : Return SaveListItems(body, "ClientEmail", "EmailList", method = "POST")
            Case route = Clients & "/phone" AndAlso (method = "POST" OrElse method = "PUT") : Return SaveListItems(body, "ClientPhone", "PhoneList", method = "POST")
            Case method = "GET" AndAlso route = Returns & "returns" : Return ReturnList(filter)
            Case method = "POST" AndAlso route = Returns & "returnlatesthistory" : Return LatestHistory(body)
            Case method = "POST" AndAlso route = Returns & "returnsexportbatch" : Return ExportBatch(body)
            Case method = "POST" AndAlso route = Returns & "returnsimportbatch" : Return ImportBatch(body)
            Case method = "GET" AndAlso route = Returns & "batchstatus" : Return KnownBatch(filter).Status()
            Case method = "GET" AndAlso route = Returns & "batchitemlog"
                Dim logItem = _batches.Values.SelectMany(Function(b) b.Items).FirstOrDefault(Function(i) i.ItemGuid.ToString() = FilterValue(filter, "BatchItemGuid"))
                If logItem Is Nothing Then Throw New Refusal("No such batch item", 404)
                Return logItem.Log
            Case method = "GET" AndAlso route = Returns & "batchoutputfiles"
                Return New JArray(KnownBatch(filter).Items.Where(Function(i) i.FileBytes IsNot Nothing).Select(
                                  Function(i) New JObject(New JProperty("BatchItemGuid", i.ItemGuid), New JProperty("FileName", i.FileName))))
            Case method = "GET" AndAlso route = Returns & "batchoutputdownloadfile"
                Dim item = KnownBatch(filter).Items.FirstOrDefault(Function(i) i.ItemGuid.ToString() = FilterValue(filter, "BatchItemGuid") AndAlso i.FileName = FilterValue(filter, "FileName"))
                If item?.FileBytes Is Nothing Then Throw New Refusal("No such output file", 404)
                Return item.FileBytes
        End Select
        Throw New Refusal($"{method} {route} is not a request this stand-in answers", 404)
    End Function

#Region " Authentication "

    Private Function Authenticate(credential As JToken) As JObject
        If credential Is Nothing OrElse credential.Value(Of String)("UserName") <> _userName OrElse credential.Value(Of String)("Password") <> _password Then
            Throw New Refusal("The user name or password is incorrect", 401)
        End If
        Dim token As String = Guid.NewGuid().ToString("N")
        _tokens.Add(token)
        Return New JObject(New JProperty("Token", token))
    End Function

#End Region

#Region " Clients "

    ''' <summary>
    ''' Filters on ClientID (1514) or ClientSortName (1515), Equals (0) or Like (3), joined by And (0)
    ''' or Or (1) in order; a page of the matches and their count.
    ''' </summary>
    Private Function Search(request As JToken) As JObject
        Dim matches = _clients.Properties().Select(Function(p) DirectCast(p.Value, JObject)).Where(
            Function(client)
                Dim result As Boolean = True
                For Each f As JToken In If(request("Filters"), New JArray())
                    Dim field As String = client("Individual").Value(Of String)(If(f.Value(Of Integer)("Field") = 1514, "ClientId", If(f.Value(Of Integer)("Field") = 1515, "ClientSortName", Nothing)))
                    Dim value As String = f.Value(Of String)("Value")
                    Dim isMatch As Boolean = If(f.Value(Of Integer)("Operator") = 3,
                                                If(field, "").IndexOf(value, StringComparison.OrdinalIgnoreCase) >= 0,
                                                String.Equals(field, value, StringComparison.OrdinalIgnoreCase))
                    result = If(f.Value(Of Integer)("AndOr") = 1, result OrElse isMatch, result AndAlso isMatch)
                Next
                Return result
            End Function).ToList()
        Dim pageSize As Integer = Math.Max(request.Value(Of Integer)("PageSize"), 1)
        Dim page = matches.Skip((Math.Max(request.Value(Of Integer)("PageIndex"), 1) - 1) * pageSize).Take(pageSize)
        Return New JObject(
            New JProperty("ClientList", New JArray(page.Select(
                Function(c)
                    Dim individual As JToken = c("Individual")
                    Return New JObject(New JProperty("ClientId", individual("ClientId")), New JProperty("ClientSubordinateID", individual("ClientSubordinateID")),
                                       New JProperty("ClientName", individual("ClientName")), New JProperty("ClientTypeCode", individual("ClientTypeCode")),
                                       New JProperty("ClientStatusCode", individual("ClientStatusCode")), New JProperty("ClientClassCd", individual("ClientClassCd")),
                                       New JProperty("OfficeName", individual("OfficeName")), New JProperty("ClientGuid", individual("Guid")),
                                       New JProperty("ClientSortName", individual("ClientSortName")))
                End Function))),
            New JProperty("TotalRecordCount", If(request.Value(Of Boolean)("RecordCountRequired"), matches.Count, 0)))
    End Function

    Private Function KnownClient(clientId As String) As JObject
        Dim client = _clients.Properties().FirstOrDefault(Function(p) String.Equals(p.Name, clientId, StringComparison.OrdinalIgnoreCase))
        If client Is Nothing Then Throw New Refusal($"Client ID '{clientId}' was not found", 404)
        Return DirectCast(client.Value, JObject)
    End Function

    ''' <summary>
    ''' Adds new individuals (an ID not held yet) or replaces held ones; the office must be one of the
    ''' firm's. Each one that cannot be saved is a failed record.
    ''' </summary>
    Private Function SaveIndividuals(individuals As JArray, isAdd As Boolean) As JObject
        Dim failures As New JArray()
        For Each individual As JObject In individuals
            Dim clientId As String = individual.Value(Of String)("ClientId")
            Dim held = _clients.Properties().FirstOrDefault(Function(p) String.Equals(p.Name, clientId, StringComparison.OrdinalIgnoreCase))
            Dim office = _offices.FirstOrDefault(Function(o) o.Value(Of String)("Guid") = individual.Value(Of String)("OfficeGuid"))
            If String.IsNullOrWhiteSpace(clientId) Then
                failures.Add(Failure(clientId, "ClientIdRequired", "A Client ID is required"))
            ElseIf isAdd AndAlso held IsNot Nothing Then
                failures.Add(Failure(clientId, "ClientExists", $"Client ID '{clientId}' already exists"))
            ElseIf Not isAdd AndAlso held Is Nothing Then
                failures.Add(Failure(clientId, "ClientNotFound", $"Client ID '{clientId}' was not found"))
            ElseIf office Is Nothing Then
                failures.Add(Failure(clientId, "OfficeNotFound", "The office is not one of the firm's"))
            Else
                individual("IsNew") = False
                individual("OfficeName") = office("Name")
                individual("ClientName") = $"{individual.Value(Of String)("LastName")}, {individual.Value(Of String)("FirstName")}"
                individual("LastUpdatedDateTime") = Date.Now
                If isAdd Then
                    individual("InternalId") = NextInternalId()
                    individual("CreatedDateTime") = Date.Now
                    _clients(clientId) = New JObject(New JProperty("Individual", individual), New JProperty("AddressList", New JArray()),
                                                     New JProperty("EmailList", New JArray()), New JProperty("PhoneList", New JArray()))
                Else
                    individual("InternalId") = held.Value("Individual")("InternalId")
                    individual("CreatedDateTime") = held.Value("Individual")("CreatedDateTime")
                    held.Value("Individual") = individual
                End If
            End If
        Next
        Return Saved(individuals.Count, failures)
    End Function

    ''' <summary>
    ''' Adds (a new Guid) or updates (the held entry with that Guid) the client's addresses, emails or
    ''' phones; a primary entry makes the others not primary.
    ''' </summary>
    Private Function SaveListItems(request As JToken, itemsName As String, listName As String, isAdd As Boolean) As JObject
        Dim clientId As String = request.Value(Of String)("ClientId")
        Dim items As JArray = If(TryCast(request(itemsName), JArray), New JArray())
        Dim client = _clients.Properties().FirstOrDefault(Function(p) String.Equals(p.Name, clientId, StringComparison.OrdinalIgnoreCase))
        If client Is Nothing Then Return Saved(items.Count, New JArray(Failure(clientId, "ClientNotFound", $"Client ID '{clientId}' was not found")))
        Dim list As JArray = DirectCast(client.Value(listName), JArray)
        Dim failures As New JArray()
        For Each item As JObject In items
            Dim held = list.FirstOrDefault(Function(h) h.Value(Of String)("Guid") = item.Value(Of String)("Guid"))
            If isAdd AndAlso held IsNot Nothing Then
                failures.Add(Failure(clientId, "EntryExists", $"The {listName} entry {item("Guid")} already exists"))
                Continue For
            ElseIf Not isAdd AndAlso held Is Nothing Then
                failures.Add(Failure(clientId, "EntryNotFound", $"The {listName} entry {item("Guid")} was not found"))
                Continue For
            End If
            If item.Value(Of Boolean)("IsPrimary") Then
                For Each other In list
                    other("IsPrimary") = False
                Next
            End If
            item("IsNew") = False
            item("LastUpdatedDateTime") = Date.Now
            If isAdd Then
                item("InternalId") = NextInternalId()
                item("CreatedDateTime") = Date.Now
                list.Add(item)
            Else
                item("InternalId") = held("InternalId")
                item("CreatedDateTime") = held("CreatedDateTime")
                held.Replace(item)
            End If
        Next
        Return Saved(items.Count, failures)
    End Function

    Private Function NextInternalId() As Long
        _nextInternalId += 1
        Return _nextInternalId
    End Function

    Private Shared Function Failure(clientId As String, code As String, description As String) As JObject
        Return New JObject(New JProperty("ClientID", clientId),
                           New JProperty("Messages", New JArray(New JObject(New JProperty("ErrorCode", code), New JProperty("ErrorDescription", description)))))
    End Function

    ''' <summary>
    ''' Writes the clients to the data folder and answers how many records were saved and failed.
    ''' </summary>
    Private Function Saved(count As Integer, failures As JArray) As JObject
        File.WriteAllText(ClientsFile, _clients.ToString())
        Return New JObject(New JProperty("SucceededRecordCount", count - failures.Count), New JProperty("FailedRecordCount", failures.Count),
                           New JProperty("Message", $"{count - failures.Count} record(s) saved, {failures.Count} failed"),
                           New JProperty("ErrorReport", New JObject(New JProperty("Details", failures))))
    End Function

#End Region

#Region " Returns "

    Private Class HeldReturn
        Public FileName As String
        Public Header As XElement
        Public ReadOnly Property ReturnId As String
            Get
                Return ReturnIdOf(Header)
            End Get
        End Property
        Public Function Field(name As String) As String
            Return Header.Attribute(name)?.Value
        End Function
    End Class

    Private Shared Function ReturnIdOf(header As XElement) As String
        Return $"{header.Attribute("TaxYear")?.Value}{header.Attribute("ReturnType")?.Value}:{header.Attribute("ClientID")?.Value}:V{header.Attribute("ReturnVersion")?.Value}"
    End Function

    Private Function HeldReturns() As List(Of HeldReturn)
        Dim held As New List(Of HeldReturn)
        For Each fileName In Directory.GetFiles(Path.Combine(DataFolder, "returns"), "*.xml")
            Dim header = XDocument.Load(fileName).Descendants("ReturnHeader").FirstOrDefault()
            If header IsNot Nothing Then held.Add(New HeldReturn With {.FileName = fileName, .Header = header})
        Next
        Return held
    End Function

    Private Function FindReturn(returnId As String) As HeldReturn
        Return HeldReturns().FirstOrDefault(Function(r) String.Equals(r.ReturnId, returnId, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' The held returns matching TaxYear, ClientID, ReturnVersion and OfficeName where given, a page
    ''' (PageIndex from 1, PageSize) at a time, with the count of all matches.
    ''' </summary>
    Private Function ReturnList(filter As Dictionary(Of String, String)) As JObject
        Dim columns As New Dictionary(Of String, String) From {{"TaxYear", "TaxYear"}, {"ClientID", "ClientID"}, {"ReturnVersion", "ReturnVersion"}, {"OfficeName", "OfficeName"}}
        For Each name In filter.Keys
            If Not columns.ContainsKey(name) AndAlso name <> "PageIndex" AndAlso name <> "PageSize" Then Throw New Refusal($"Returns cannot be filtered on {name}", 400)
        Next
        Dim matches = HeldReturns().Where(Function(r) filter.Where(Function(f) columns.ContainsKey(f.Key)).All(
                                              Function(f) String.Equals(r.Field(f.Key), f.Value, StringComparison.OrdinalIgnoreCase))).OrderBy(Function(r) r.ReturnId).ToList()
        Dim pageSize As Integer = If(filter.ContainsKey("PageSize"), CInt(filter("PageSize")), Math.Max(matches.Count, 1))
        Dim pageIndex As Integer = If(filter.ContainsKey("PageIndex"), CInt(filter("PageIndex")), 1)
        Return New JObject(
            New JProperty("Returns", New JArray(matches.Skip((pageIndex - 1) * pageSize).Take(pageSize).Select(
                Function(r) New JObject(New JProperty("OfficeName", r.Field("OfficeName")), New JProperty("BusinessUnitName", r.Field("BusinessUnitName")),
                                        New JProperty("TaxYear", r.Field("TaxYear")), New JProperty("ReturnID", r.ReturnId),
                                        New JProperty("ReturnGroupName", r.Field("ReturnGroupName")), New JProperty("ReturnType", r.Field("ReturnType")),
                                        New JProperty("ClientName", If(_clients(r.Field("ClientID"))?("Individual")?("ClientName"), "")),
                                        New JProperty("ReturnConfigurationSetName", r.Field("ConfigurationSet")))))),
            New JProperty("TotalCount", matches.Count))
    End Function

    ''' <summary>
    ''' For each return asked for, whether it is held and when its latest activity of those asked for
    ''' was recorded: a held return's RCP (roll over) is the time its file was put in the folder.
    ''' </summary>
    Private Function LatestHistory(request As JToken) As JArray
        Dim activities = request("Activities").Values(Of String)().ToList()
        Return New JArray(request("ReturnId").Values(Of String)().Select(
            Function(returnId)
                Dim held = FindReturn(returnId)
                Dim isRolledOver As Boolean = held IsNot Nothing AndAlso activities.Contains("RCP")
                Return New JObject(New JProperty("ReturnId", returnId), New JProperty("ReturnFound", held IsNot Nothing),
                                   New JProperty("Activity", If(isRolledOver, "Roll over", Nothing)), New JProperty("ActivityCode", If(isRolledOver, "RCP", Nothing)),
                                   New JProperty("LastRecordedDateTime", If(isRolledOver, CType(File.GetCreationTime(held.FileName), Date?), Nothing)))
            End Function))
    End Function

    ''' <summary>
    ''' One item per return: a zip holding the return's XML, or a failed file result when the return
    ''' is not held.
    ''' </summary>
    Private Function ExportBatch(request As JToken) As JObject
        Dim batch As New Batch
        Dim fileResults As New JArray()
        For Each returnId In request("ReturnId").Values(Of String)()
            Dim held = FindReturn(returnId)
            If held Is Nothing Then
                fileResults.Add(FileResult(fileResults.Count, $"Return ID '{returnId}' was not found"))
                Continue For
            End If
            Dim item As New BatchItem With {.ReturnInfo = held, .FileName = held.ReturnId.Replace(":"c, "_"c) & ".zip",
                                            .Log = $"Export started{vbCrLf}Export ended"}
            Using zipStream As New MemoryStream()
                Using zip As New ZipArchive(zipStream, ZipArchiveMode.Create)
                    Using entry = zip.CreateEntry(held.ReturnId.Replace(":"c, "_"c) & ".xml").Open(), source = File.OpenRead(held.FileName)
                        source.CopyTo(entry)
                    End Using
                End Using
                item.FileBytes = zipStream.ToArray()
            End Using
            batch.Items.Add(item)
            fileResults.Add(FileResult(fileResults.Count, Nothing, item.ItemGuid))
        Next
        _batches(batch.Guid) = batch
        Return New JObject(New JProperty("ExecutionID", batch.Guid), New JProperty("FileResults", fileResults))
    End Function

    ''' <summary>
    ''' MatchAndUpdate: each file sent (Base64 XML with a ReturnHeader) replaces the held return with
    ''' the same return ID; a file matching no held return is rejected in the item's log.
    ''' </summary>
    Private Function ImportBatch(request As JToken) As JObject
        If Not If(request.Value(Of String)("ConfigurationXml"), "").Contains("<ImportMode>MatchAndUpdate</ImportMode>") Then
            Throw New Refusal("Only the MatchAndUpdate import mode is answered", 400)
        End If
        Dim batch As New Batch
        Dim fileResults As New JArray()
        For Each fileData In request("FileDataList").Values(Of String)()
            Dim document As XDocument
            Try
                document = XDocument.Parse(Encoding.UTF8.GetString(Convert.FromBase64String(fileData)).TrimStart(ChrW(&HFEFF)))
            Catch ex As Exception
                fileResults.Add(FileResult(fileResults.Count, $"The file could not be read: {ex.Message}"))
                Continue For
            End Try
            Dim header = document.Descendants("ReturnHeader").FirstOrDefault()
            If header Is Nothing Then
                fileResults.Add(FileResult(fileResults.Count, "The file has no ReturnHeader"))
                Continue For
            End If
            Dim held = FindReturn(ReturnIdOf(header))
            Dim item As New BatchItem With {.ReturnInfo = If(held, New HeldReturn With {.Header = header})}
            If held Is Nothing Then
                item.Log = $"Import started{vbCrLf}1. Error: No return matches {ReturnIdOf(header)}{vbCrLf}Import failed at {Date.Now}"
                item.IsError = True
            Else
                document.Save(held.FileName)
                item.Log = $"Import started{vbCrLf}Import ended"
            End If
            batch.Items.Add(item)
            fileResults.Add(FileResult(fileResults.Count, Nothing, item.ItemGuid))
        Next
        _batches(batch.Guid) = batch
        Return New JObject(New JProperty("ExecutionID", batch.Guid), New JProperty("FileResults", fileResults))
    End Function

    Private Shared Function FileResult(index As Integer, errorMessage As String, Optional itemGuid As Guid? = Nothing) As JObject
        Return New JObject(New JProperty("FileGroupID", index), New JProperty("IsError", errorMessage IsNot Nothing),
                           New JProperty("Messages", If(errorMessage Is Nothing, New JArray(), New JArray(errorMessage))),
                           New JProperty("SubItemExecutionIDs", If(itemGuid.HasValue, New JArray(itemGuid.Value.ToString()), New JArray())))
    End Function

    Private Function KnownBatch(filter As Dictionary(Of String, String)) As Batch
        Dim batch As Batch = Nothing
        Dim batchGuid As Guid
        If Not Guid.TryParse(FilterValue(filter, "BatchGuid"), batchGuid) OrElse Not _batches.TryGetValue(batchGuid, batch) Then
            Throw New Refusal("No such batch", 404)
        End If
        Return batch
    End Function

    ''' <summary>
    ''' A batch is worked through when it is sent: it is finished (BAFIN) unless an item failed (BAEXC).
    ''' </summary>
    Private Class Batch
        Public ReadOnly Guid As Guid = Guid.NewGuid()
        Public ReadOnly Items As New List(Of BatchItem)
        Public Function Status() As JObject
            ' This stub only ever reports a finished batch, BAFIN or BAEXC, because the whole
            ' batch is done inside the request that sent it. The CCH Axcess service instead works
            ' through a batch after answering, so a caller polling batchstatus can also see it
            ' still running.
            Dim isError As Boolean = Items.Count = 0 OrElse Items.Any(Function(i) i.IsError)
            Return New JObject(New JProperty("BatchStatus", If(isError, "BAEXC", "BAFIN")), New JProperty("BatchStatusDescription", If(isError, "Finished with errors", "Finished")),
                               New JProperty("Items", New JArray(Items.Select(
                                   Function(i) New JObject(New JProperty("ItemGuid", i.ItemGuid), New JProperty("ItemStatusCode", If(i.IsError, "BIEXC", "BIFIN")),
                                                           New JProperty("ReturnInfo", New JObject(New JProperty("ReturnId", i.ReturnInfo.ReturnId),
                                                                                                   New JProperty("ClientId", i.ReturnInfo.Field("ClientID")),
                                                                                                   New JProperty("OfficeName", i.ReturnInfo.Field("OfficeName")))))))))
        End Function
    End Class

    Private Class BatchItem
        Public ReadOnly ItemGuid As Guid = Guid.NewGuid()
        Public ReturnInfo As HeldReturn
        Public Log As String
        Public IsError As Boolean
        Public FileName As String
        Public FileBytes As Byte()
    End Class

#End Region

    ''' <summary>
    ''' "TaxYear eq '2024' and OfficeName eq 'Training'" as names and values.
    ''' </summary>
    Private Shared Function Filters(filter As String) As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each m As Match In Regex.Matches(If(filter, ""), "(\w+) eq '([^']*)'")
            result(m.Groups(1).Value) = m.Groups(2).Value
        Next
        Return result
    End Function

    Private Shared Function FilterValue(filter As Dictionary(Of String, String), name As String) As String
        Dim value As String = Nothing
        filter.TryGetValue(name, value)
        Return value
    End Function

    ''' <summary>
    ''' The same Guid for an office name every time the stand-in starts.
    ''' </summary>
    Private Shared Function NameGuid(name As String) As Guid
        Using md5 = System.Security.Cryptography.MD5.Create()
            Return New Guid(md5.ComputeHash(Encoding.UTF8.GetBytes(name.Trim())))
        End Using
    End Function

End Class

''' <summary>
''' A request the stand-in turns down; its message goes back as Message.
''' </summary>
Public Class Refusal
    Inherits Exception
    Public ReadOnly Property Status As Integer
    Public Sub New(message As String, Optional status As Integer = 400)
        MyBase.New(message)
        Me.Status = status
    End Sub
End Class
