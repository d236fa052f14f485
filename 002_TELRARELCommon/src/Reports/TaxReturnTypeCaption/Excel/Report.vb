' Builds a landscape grid report of web captions, filtered by tax return type, question, screen,
' caption flags, three status IDs and search text. The constructor stores the filters and fetches
' the matching rows at once. A failed fetch therefore surfaces as a CacheItemException before any
' report exists. GenerateReport then creates the report over those rows and calls
' TaxReturnTypeCaption_AllGrid, which adds one grid section with ten fixed columns. That helper
' must run after _report is assigned, because it reads the page type from it.
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Rendering
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL
Namespace Reports.TaxReturnTypeCaption.Excel
Public Class Report
  Implements RalnoRo.Reporting.Interfaces.IReport

  ''' <summary>
  ''' Assigned only in GenerateReport and Nothing until then; TaxReturnTypeCaption_AllGrid reads its
  ''' PageType and adds the grid to it.
  ''' </summary>
  Private _report As RalnoRoReport
  Private ReadOnly _taxReturnTypeID As Integer?
  Private ReadOnly _questionID As Integer?
  Private ReadOnly _screenID As Integer?
  Private ReadOnly _isNotMasterCaption As Boolean
  Private ReadOnly _isNotExtraLabel As Boolean
  Private ReadOnly _dBSearchText As String
  Private ReadOnly _copyQuestionInfoStatusID As Integer?
  Private ReadOnly _cCHExportQuestionInfoStatusID As Integer?
  Private ReadOnly _cCHImportQuestionInfoStatusID As Integer?
  ''' <summary>
  ''' Holds the result of the fetch made in the constructor. Its Data feeds both the report and the
  ''' grid section, and its Success flag decides whether construction throws.
  ''' </summary>
  Private ReadOnly _taxReturnTypeCaption_AllCacheItem As CacheItem


  Public ReadOnly Property DocumentFileName As String = "Web Captions Report" Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName

  Public Sub New(TaxReturnTypeID As Integer?, QuestionID As Integer?, ScreenID As Integer?, IsNotMasterCaption As Boolean, IsNotExtraLabel As Boolean, DBSearchText As String _
                 , CopyQuestionInfoStatusID As Integer?, CCHExportQuestionInfoStatusID As Integer?, CCHImportQuestionInfoStatusID As Integer?)
    _taxReturnTypeID = TaxReturnTypeID
    _questionID = QuestionID
    _screenID = ScreenID
    _isNotMasterCaption = IsNotMasterCaption
    _isNotExtraLabel = IsNotExtraLabel
    _dBSearchText = DBSearchText
    _copyQuestionInfoStatusID = CopyQuestionInfoStatusID
    _cCHExportQuestionInfoStatusID = CCHExportQuestionInfoStatusID
    _cCHImportQuestionInfoStatusID = CCHImportQuestionInfoStatusID

    ' Arguments are positional and follow Get's own order, not the constructor's: the screen ID
    ' comes before the extra-label flag and question ID, and the copy, export and import status
    ' IDs are reordered. Any edit here must match Get's parameter list.
    _taxReturnTypeCaption_AllCacheItem = RENNONOR.DataLayer.TaxReturnTypeCaption_All.Get(Nothing, _taxReturnTypeID, _screenID, _isNotExtraLabel, _questionID, _cCHExportQuestionInfoStatusID _
                                                                                     , _cCHImportQuestionInfoStatusID, _copyQuestionInfoStatusID, _dBSearchText, _isNotMasterCaption)
    ' Throwing here means no Report object exists over a failed fetch, so GenerateReport can use
    ' Data without checking Success again.
    If Not _taxReturnTypeCaption_AllCacheItem.Success Then Throw New Structures.CacheItemException(_taxReturnTypeCaption_AllCacheItem)

  End Sub

  Public Function GenerateReport() As RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport

    _report = New RalnoRoReport(PageTypes.A4_Landscape, _taxReturnTypeCaption_AllCacheItem.Data)
    TaxReturnTypeCaption_AllGrid()

    Return _report
  End Function

  Private Sub TaxReturnTypeCaption_AllGrid()
    ' The grid takes its page type from _report, which is why this method relies on GenerateReport
    ' having created _report first.
    With New GridSection(_report.PageType, _taxReturnTypeCaption_AllCacheItem.Data, repeatColumnHeaderRows:=8)
      .AddColumn(DAL.Silos.TaxReturnTypeCaption_All.Fields.TAXRETURNTYPEFULLNAME, columnWidth:=90, headingName:="TDO Version")
      .AddColumn(DAL.Silos.TaxReturnTypeCaption_All.Fields.QUESTIONTEXT, columnWidth:=200, headingName:="Question Set")
      .AddColumn(DAL.Silos.TaxReturnTypeCaption_All.Fields.SCREENFULLCAPTION, columnWidth:=200, headingName:="Web Screen")
      .AddColumn(DAL.Silos.TaxReturnTypeCaption_All.Fields.COLUMNNAME, columnWidth:=200, headingName:="Field Name")
      .AddColumn(DAL.Silos.TaxReturnTypeCaption_All.Fields.SHORTCAPTION, columnWidth:=150, headingName:="Short Caption")
      .AddColumn(DAL.Silos.TaxReturnTypeCaption_All.Fields.CAPTION, columnWidth:=250, headingName:="Caption")
      ' vbNewLine splits the heading over two lines, "Include in" above "Copy?"; the next two
      ' status columns use the same two-line layout.
      .AddColumn(DAL.Silos.TaxReturnTypeCaption_All.Fields.COPYQUESTIONINFOSTATUSNAME, columnWidth:=60, headingName:="Include in" + vbNewLine + "Copy?")
      .AddColumn(DAL.Silos.TaxReturnTypeCaption_All.Fields.CCHEXPORTQUESTIONINFOSTATUSNAME, columnWidth:=60, headingName:="Include in" + vbNewLine + "CCH Export?")
      .AddColumn(DAL.Silos.TaxReturnTypeCaption_All.Fields.CCHIMPORTQUESTIONINFOSTATUSNAME, columnWidth:=60, headingName:="Include in" + vbNewLine + "CCH Import?")
      .AddColumn(DAL.Silos.TaxReturnTypeCaption_All.Fields.INTERNALNOTES, columnWidth:=500, headingName:="Internal Notes")
      ' .Self hands the With block's GridSection to the report; the columns added above become
      ' part of the report only at this point.
      _report.AddSection(.Self)
    End With
  End Sub
End Class
End Namespace
