' Adds two sections to a data-submission report, each only when the question screen lookup for the
' current tax return comes back non-empty. The home history section walks a list of history
' entries and fetches each full record. It writes a bordered caption-and-value block for the type,
' the country and the start date, but only for fields that have a value. The US travel section
' shows one yes/no answer, then a caption cell, then a fallback text when no answer exists. Both
' methods append to the shared `_report` and read the return and caption context fields. Any
' failed or wrongly sized lookup raises `CacheItemException`.
Imports System.Drawing
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures


Namespace Reports.DataSubmission.Template
  Partial Public Class Report
    Implements IReport

#Region "Member Variables"

#End Region

#Region "Methods"


#Region "Tax Return Section - Home History"

    ''' <summary>
    ''' Builds the home history section, gated on the question screen lookup for this return.
    ''' </summary>
    Private Sub TaxReturn_HomeHistory()

      Dim cacheItem1 As CacheItem =
          RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 203, Nothing)
      ' A failed lookup throws, but a successful empty result skips the whole section silently,
      ' heading included.
      If Not cacheItem1.Success Then Throw New CacheItemException(cacheItem1)
      If Not cacheItem1.IsEmpty Then


        ' The list rows only drive the loop; each row's ID is used below to fetch the full history
        ' record.
        Dim cacheItem2 As CacheItem = RENNONOR.DataLayer.TaxHomeHistory_SimpleList.Get(_taxReturnID)
        If Not cacheItem2.Success Then Throw New CacheItemException(cacheItem2)

        Dim dataRow As DataRow

        ' The heading is added before the loop, so it appears even when the list has no rows.
        _report.AddTextSection("Tax Home History", Nothing, AlignmentH.Left, AbstractBorderType.All, True, False, 10, Color.Black, Color.LightGray, False, False, False, 0, Nothing, SpacerType.Normal)
        For Each dataRow In cacheItem2.Data.Rows

          Dim taxHomeHistoryID As Int32?
          taxHomeHistoryID = dataRow.Field(Of Int32?)(DAL.Silos.TaxHomeHistory_SimpleList.Fields.TAXHOMEHISTORYID)
          ' Rows with a null ID are skipped entirely, so they get no blocks, spacer or dividing
          ' line.
          If taxHomeHistoryID.HasValue Then


            Dim cacheItem3 As CacheItem = RENNONOR.DataLayer.TaxHomeHistory.Get(dataRow.Field(Of Int32?)(DAL.Silos.TaxHomeHistory_SimpleList.Fields.TAXHOMEHISTORYID))
            If Not cacheItem3.Success Then Throw New CacheItemException(cacheItem3)
            ' Exactly one record is expected per ID; zero or several rows raise the exception with
            ' its second argument set to True.
            If Not cacheItem3.IsSingleRow Then Throw New CacheItemException(cacheItem3, True)
            Dim tsjTypeID As Int32? = cacheItem3.Data.Rows(0).Field(Of Int32?)(DAL.Silos.TaxHomeHistory.Fields.TSJTYPEID)
            ' Each field block is optional, so a record with type, country and start date all null
            ' still adds a spacer.
            If tsjTypeID.HasValue Then
              Dim nonBreakingTextSection As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.All, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              nonBreakingTextSection.AddParagraph(TELRAREL.Common.Helpers.CaptionHelper.GetScreenControlCaption(53424, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False, Nothing, Nothing,, False)
              ' The type ID is turned into its display name through a separate lookup that must
              ' also return exactly one row.
              Dim cacheItem As CacheItem = RENNONOR.DataLayer.TSJType.Get(cacheItem3.Data.Rows(0).Field(Of Int32?)(DAL.Silos.TaxHomeHistory.Fields.TSJTYPEID), False)
              If Not cacheItem.Success Then Throw New CacheItemException(cacheItem)
              If Not cacheItem.IsSingleRow Then Throw New CacheItemException(cacheItem, True)
              nonBreakingTextSection.AddParagraph(cacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.TSJType.Fields.TSJTYPENAME), True, Nothing, Nothing, , False)
              _report.AddSection(nonBreakingTextSection)
            End If
            Dim countryID As Int32? = cacheItem3.Data.Rows(0).Field(Of Int32?)(DAL.Silos.TaxHomeHistory.Fields.COUNTRYID)
            If countryID.HasValue Then
              Dim nonBreakingTextSection As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.All, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              nonBreakingTextSection.AddParagraph(TELRAREL.Common.Helpers.CaptionHelper.GetScreenControlCaption(53418, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False, Nothing, Nothing,, False)
              Dim cacheItem As CacheItem = RENNONOR.DataLayer.Country.Get(cacheItem3.Data.Rows(0).Field(Of Int32?)(DAL.Silos.TaxHomeHistory.Fields.COUNTRYID))
              If Not cacheItem.Success Then Throw New CacheItemException(cacheItem)
              If Not cacheItem.IsSingleRow Then Throw New CacheItemException(cacheItem, True)
              nonBreakingTextSection.AddParagraph(cacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.Country.Fields.COUNTRYNAME), True, Nothing, Nothing, , False)
              _report.AddSection(nonBreakingTextSection)
            End If
            If cacheItem3.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxHomeHistory.Fields.STARTDATE) IsNot Nothing Then
              Dim nonBreakingTextSection As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.All, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
              nonBreakingTextSection.AddParagraph(TELRAREL.Common.Helpers.CaptionHelper.GetScreenControlCaption(53421, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False, Nothing, Nothing,, False)
              ' The start date is turned to text with `CStr` and passed with a day-month-year
              ' format pattern and different trailing flags than the other value paragraphs.
              nonBreakingTextSection.AddParagraph(CStr(cacheItem3.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxHomeHistory.Fields.STARTDATE).Value), True, Nothing, "{0:dd MMM yyyy}", False, True)
              _report.AddSection(nonBreakingTextSection)
            End If
            _report.AddVerticalSpacerSection()
            ' The dividing line is drawn only when the helper reports this row is not the last, so
            ' entries are separated rather than each followed by a line.
            If GeneralHelpers.IsNotLast(dataRow) Then _report.AddVerticalLineSection()

          End If

        Next dataRow

      End If

    End Sub

#End Region

#Region "Tax Return Section - US Travel"

    ''' <summary>
    ''' Builds the US travel section from the single travel row of the return, gated on a question
    ''' screen lookup.
    ''' </summary>
    Private Sub TaxReturn_USTravel()

      ' Records whether an answer block was added; the fallback text below depends on it.
      Dim isRender As Boolean = False
      Dim cacheItem1 As CacheItem =
          RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 5, Nothing)
      If Not cacheItem1.Success Then Throw New CacheItemException(cacheItem1)
      If Not cacheItem1.IsEmpty Then
        ' The heading is added before the travel row is read, so it appears whenever the gate
        ' passes.
        _report.AddTextSection("Trips Back to the US", Nothing, AlignmentH.Left, AbstractBorderType.All, True, False, 10, Color.Black, Color.LightGray, False, False, False, 0, Nothing, SpacerType.Normal)
        Dim cacheItem As CacheItem = RENNONOR.DataLayer.TaxReturn_USTravel.Get(_taxReturnID)
        If Not cacheItem.Success Then Throw New CacheItemException(cacheItem)
        ' The return must have exactly one travel row, or the exception is raised.
        If Not cacheItem.IsSingleRow Then Throw New CacheItemException(cacheItem, True)
        If cacheItem.Data.Rows(0).Field(Of Int32?)(DAL.Silos.TaxReturn_USTravel.Fields.USTRAVELYNANSWERID) IsNot Nothing Then
          Dim nonBreakingTextSection As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.All, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
          isRender = True
          nonBreakingTextSection.AddParagraph(TELRAREL.Common.Helpers.CaptionHelper.GetScreenControlCaption(36929, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False, Nothing, Nothing,, False)
          ' The stored answer ID is resolved to its display name through the yes/no answer lookup.
          Dim cacheItem2 As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, cacheItem.Data.Rows(0).Field(Of Int32?)(DAL.Silos.TaxReturn_USTravel.Fields.USTRAVELYNANSWERID), False)
          If Not cacheItem2.Success Then Throw New CacheItemException(cacheItem2)
          If Not cacheItem2.IsSingleRow Then Throw New CacheItemException(cacheItem2, True)
          nonBreakingTextSection.AddParagraph(cacheItem2.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing,, False)
          _report.AddSection(nonBreakingTextSection)
        End If

        ' The caption cell is added whether or not an answer was shown, always after the answer
        ' block.
        _report.AddTextSection(TELRAREL.Common.Helpers.CaptionHelper.GetViewCellCaption(34159, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), Nothing, AlignmentH.Left, AbstractBorderType.All, False, False, 10, Nothing, Nothing, True, False, False, 0, Nothing, SpacerType.Normal)
        ' With a null answer the output is the heading, the caption cell, "No answers provided"
        ' and a spacer.
        If Not isRender Then _report.AddTextSection("No answers provided", Nothing, AlignmentH.Left, AbstractBorderType.All, False, False,,,, False, False, False, 0, Nothing, SpacerType.Normal)
        _report.AddVerticalSpacerSection()
      End If

    End Sub

#End Region

#End Region

  End Class
End Namespace
