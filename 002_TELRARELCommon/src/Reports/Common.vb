' Provides shared building blocks for the report classes: fixed header and footer settings and a
' loader for images kept in blob storage. GenericHeader and GenericFooter only package values into
' the reporting library's property objects, taking the logo and the run time from RENNONOR
' helpers. GetImage turns a file reference into stored bytes in two steps. First a data-layer
' lookup must return exactly one row, and then a blob download fetches the file.
Namespace Reports
Module Common

  ''' <summary>
  ''' These are the defaults for GenericHeader's optional parameters, so changing one alters every
  ''' header that omits the matching argument.
  ''' </summary>
  Public Const TITLE_FONT_SIZE As Double = 13.0
  Public Const SUBTITLE_FONT_SIZE As Double = 10.0

  Public Const LEFT_FONT_SIZE As Double = 9.0
  Public Const LEFT_COLUMN_WIDTH As Integer = 200
  Public Const RIGHT_FONT_SIZE As Double = 9.0

  ''' <summary>
  ''' Every header takes its logo from RENNONOR.ReportImage and its scale from LOGO_SCALE_FACTOR. The
  ''' font sizes and column width fall back to the module constants only when omitted; passing
  ''' Nothing explicitly sends a null instead.
  ''' </summary>
  Friend Function GenericHeader(ByVal titleText As String,
                                Optional ByVal titleFontSize As Double? = TITLE_FONT_SIZE,
                                Optional ByVal subTitleText As String = Nothing,
                                Optional ByVal subTitleFontSize As Double? = SUBTITLE_FONT_SIZE,
                                Optional ByVal leftText As String = Nothing,
                                Optional ByVal leftFontSize As Double? = LEFT_FONT_SIZE,
                                Optional ByVal leftColumnWidth As Integer? = LEFT_COLUMN_WIDTH,
                                Optional ByVal rightText As String = Nothing,
                                Optional ByVal rightFontSize As Double? = RIGHT_FONT_SIZE,
                                Optional ByVal hideSeparatorLine As Boolean = False,
                                Optional ByVal isFirstPageOnly As Boolean = False) As RalnoRo.Reporting.Models.HeaderProperties

    Return New RalnoRo.Reporting.Models.HeaderProperties With
    {
      .Logo = Helpers.RENNONOR.ReportImage,
      .TitleText = titleText,
      .TitleFontSize = titleFontSize,
      .SubTitleText = subTitleText,
      .SubTitleFontSize = subTitleFontSize,
      .LeftText = leftText,
      .LeftFontSize = leftFontSize,
      .LeftColumnWidth = leftColumnWidth,
      .RightText = rightText,
      .RightFontSize = rightFontSize,
      .HideSeparatorLine = hideSeparatorLine,
      .LogoScaleFactor = LOGO_SCALE_FACTOR,
      .IsFirstPageOnly = isFirstPageOnly
    }

  End Function

  ''' <summary>
  ''' When no footer text is given, only the run time carries a value.
  ''' </summary>
  Friend Function GenericFooter(Optional ByVal footerText As String = Nothing) As RalnoRo.Reporting.Models.FooterProperties

    ' The run time comes from RENNONOR.SysDateTime, not the local machine clock.
    Return New RalnoRo.Reporting.Models.FooterProperties With {.RunDateTime = Helpers.RENNONOR.SysDateTime.Value, .FooterText = footerText}

  End Function

  Friend Function GetImage(ByVal fileRefID As Integer?) As IO.MemoryStream

    Dim fileRef As DAL.Framework.CacheItem = Helpers.RENNONOR.DataLayer.FileRef.Get(fileRefID)

    ' A failed lookup and a result that is not exactly one row are reported separately; the second
    ' case passes True to the exception.
    If Not fileRef.Success Then Throw New Structures.CacheItemException(fileRef)

    If Not fileRef.IsSingleRow Then Throw New Structures.CacheItemException(fileRef, True)

    ' Downloads use the Output blob type, so only files stored under that type can be loaded here.
    Dim blobHelper As New Helpers.BlobStorageHelper(Helpers.BlobStorageHelper.FileRefBlobType_enum.Output)

    ' The storage name is read from row 0, which the single-row check has already made the only
    ' row.
    Dim returnValues As (jobHelperResult As Structures.JobHelperResult, memoryStream As IO.MemoryStream) =
      blobHelper.DownloadMemoryStream(fileRef.Data.Rows(0).Field(Of String)(DAL.Silos.FileRef.Fields.FILESTORAGENAME))

    ' Only critical errors stop the call. A non-critical result still returns whatever stream the
    ' download produced, and the caller receives that MemoryStream to use and dispose.
    If returnValues.jobHelperResult.IsCriticalError Then Throw New Exception("An error occurred while downloading a report image")

    Return returnValues.memoryStream

  End Function

  ''' <summary>
  ''' Callers have no parameter for the logo scale, so this one value applies to every header built
  ''' by GenericHeader.
  ''' </summary>
  Public Const LOGO_SCALE_FACTOR As Decimal = 1

End Module
End Namespace
