' Two private routines add sections to the shared _report for the return in _taxReturnID, and each
' first checks a question-screen lookup and adds nothing if it comes back empty. The vehicle
' routine walks a list of vehicle IDs, loads each full vehicle record and its linked
' self-employment record, and adds a caption/value block for each filled field. Spacers and rule
' lines separate the vehicles. The non-US routine loads one answer row and prints its yes/no
' answer name, or a fallback line. Captions are resolved from _clientID, _taxReturnTypeID,
' _taxYear, _inclSpouse_IsYes and _workflowTypeID, and any failed lookup throws
' CacheItemException.
Imports System.Drawing
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Interfaces
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Structures

Namespace Reports.DataSubmission.Template
  Partial Public Class Report
    Implements IReport

    ''' <summary>
    ''' Adds one block of sections per vehicle to _report, in the order the list lookup returns the
    ''' rows.
    ''' </summary>
    Private Sub TaxReturn_USSelfEmploymentVehicleGrid()

      Dim result = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 131)
      If Not result.Success Then Throw New CacheItemException(result)

      ' An empty screen result ends the routine before the heading, so that case leaves no trace
      ' in the report.
      If result.IsEmpty Then Exit Sub

      Dim dataBlock = RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USSimpleList.Get(_taxReturnID)
      If Not dataBlock.Success Then Throw New CacheItemException(dataBlock)

      ' The heading is added once, before the loop, so it still appears when the vehicle list has
      ' no rows.
      _report.AddTextSection("US Self-Employment Vehicle Details", Nothing, AlignmentH.Left, AbstractBorderType.Light, True, , 10, Color.Black, Color.LightGray)

      For Each row As DataRow In dataBlock.Data.Rows

        Dim iTaxSelfEmploymentVehicleID = row.Field(Of Integer?)(Silos.TaxSelfEmploymentVehicle_USSimpleList.Fields.TaxSelfEmploymentVehicleID)
        ' A row without an ID is skipped whole, with no spacer or rule line added for it.
        If iTaxSelfEmploymentVehicleID Is Nothing Then Continue For

        ' Pull the TaxSelfEmploymentVehicle record.
        Dim result_TaxSelfEmploymentVehicle = RENNONOR.DataLayer.TaxSelfEmploymentVehicle.Get(row.Field(Of Integer?)(Silos.TaxSelfEmploymentVehicle_USSimpleList.Fields.TaxSelfEmploymentVehicleID))
        If Not result_TaxSelfEmploymentVehicle.Success Then Throw New CacheItemException(result_TaxSelfEmploymentVehicle)
        ' Every later read uses Rows(0), so exactly one row is required and anything else throws.
        If Not result_TaxSelfEmploymentVehicle.IsSingleRow Then Throw New CacheItemException(result_TaxSelfEmploymentVehicle, True)

        Dim iTaxSelfEmploymentID = result_TaxSelfEmploymentVehicle.Data.Rows(0).Field(Of Integer?)(Silos.TaxSelfEmploymentVehicle.Fields.TaxSelfEmploymentID)
        ' The employer block is added only when the vehicle links to a self-employment record, and
        ' that record must then resolve to exactly one row.
        If iTaxSelfEmploymentID IsNot Nothing Then
          Dim section_Employer As New NonBreakingTextSection(_report.PageType)

          section_Employer.AddParagraph(CaptionHelper.GetScreenControlCaption(46844, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))

          Dim result_TaxSelfEmployment = RENNONOR.DataLayer.TaxSelfEmployment.Get(result_TaxSelfEmploymentVehicle.Data.Rows(0).Field(Of Integer?)(Silos.TaxSelfEmploymentVehicle.Fields.TaxSelfEmploymentID))
          If Not result_TaxSelfEmployment.Success Then Throw New CacheItemException(result_TaxSelfEmployment)
          If Not result_TaxSelfEmployment.IsSingleRow Then Throw New CacheItemException(result_TaxSelfEmployment, True)

          ' The record's full name is added under the caption, and the same True argument is
          ' passed for each value paragraph in both routines.
          section_Employer.AddParagraph(result_TaxSelfEmployment.Data.Rows(0).Field(Of String)(Silos.TaxSelfEmployment.Fields.TaxSelfEmploymentFullName), True)
          _report.AddSection(section_Employer)
        End If

        ' Each field below gets a block only when its value is not null, so missing fields are
        ' left out rather than shown blank.
        If result_TaxSelfEmploymentVehicle.Data.Rows(0).Field(Of String)(Silos.TaxSelfEmploymentVehicle.Fields.VehicleName) IsNot Nothing Then

          Dim section_TaxSelfEmploymentVehicleName As New NonBreakingTextSection(_report.PageType)

          section_TaxSelfEmploymentVehicleName.AddParagraph(CaptionHelper.GetScreenControlCaption(46846, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
          section_TaxSelfEmploymentVehicleName.AddParagraph(result_TaxSelfEmploymentVehicle.Data.Rows(0).Field(Of String)(Silos.TaxSelfEmploymentVehicle.Fields.VehicleName), True)

          _report.AddSection(section_TaxSelfEmploymentVehicleName)

        End If

        If result_TaxSelfEmploymentVehicle.Data.Rows(0).Field(Of Date?)(Silos.TaxSelfEmploymentVehicle.Fields.CarServiceDate) IsNot Nothing Then

          Dim section_CarServiceDate As New NonBreakingTextSection(_report.PageType)

          section_CarServiceDate.AddParagraph(CaptionHelper.GetScreenControlCaption(46841, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
          ' .Value is safe because of the null check above, and the format writes a two-digit day,
          ' an abbreviated month name and a four-digit year.
          section_CarServiceDate.AddParagraph(result_TaxSelfEmploymentVehicle.Data.Rows(0).Field(Of Date?)(Silos.TaxSelfEmploymentVehicle.Fields.CarServiceDate).Value, True, , "{0:dd MMM yyyy}", , True)

          _report.AddSection(section_CarServiceDate)

        End If

        If result_TaxSelfEmploymentVehicle.Data.Rows(0).Field(Of Integer?)(Silos.TaxSelfEmploymentVehicle.Fields.BusinessMileageCount) IsNot Nothing Then

          Dim section_BusinessMileageCount As New NonBreakingTextSection(_report.PageType)

          section_BusinessMileageCount.AddParagraph(CaptionHelper.GetScreenControlCaption(46840, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
          ' "{0:n0}" adds group separators and no decimals, so 12345 prints as "12,345" under a
          ' culture that groups with commas.
          section_BusinessMileageCount.AddParagraph(result_TaxSelfEmploymentVehicle.Data.Rows(0).Field(Of Integer?)(Silos.TaxSelfEmploymentVehicle.Fields.BusinessMileageCount).Value, True, , "{0:n0}", True)

          _report.AddSection(section_BusinessMileageCount)

        End If

        If result_TaxSelfEmploymentVehicle.Data.Rows(0).Field(Of Integer?)(Silos.TaxSelfEmploymentVehicle.Fields.CommutingMileageCount) IsNot Nothing Then

          Dim section_CommutingMileageCount As New NonBreakingTextSection(_report.PageType)

          section_CommutingMileageCount.AddParagraph(CaptionHelper.GetScreenControlCaption(46842, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
          section_CommutingMileageCount.AddParagraph(result_TaxSelfEmploymentVehicle.Data.Rows(0).Field(Of Integer?)(Silos.TaxSelfEmploymentVehicle.Fields.CommutingMileageCount).Value, True, , "{0:n0}", True)

          _report.AddSection(section_CommutingMileageCount)

        End If

        ' This block reuses the same pattern for the personal mileage field, and the variable is
        ' scoped to this If, so the earlier commuting block's variable is not touched.
        If result_TaxSelfEmploymentVehicle.Data.Rows(0).Field(Of Integer?)(Silos.TaxSelfEmploymentVehicle.Fields.PersonalMileageCount) IsNot Nothing Then

          Dim section_CommutingMileageCount As New NonBreakingTextSection(_report.PageType)

          section_CommutingMileageCount.AddParagraph(CaptionHelper.GetScreenControlCaption(46843, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
          section_CommutingMileageCount.AddParagraph(result_TaxSelfEmploymentVehicle.Data.Rows(0).Field(Of Integer?)(Silos.TaxSelfEmploymentVehicle.Fields.PersonalMileageCount).Value, True, , "{0:n0}", True)

          _report.AddSection(section_CommutingMileageCount)

        End If

        ' A spacer follows every vehicle that was not skipped, including the last one.
        _report.AddVerticalSpacerSection(1)

        ' The rule line depends on the row's place in the list, not on which rows were printed, so
        ' a skipped last row still leaves a rule after the previous vehicle.
        If GeneralHelpers.IsNotLast(row) Then _report.AddVerticalLineSection()

      Next

    End Sub

    ''' <summary>
    ''' Adds the non-US self-employment answer, or a fallback line, under its own heading.
    ''' </summary>
    Private Sub TaxReturn_NonUSSelfEmployment()

      Dim result = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 19)
      If Not result.Success Then Throw New CacheItemException(result)

      If result.IsEmpty Then Exit Sub

      ' The heading comes before the answer check, so it is shown even when only "No answers
      ' provided" follows.
      _report.AddTextSection("Non-US Self-Employment Income", Nothing, AlignmentH.Left, AbstractBorderType.Light, True, , 10, Color.Black, Color.LightGray)

      Dim result_ResidentForDividendIncome = RENNONOR.DataLayer.TaxReturn_NonUSSelfEmployment.Get(_taxReturnID)
      If Not result_ResidentForDividendIncome.Success Then Throw New CacheItemException(result_ResidentForDividendIncome)
      ' This routine reads exactly one row for the return, and none or several rows throw.
      If Not result_ResidentForDividendIncome.IsSingleRow Then Throw New CacheItemException(result_ResidentForDividendIncome, True)

      ' The flag records whether an answer block was added, and it decides whether the fallback
      ' line is written.
      Dim AnswerFound As Boolean = False

      If result_ResidentForDividendIncome.Data.Rows(0).Field(Of Integer?)(Silos.TaxReturn_NonUSSelfEmployment.Fields.NonUSSelfEmploymentYNAnswerID) IsNot Nothing Then
        Dim section_NonUSSelfEmploymentIncome As New NonBreakingTextSection(_report.PageType)

        AnswerFound = True
        section_NonUSSelfEmploymentIncome.AddParagraph(CaptionHelper.GetScreenControlCaption(36828, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))

        ' The stored answer ID is turned into its display name by a second lookup, which must also
        ' return exactly one row.
        Dim result_YNAnswer = RENNONOR.DataLayer.YNAnswer.Get(False, result_ResidentForDividendIncome.Data.Rows(0).Field(Of Integer?)(Silos.TaxReturn_NonUSSelfEmployment.Fields.NonUSSelfEmploymentYNAnswerID))
        If Not result_YNAnswer.Success Then Throw New CacheItemException(result_YNAnswer)
        If Not result_YNAnswer.IsSingleRow Then Throw New CacheItemException(result_YNAnswer, True)

        section_NonUSSelfEmploymentIncome.AddParagraph(result_YNAnswer.Data.Rows(0).Field(Of String)(Silos.YNAnswer.Fields.YNAnswerName), True)
        _report.AddSection(section_NonUSSelfEmploymentIncome)

      End If

      ' The fallback is added only when the answer ID was null.
      If Not AnswerFound Then _report.AddTextSection("No answers provided")

      ' A trailing spacer is added whether or not an answer was found.
      _report.AddVerticalSpacerSection(1)

    End Sub

  End Class
End Namespace
