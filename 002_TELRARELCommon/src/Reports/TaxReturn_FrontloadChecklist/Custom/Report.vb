' Builds a printable frontload checklist for one tax return, drawing on three data sets: the
' return's own row, its state filings and its change log. The constructor loads all three and
' throws a CacheItemException if any load fails or if the return data is not a single row. It also
' derives the title, subtitle and document file name. GenerateReport then creates a new A4
' portrait report and appends the header/footer, main, state filing, status, notes and change log
' sections in that order. Every section method writes into the shared _report field, so they only
' work after GenerateReport has assigned it.
Imports TELRAREL.Common.Structures
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Reports
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework

Namespace Reports.TaxReturn_FrontloadChecklist.Custom
Public Class Report
    Implements IReport

    ''' <summary>
    ''' Stays Nothing until GenerateReport runs, and each call to GenerateReport replaces it with a
    ''' fresh report.
    ''' </summary>
    Private _report As RalnoRoReport

    Private ReadOnly _reportTitle As String
    Private ReadOnly _subTitle As String

    Private ReadOnly _taxReturnID As Integer
    ''' <summary>
    ''' The constructor guarantees a single row here, which is why every method reads Rows(0)
    ''' without checking the row count.
    ''' </summary>
    Private ReadOnly _taxReturnCacheItem As CacheItem
    Private ReadOnly _taxStateFilingCacheItem As CacheItem
    Private ReadOnly _changeLogCacheItem As CacheItem
    ''' <summary>
    ''' Read from the return row as a nullable value and passed unchanged to the standard header.
    ''' </summary>
    Private ReadOnly _workflowTypeID As Integer?

    Public Sub New(taxReturnID As Integer)
        _taxReturnID = taxReturnID

        _taxReturnCacheItem = RENNONOR.DataLayer.TaxReturn_FrontloadChecklistReport.Get(taxReturnID)
        ' Checks for a failed load first, then checks for anything other than one row, because the
        ' field reads below would fail or pick an arbitrary row otherwise.
        If Not _taxReturnCacheItem.Success Then
            Throw New CacheItemException(_taxReturnCacheItem, False, False)
        ElseIf Not _taxReturnCacheItem.IsSingleRow Then
            Throw New CacheItemException(_taxReturnCacheItem, True, False)
        End If

        ' Only load success is checked, so an empty state filing list is accepted here and handled
        ' later by the state filing section.
        _taxStateFilingCacheItem = RENNONOR.DataLayer.TaxStateFiling_SimpleList.Get(taxReturnID, Nothing)
        If Not _taxStateFilingCacheItem.Success Then
            Throw New CacheItemException(_taxStateFilingCacheItem, False, False)
        End If

        ' The change log may also be empty; only a failed load stops construction.
        _changeLogCacheItem = RENNONOR.DataLayer.ChangeLog_ReportList.Get(taxReturnID)
        If Not _changeLogCacheItem.Success Then
            Throw New CacheItemException(_changeLogCacheItem, False, False)
        End If

        ' Nullable and String reads turn database nulls into Nothing instead of throwing, so
        ' missing names or a missing year still produce a report.
        Dim taxYear As Integer? = _taxReturnCacheItem.Data.Rows(0).Field(Of Integer?)(Silos.TaxReturn_FrontloadChecklistReport.Fields.TaxYear)
        Dim firstName As String = _taxReturnCacheItem.Data.Rows(0).Field(Of String)(Silos.TaxReturn_FrontloadChecklistReport.Fields.FirstName)
        Dim lastName As String = _taxReturnCacheItem.Data.Rows(0).Field(Of String)(Silos.TaxReturn_FrontloadChecklistReport.Fields.LastName)
        Dim clientRef As String = _taxReturnCacheItem.Data.Rows(0).Field(Of String)(Silos.TaxReturn_FrontloadChecklistReport.Fields.ClientRef)
        Dim clientName As String = _taxReturnCacheItem.Data.Rows(0).Field(Of String)(Silos.TaxReturn_FrontloadChecklistReport.Fields.ClientName)
        _workflowTypeID = _taxReturnCacheItem.Data.Rows(0).Field(Of Integer?)(Silos.TaxReturn_FrontloadChecklistReport.Fields.WorkflowTypeID)

        _reportTitle = "Frontload Checklist"
        ' With tax year Y, last name L, first name F and client ref R this gives "Y - L, F (R)". A
        ' Nothing client ref drops the parenthetical, and a Nothing year formats as empty text,
        ' leaving " - L, F".
        _subTitle = String.Format("{0} - {1}, {2}{3}", taxYear, lastName, firstName, If(clientRef IsNot Nothing, " (" & clientRef & ")", ""))
        ' Sets the backing field of the read-only DocumentFileName property, for example "L, F - Y
        ' Frontload Checklist".
        _DocumentFileName = String.Format("{0}, {1} - {2} {3}", lastName, firstName, taxYear, _reportTitle)
    End Sub

    Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
        ' Binding the return data here lets the section methods add data-bound items to the
        ' report.
        _report = New RalnoRoReport(PageTypes.A4_Portrait, _taxReturnCacheItem.Data)

        ' The left width is shared by the main, state filing and status sections; the right width
        ' is used only by the status section.
        Const leftCaptionWidth As Integer = 125
        Const rightCaptionWidth As Integer = 125

        ' The order of these calls fixes the order of the sections on the page.
        HeaderFooterSection()
        TaxReturn_FrontloadChecklist_MainSection(leftCaptionWidth)
        TaxReturn_FrontloadChecklist_StateFilingSection(leftCaptionWidth)
        TaxReturn_FrontloadChecklist_StatusSection(leftCaptionWidth, rightCaptionWidth)
        TaxReturn_FrontloadChecklist_NotesSection()
        TaxReturn_ChangeLogSection()

        Return _report
    End Function

    Private Sub HeaderFooterSection()
        _report.AddHeaderSection(CustomCommon.StandardHeader(_reportTitle, _workflowTypeID, _subTitle))
        _report.AddFooterSection(Common.GenericFooter(Nothing))
    End Sub

    Private Sub TaxReturn_FrontloadChecklist_MainSection(leftCaptionWidth As Integer)
        ' Three side-by-side columns: general details, the particulars with their yes/no answers,
        ' and a caption-less quantity column.
        Dim listSection As New ListSection(_report.PageType, _taxReturnCacheItem.Data, rowSpacerHeight:=20, drawOutline:=False, borderWidth:=8)
        Dim col = listSection.NewColumn(leftCaptionWidth, 250, maxHeight:=30)
        Dim crc = listSection.NewColumn(135, 70, maxHeight:=30)
        Dim fbar = listSection.NewColumn(0, 70, maxHeight:=30)

        col.AddItem("Tax Year:", Silos.TaxReturn_FrontloadChecklistReport.Fields.TaxYear)
        col.AddItem("IRS Consent 2?:", Silos.TaxReturn_FrontloadChecklistReport.Fields.IRSConsent2_YNAnswerName)
        col.AddItem("Streamline Process:", Silos.TaxReturn_FrontloadChecklistReport.Fields.IsStreamlineProcess,
                    lastItemInColumn:=True)

        col.AddItem("Client Administrator:", Silos.TaxReturn_FrontloadChecklistReport.Fields.AdminUserDisplayName)
        col.AddItem("Client Tax Contact:", Silos.TaxReturn_FrontloadChecklistReport.Fields.TaxContactUserDisplayName)
        col.AddItem("Client Signer:", Silos.TaxReturn_FrontloadChecklistReport.Fields.SignerUserDisplayName)
        col.AddItem("Office:", Silos.TaxReturn_FrontloadChecklistReport.Fields.OfficeName)

        ' The empty item adds a blank row that separates the contact group from the return type
        ' group.
        col.AddItem()
        col.AddItem("Tax Return Type:", Silos.TaxReturn_FrontloadChecklistReport.Fields.TaxReturnTypeName)
        col.AddItem("Complexity:", Silos.TaxReturn_FrontloadChecklistReport.Fields.ProjectComplexityName)
        col.AddItem("Filing Status:", Silos.TaxReturn_FrontloadChecklistReport.Fields.FilingStatusName)
        col.AddItem("Filing Status Notes:", Silos.TaxReturn_FrontloadChecklistReport.Fields.FilingNotes, , , , , 2,
                    wrapText:=True)

        ' This header row shows literal text instead of a field, and the "Quantity" heading in the
        ' third column sits beside it.
        crc.AddItem("Particulars", , "Required?", boldInfo:=True)
        crc.AddItem("FBAR:", Silos.TaxReturn_FrontloadChecklistReport.Fields.FBAR_YNAnswerName)
        crc.AddItem("8938:", Silos.TaxReturn_FrontloadChecklistReport.Fields.FORM8938_YNAnswerName)
        crc.AddItem("5471:", Silos.TaxReturn_FrontloadChecklistReport.Fields.FORM5471_YNAnswerName)
        crc.AddItem("8621:", Silos.TaxReturn_FrontloadChecklistReport.Fields.FORM8621_YNAnswerName)
        crc.AddItem("3520/3520A:", Silos.TaxReturn_FrontloadChecklistReport.Fields.FORM3520_YNAnswerName)
        crc.AddItem("8865:", Silos.TaxReturn_FrontloadChecklistReport.Fields.FORM8865_YNAnswerName)
        crc.AddItem("8858:", Silos.TaxReturn_FrontloadChecklistReport.Fields.FORM8858_YNAnswerName)
        crc.AddItem("Capital Gain/Loss:", Silos.TaxReturn_FrontloadChecklistReport.Fields.CAPITALGAIN_YNAnswerName)
        crc.AddItem("Rental Properties:", Silos.TaxReturn_FrontloadChecklistReport.Fields.RENTALPROPERT_YNAnswerName)
        crc.AddItem("Self Employment:",
                    Silos.TaxReturn_FrontloadChecklistReport.Fields.SELFEMPLOYMENT_YNAnswerName)
        crc.AddItem("Others:", Silos.TaxReturn_FrontloadChecklistReport.Fields.OTHERFILE_YNAnswerName)

        ' Quantity rows pair with the particulars rows in order, from FBAR down to Self
        ' Employment. "Others" has no quantity entry, so its row in the third column stays empty.
        fbar.AddItem(, , "Quantity")
        fbar.AddItem(, Silos.TaxReturn_FrontloadChecklistReport.Fields.FBARQTY)
        fbar.AddItem(, Silos.TaxReturn_FrontloadChecklistReport.Fields.FORM8938QTY)
        fbar.AddItem(, Silos.TaxReturn_FrontloadChecklistReport.Fields.FORM5471QTY)
        fbar.AddItem(, Silos.TaxReturn_FrontloadChecklistReport.Fields.FORM8621QTY)
        fbar.AddItem(, Silos.TaxReturn_FrontloadChecklistReport.Fields.FORM3520QTY)
        fbar.AddItem(, Silos.TaxReturn_FrontloadChecklistReport.Fields.FORM8865QTY)
        fbar.AddItem(, Silos.TaxReturn_FrontloadChecklistReport.Fields.FORM8858QTY)
        fbar.AddItem(, Silos.TaxReturn_FrontloadChecklistReport.Fields.CAPITALGAINQTY)
        fbar.AddItem(, Silos.TaxReturn_FrontloadChecklistReport.Fields.RENTALPROPERTYQTY)
        fbar.AddItem(, Silos.TaxReturn_FrontloadChecklistReport.Fields.SELFEMPLOYMENTQTY)

        _report.AddSection(listSection, SpacerType.Standard)
    End Sub

    Private Sub TaxReturn_FrontloadChecklist_StateFilingSection(leftCaptionWidth As Integer)
        Dim listSection As New ListSection(_report.PageType, _taxReturnCacheItem.Data, rowSpacerHeight:=20, drawOutline:=False, borderWidth:=8)
        Dim col = listSection.NewColumn(135, maxHeight:=30)
        col.AddItem("State Filing Requirement:", Silos.TaxReturn_FrontloadChecklistReport.Fields.STATEFILING_YNAnswerName)
        _report.AddSection(listSection, SpacerType.Small)

        ' The per-state table appears only when filings exist; otherwise the section shows just
        ' the yes/no requirement answer.
        If Not _taxStateFilingCacheItem.IsEmpty Then
            ' No data source is passed, so every item below carries literal values copied from the
            ' state filing rows.
            Dim stateFilingListSection As New ListSection(_report.PageType, Nothing, Nothing, 20, True, False, 8,
                                                          BorderType.All + BorderType.Inner, BorderType.All + BorderType.Inner)
            Dim colState = stateFilingListSection.NewColumn(150, 150, maxHeight:=30)

            ' The header row uses white text on black so it stands out from the state rows beneath
            ' it.
            colState.AddItem("State", , "Taxpayer / Spouse", bgColor:=Drawing.Color.Black, textColor:=Drawing.Color.White, captionTextColor:=Drawing.Color.Black, captionBgColor:=Drawing.Color.White, boldInfo:=True)
            For Each stateFilingRow As DataRow In _taxStateFilingCacheItem.Data.Rows
                ' Each filing adds one row, with the state name as the caption and the filing type
                ' name as the value.
                colState.AddItem(stateFilingRow.Field(Of String)(Silos.TaxStateFiling_SimpleList.Fields.USStateName), , stateFilingRow.Field(Of String)(Silos.TaxStateFiling_SimpleList.Fields.tsjTypeName), , , , , , , , True)
            Next

            _report.AddSection(stateFilingListSection, SpacerType.Small)
        End If

        ' This spacer is added whether or not the state table was drawn, so the following section
        ' keeps the same gap.
        _report.AddVerticalSpacerSection(1)
    End Sub

    Private Sub TaxReturn_FrontloadChecklist_StatusSection(leftCaptionWidth As Integer, rightCaptionWidth As Integer)
        Dim listSection As New ListSection(_report.PageType, _taxReturnCacheItem.Data, rowSpacerHeight:=20, drawOutline:=False, borderWidth:=8)
        ' The two columns render side by side; colR starts with an empty item, so the child tax
        ' credit rows begin one row lower than the foreign country row.
        Dim col = listSection.NewColumn(leftCaptionWidth, maxHeight:=30)
        Dim colR = listSection.NewColumn(rightCaptionWidth, maxHeight:=30)

        col.AddItem("Foreign Country:", Silos.TaxReturn_FrontloadChecklistReport.Fields.CountryName)
        col.AddItem("FEIE Test:", Silos.TaxReturn_FrontloadChecklistReport.Fields.ResidenceStatusName)
        col.AddItem("FEIE Test Notes:", Silos.TaxReturn_FrontloadChecklistReport.Fields.ResidenceNotes, wrapText:=True)
        col.AddItem()

        col.AddItem("FEIE or FTC:", Silos.TaxReturn_FrontloadChecklistReport.Fields.ForeignTaxStatusName)
        col.AddItem("FEIE or FTC Notes:", Silos.TaxReturn_FrontloadChecklistReport.Fields.ForeignTaxNotes, wrapText:=True)
        col.AddItem("FTC Paid or Accrued:", Silos.TaxReturn_FrontloadChecklistReport.Fields.FTCPaymentTypeName)
        col.AddItem("Treaty Resourcing:", Silos.TaxReturn_FrontloadChecklistReport.Fields.IsTreatyResourcing,
                    lastItemInColumn:=True)

        colR.AddItem()
        colR.AddItem("Child Tax Credit:", Silos.TaxReturn_FrontloadChecklistReport.Fields.ChildTaxCreditStatusName)
        colR.AddItem("Child Tax Credit Notes:", Silos.TaxReturn_FrontloadChecklistReport.Fields.ChildTaxCreditNotes,
                     wrapText:=True)

        _report.AddSection(listSection, SpacerType.Standard)
    End Sub

    Private Sub TaxReturn_FrontloadChecklist_NotesSection()
        ' Database nulls read as Nothing and skip the heading, but an empty string still prints
        ' the heading with empty text beneath it.
        If _taxReturnCacheItem.Data.Rows(0).Field(Of String)(Silos.TaxReturn_FrontloadChecklistReport.Fields.TaxReturnNotes) IsNot Nothing Then
            _report.AddTextSection("Tax Preparation Notes")
            _report.AddTextSection(_taxReturnCacheItem.Data.Rows(0).Field(Of String)(Silos.TaxReturn_FrontloadChecklistReport.Fields.TaxReturnNotes), , , , False, spacerHeight:=0, spacerType:=SpacerType.Medium)
        End If
        If _taxReturnCacheItem.Data.Rows(0).Field(Of String)(Silos.TaxReturn_FrontloadChecklistReport.Fields.MissingInfoNotes) IsNot Nothing Then
            _report.AddTextSection("Missing Info Notes")
            _report.AddTextSection(_taxReturnCacheItem.Data.Rows(0).Field(Of String)(Silos.TaxReturn_FrontloadChecklistReport.Fields.MissingInfoNotes), , , , False, spacerHeight:=0, spacerType:=SpacerType.Medium)
        End If

        ' Added even when neither note block was printed.
        _report.AddVerticalSpacerSection(1, , True)
    End Sub

    Private Sub TaxReturn_ChangeLogSection()
        _report.AddTextSection("Change Log", fontSize:=13)
        ' Bound to the change log rows, with column captions printed only once rather than
        ' repeated.
        Dim changeLogGrid As New GridSection(_report.PageType, _changeLogCacheItem.Data, repeatColumnCaptions:=False, totalText:="Total")

        changeLogGrid.AddColumn(Silos.ChangeLog_ReportList.Fields.ItemTypeName, ColumnType.LeftAligned, caption:="Item Type", width:=150)
        changeLogGrid.AddColumn(Silos.ChangeLog_ReportList.Fields.ItemName, ColumnType.LeftAligned, caption:="Item", width:=150)
        changeLogGrid.AddColumn(Silos.ChangeLog_ReportList.Fields.AddedText, ColumnType.LeftAligned, caption:="Change By", width:=130)
        ' The line break splits the caption over two lines so it fits the narrow 50-unit column.
        changeLogGrid.AddColumn(Silos.ChangeLog_ReportList.Fields.ChangeLogTypeName, ColumnType.LeftAligned, caption:="Change" & vbNewLine & "Type", width:=50)
        ' This is the only column added without an explicit width.
        changeLogGrid.AddColumn(Silos.ChangeLog_ReportList.Fields.ChangeText, ColumnType.LeftAligned, caption:="Details")

        _report.AddSection(changeLogGrid, SpacerType.Standard)
    End Sub

    ''' <summary>
    ''' Assigned once in the constructor and never changed afterwards.
    ''' </summary>
    Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName
End Class
End Namespace
