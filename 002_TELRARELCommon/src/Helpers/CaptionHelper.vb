' Loads all tax-return-type captions into memory once and serves them by screen control or view
' cell, filling in brace-delimited keywords on request. Initialise must run first. It reads the
' default tax return type from the config row and splits the caption rows into two shared lists.
' It also flags captions containing any known keyword and turns "//" into line breaks. The two Get
' methods fall back to the default type, find the matching caption, and pass it to ParseKeywords
' only when it is flagged. ParseKeywords substitutes fixed text, caller arguments, the client's
' company name or tax-year threshold values for each token.
Namespace Helpers

    Partial Public Class CaptionHelper

        ''' <summary>
        ''' Initialise a new instance of the CaptionHelper class.
        ''' </summary>
        Public Shared Sub Initialise()
            ' A missing config row leaves the default tax return type as Nothing, which the
            ' lookups then use for calls that pass no type.
            Dim configRow As DataRow = GeneralHelpers.SafeRows(RENNONOR.DataLayer.Config.Get(Nothing).Data, 0)
            Dim config As DAL.Framework.CacheItem
            _defaultTaxReturnTypeID = configRow?.Field(Of Integer?)(DAL.Silos.Config.Fields.DEFAULTTAXRETURNTYPEID)
            config = RENNONOR.DataLayer.TaxReturnTypeCaption_List.Get()
            ' A failed caption load throws with the user-facing message before the lists are
            ' created, so they keep their previous contents (Nothing on a first call).
            If Not config.Success Then Throw New Exception(config.UserErrorMessage(Nothing))
            _screenControlCaptions = New List(Of TaxReturnTypeCaption)
            _viewCellCaptions = New List(Of TaxReturnTypeCaption)
            For Each caption As DataRow In config.Data.Rows
                Dim item As New TaxReturnTypeCaption
                item.TaxReturnTypeID = caption.Field(Of Integer?)(DAL.Silos.TaxReturnTypeCaption_List.Fields.TAXRETURNTYPEID)
                item.ScreenControlID = caption.Field(Of Integer?)(DAL.Silos.TaxReturnTypeCaption_List.Fields.SCREENCONTROLID)
                item.CellID = caption.Field(Of Integer?)(DAL.Silos.TaxReturnTypeCaption_List.Fields.CELLID)
                item.Caption = caption.Field(Of String)(DAL.Silos.TaxReturnTypeCaption_List.Fields.CAPTION)
                ' Keyword detection runs on the raw caption, before the "//" replacement, and is
                ' stored once so lookups can skip parsing captions with no tokens. For example,
                ' "Line one//Line two" is stored as two lines.
                If (item.Caption IsNot Nothing) Then
                    For Each keyword As String In _keywords
                        If item.Caption.Contains(KEYWORDOPEN + keyword + KEYWORDCLOSE) Then item.HasKeyword = True
                    Next
                    ' support for double slash in captions for new lines. A "//" after a colon
                    ' belongs to a web address ("https://") and stays.
                    item.Caption = System.Text.RegularExpressions.Regex.Replace(item.Caption, "(?<!:)//", vbNewLine)
                End If
                ' A row with a cell ID goes to the view-cell list even if it also has a screen
                ' control ID. A row with neither is dropped and can never be found.
                If item.CellID.HasValue Then
                    _viewCellCaptions.Add(item)
                ElseIf item.ScreenControlID.HasValue Then
                    _screenControlCaptions.Add(item)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Both lists stay Nothing until Initialise runs, and the lookups call Find on them
        ''' directly, so Initialise must come first.
        ''' </summary>
        Private Shared _screenControlCaptions As List(Of TaxReturnTypeCaption)
        Private Shared _viewCellCaptions As List(Of TaxReturnTypeCaption)

        ''' <summary>
        ''' Used in place of a missing taxReturnTypeID in both lookups.
        ''' </summary>
        Private Shared _defaultTaxReturnTypeID As Integer?

        Public Const YOU As String = "YOU"
        Public Const CONTACTLINK As String = "CONTACTLINK"
        Public Const COMPANYWEBADDRESS As String = "COMPANYWEBADDRESS"
        Public Const CLIENTID As String = "CLIENTID"
        Public Const CURRENCYCODE As String = "CURRENCYCODE"
        Public Const SINGLENEWLINE As String = "SINGLENEWLINE"
        Public Const DOUBLENEWLINE As String = "DOUBLENEWLINE"
        Public Const TRIPLENEWLINE As String = "TRIPLENEWLINE"
        ''' <summary>
        ''' Captions write tokens as a keyword between these braces, for example {YOU}.
        ''' </summary>
        Public Const KEYWORDOPEN As String = "{"
        Public Const KEYWORDCLOSE As String = "}"
        Public Const COMPANYNAME As String = "COMPANYNAME"

        ''' <summary>
        ''' Keywords are checked in this order both when flagging captions at load and when
        ''' substituting. The entries after COMPANYNAME are also threshold column names, read by tax
        ''' year in ParseKeywords.
        ''' </summary>
        Private Shared ReadOnly _keywords() As String = {
            YOU, CONTACTLINK, COMPANYWEBADDRESS,
            CLIENTID, CURRENCYCODE, SINGLENEWLINE, DOUBLENEWLINE,
            TRIPLENEWLINE, COMPANYNAME,
            DAL.Silos.TaxThreshold_CaptionHelper.Fields.TAXYEAR,
            DAL.Silos.TaxThreshold_CaptionHelper.Fields.FEIEEARNINGSTHRESHOLD,
            DAL.Silos.TaxThreshold_CaptionHelper.Fields.RECEIVEDGIFTTHRESHOLD,
            DAL.Silos.TaxThreshold_CaptionHelper.Fields.GIVENGIFTTHRESHOLD,
            DAL.Silos.TaxThreshold_CaptionHelper.Fields.MAXCHILDTAXCREDITDEPENDENTAGE,
            DAL.Silos.TaxThreshold_CaptionHelper.Fields.MAXHEADOFHOUSEHOLDDEPENDENTAGE,
            DAL.Silos.TaxThreshold_CaptionHelper.Fields.MAXHEADOFHOUSEHOLDDEPENDENTFTEAGE,
            DAL.Silos.TaxThreshold_CaptionHelper.Fields.MAXDEPENDENTCOUNT,
            DAL.Silos.TaxThreshold_CaptionHelper.Fields.MAXPROPERTYCOUNT,
            DAL.Silos.TaxThreshold_CaptionHelper.Fields.FTEEARNINGSTHRESHOLD,
            DAL.Silos.TaxThreshold_CaptionHelper.Fields.SINGLEORMARRIEDFILINGSEPARATELYDEDUCTION,
            DAL.Silos.TaxThreshold_CaptionHelper.Fields.HEADOFHOUSEHOLDDEDUCTION,
            DAL.Silos.TaxThreshold_CaptionHelper.Fields.MARRIEDFILINGJOINTLYDEDUCTION,
            DAL.Silos.TaxThreshold_CaptionHelper.Fields.RECEIVEDCORPORATEGIFTTHRESHOLD,
            DAL.Silos.TaxThreshold_CaptionHelper.Fields.FOREIGNASSETTHRESHOLD,
            DAL.Silos.TaxThreshold_CaptionHelper.Fields.SPECIFIEDFOREIGNFINANCIALASSETTHRESHOLDENDOFYEAR,
            DAL.Silos.TaxThreshold_CaptionHelper.Fields.SPECIFIEDFOREIGNFINANCIALASSETTHRESHOLD,
            DAL.Silos.TaxThreshold_CaptionHelper.Fields.SPECIFIEDFOREIGNFINANCIALASSETTHRESHOLDENDYEARMFJ,
            DAL.Silos.TaxThreshold_CaptionHelper.Fields.SPECIFIEDFOREIGNFINANCIALASSETTHRESHOLDMFJ}

        ''' <summary>
        ''' Holds one caption row. CellID or ScreenControlID decides which list holds it,
        ''' TaxReturnTypeID narrows the match, and HasKeyword records whether ParseKeywords is
        ''' needed.
        ''' </summary>
        Private Structure TaxReturnTypeCaption
            Friend TaxReturnTypeID As Integer?
            Friend ScreenControlID As Integer?
            Friend CellID As Integer?
            Friend Caption As String
            Friend HasKeyword As Boolean
        End Structure

        ''' <summary>
        ''' Retrieve selected caption by passing the id in and reorganise captions containing keywords
        ''' </summary>
        ''' <param name="ScreenControlID"></param>
        ''' <param name="clientID"></param>
        ''' <param name="taxYear"></param>
        ''' <param name="inclSpouse_IsYes"></param>
        ''' <param name="workflowTypeID"></param>
        ''' <param name="isReport"></param>
        ''' <param name="currencyCode"></param>
        ''' <param name="webUID"></param>
        ''' <returns></returns>
        Public Shared Function GetScreenControlCaption(ScreenControlID As Integer, clientID As Integer?,
                                                       taxReturnTypeID As Integer?, taxYear As Integer?, inclSpouse_IsYes As Boolean,
                                                       workflowTypeID As Integer?,
                                                       Optional isReport As Boolean = False,
                                                       Optional currencyCode As String = Nothing,
                                                       Optional webUID As Integer? = Nothing) As String
            Dim result As String,
                caption As New TaxReturnTypeCaption
            ' When both the caller and the config lack a type, Nothing is matched. Nullable Equals
            ' treats two Nothing values as equal, so captions stored without a type are found.
            If Not taxReturnTypeID.HasValue Then taxReturnTypeID = _defaultTaxReturnTypeID
            ' List.Find returns a default structure when nothing matches. Its ScreenControlID is
            ' Nothing, which the next check treats as not found and answers with Nothing.
            caption = _screenControlCaptions.Find(Function(x) x.ScreenControlID.Equals(ScreenControlID) AndAlso x.TaxReturnTypeID.Equals(taxReturnTypeID))
            If caption.ScreenControlID Is Nothing Then
                Return Nothing
            Else
                If caption.HasKeyword Then
                    Return ParseKeywords(webUID, caption.Caption, clientID, taxYear, inclSpouse_IsYes, workflowTypeID, currencyCode, isReport)
                Else
                    Return caption.Caption
                End If
            End If
        End Function

        ''' <summary>
        ''' Retrieve selected view cell caption
        ''' </summary>
        ''' <param name="cellID">Caption ID</param>
        ''' <param name="clientID">Client ID</param>
        ''' <param name="taxReturnTypeID">Tax Return Type ID (FK)</param>
        ''' <param name="taxYear"></param>
        ''' <param name="inclSpouse_IsYes"></param>
        ''' <param name="workflowTypeID">Workflow Type ID (FK)</param>
        ''' <param name="isReport">Whether the caption is to be displayed in a report</param>
        ''' <param name="currencyCode">Currency Code (FK)</param>
        ''' <param name="webUID">Web User ID (FK)</param>
        ''' <returns>String</returns>
        Public Shared Function GetViewCellCaption(cellID As Integer, clientID As Integer?,
                                                       taxReturnTypeID As Integer?, taxYear As Integer?, inclSpouse_IsYes As Boolean,
                                                       workflowTypeID As Integer?,
                                                       Optional isReport As Boolean = False,
                                                       Optional currencyCode As String = Nothing,
                                                       Optional webUID As Integer? = Nothing) As String
            Dim result As String,
                caption As New TaxReturnTypeCaption
            ' Uses the same default-type fallback and not-found handling as the screen control
            ' lookup, keyed on CellID instead.
            If Not taxReturnTypeID.HasValue Then taxReturnTypeID = _defaultTaxReturnTypeID
            caption = _viewCellCaptions.Find(Function(x) x.CellID.Equals(cellID) AndAlso x.TaxReturnTypeID.Equals(taxReturnTypeID))
            If caption.CellID Is Nothing Then
                Return Nothing
            Else
                If caption.HasKeyword Then
                    Return ParseKeywords(webUID, caption.Caption, clientID, taxYear, inclSpouse_IsYes, workflowTypeID, currencyCode, isReport)
                Else
                    Return caption.Caption
                End If
            End If
        End Function

        ''' <summary>
        ''' Replaces every "{keyword}" token in the caption, one keyword at a time in _keywords
        ''' order, and returns the result. A Nothing caption returns Nothing.
        ''' </summary>
        Public Shared Function ParseKeywords(webUID As Integer?,
                                             caption As String, clientID As Integer?,
                                             taxYear As Integer?, inclSpouse_IsYes As Boolean,
                                             workflowTypeID As Integer?,
                                             Optional currencyCode As String = Nothing,
                                             Optional isReport As Boolean = False) As String
            If caption Is Nothing Then
                Return Nothing
            Else
                For Each keyword As String In _keywords
                    If caption.Contains(KEYWORDOPEN + keyword + KEYWORDCLOSE) Then
                        Dim value As String = Nothing
                        ' Line-break tokens become HTML breaks on screen. In reports the single
                        ' and double forms vanish and only the triple form becomes a real newline.
                        If (keyword = DOUBLENEWLINE) Then
                            If isReport Then
                                value = String.Empty
                            Else
                                value = "<br/>"
                            End If
                        ElseIf (keyword = SINGLENEWLINE) Then
                            If isReport Then
                                value = String.Empty
                            Else
                                value = "<br class=""single-line""/>"
                            End If
                        ElseIf (keyword = TRIPLENEWLINE) Then
                            If isReport Then
                                value = vbNewLine
                            Else
                                value = "<br class=""triple-line""/>"
                            End If
                        ElseIf (keyword = CaptionHelper.CLIENTID) Then
                            ' A missing client ID formats as an empty string.
                            value = String.Format("{0}", clientID)
                        ElseIf (keyword = YOU) Then
                            ' With inclSpouse_IsYes set, "{YOU} must sign" reads "you or your
                            ' spouse must sign".
                            value = If(inclSpouse_IsYes, "you or your spouse", "you")
                        ElseIf (keyword = CONTACTLINK) Then
                            Dim notation As String = "<a href=""{0}"" target=""_blank"">contact us</a>"
                            ' Workflow type 1 picks the first fixed address, and any other type,
                            ' or none, picks the second. A comparison with Nothing makes the flag
                            ' Nothing, and If treats that as false.
                            Dim isEXPATUS As Boolean? = If(workflowTypeID = 1, True, Nothing)
                            value = String.Format(notation, If(isEXPATUS, "https://www.bluecrest-filing.example/contact/", "https://www.harborline-returns.example/contact/"))
                        ElseIf (keyword = COMPANYWEBADDRESS) Then
                            Dim isEXPATUS As Boolean? = If(workflowTypeID = 1, True, Nothing)
                            value = If(isEXPATUS, "https://www.bluecrest-filing.example/", "https://www.harborline-returns.example/")
                        ElseIf (keyword = CaptionHelper.CURRENCYCODE) Then
                            value = String.Format("{0}", currencyCode)
                        ElseIf (keyword = COMPANYNAME) Then
                            ' The company name comes from the client row fetched with clientID and
                            ' webUID; no row gives Nothing.
                            Dim clientRow As DataRow = GeneralHelpers.SafeRows(RENNONOR.DataLayer.Client.Get(clientID, webUID).Data, 0)
                            value = clientRow?.Field(Of String)(DAL.Silos.Client.Fields.COMPANYNAME)
                        ElseIf taxYear.HasValue Then
                            value = Convert.ToString(GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxThreshold_CaptionHelper.Get(taxYear).Data, 0)?.Item(keyword))
                        End If
                        ' Replace swaps every occurrence of the token. A value left as Nothing,
                        ' such as a threshold token when taxYear is missing, removes the token
                        ' from the text.
                        caption = caption.Replace(KEYWORDOPEN + keyword + KEYWORDCLOSE, value)
                    End If
                Next
                Return caption
            End If
        End Function

    End Class

End Namespace
