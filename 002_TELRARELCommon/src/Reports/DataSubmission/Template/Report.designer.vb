Namespace Reports.DataSubmission.Template
Partial Public Class Report
    Implements RalnoRo.Reporting.Interfaces.IReport

    Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport

    Private ReadOnly _taxReturnID As Integer?
    Private ReadOnly _clientID As Integer?
    Private ReadOnly _inclSpouse_IsYes As Boolean
    Private ReadOnly _taxReturnTypeID As Integer?
    Private ReadOnly _workflowTypeID As Integer?
    Private ReadOnly _taxYear As Integer?

    Private Sub TaxReturn_CorrespondenceAddress()
        Dim dr As DAL.Framework.CacheItem = Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 76, Nothing)
        If Not dr.Success Then
            Throw New Structures.CacheItemException(dr, False, False)
        End If
        If Not dr.IsEmpty Then
            _report.AddTextSection("IRS Correspondence Address", , , , True, , 10, System.Drawing.Color.Black, System.Drawing.Color.LightGray)
            Dim IsSectionCreated As Boolean

            'Single Row
            Dim local As DAL.Framework.CacheItem = Helpers.RENNONOR.DataLayer.TaxReturn_CorrespondenceAddress.Get(_taxReturnID, Nothing)
            If Not local.Success Then
                Throw New Structures.CacheItemException(local, False, False)
            End If
            If Not local.IsSingleRow Then
                Throw New Structures.CacheItemException(local, True, False)
            End If
            If Not ((local.Data).Rows(0)).Field(Of Integer?)(DAL.Silos.TaxReturn_CorrespondenceAddress.Fields.CORRESPONDENCEADDRESSYNANSWERID) Is Nothing Then
                Dim nbts As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)
                IsSectionCreated = True
                nbts.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(44585, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False)
                'Single Row
                Dim ynAnswer As DAL.Framework.CacheItem = Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, ((local.Data).Rows(0)).Field(Of Integer?)(DAL.Silos.TaxReturn_CorrespondenceAddress.Fields.CORRESPONDENCEADDRESSYNANSWERID), False, Nothing)
                If Not ynAnswer.Success Then
                    Throw New Structures.CacheItemException(ynAnswer, False, False)
                End If
                If Not ynAnswer.IsSingleRow Then
                    Throw New Structures.CacheItemException(ynAnswer, True, False)
                End If
                nbts.AddParagraph(((ynAnswer.Data).Rows(0)).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True)
                _report.AddSection(nbts)
            End If
            If Not ((local.Data).Rows(0)).Field(Of String)(DAL.Silos.TaxReturn_CorrespondenceAddress.Fields.CORRESPONDENCEAPARTMENTNO) Is Nothing Then
                Dim nbts As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)
                IsSectionCreated = True
                nbts.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(49748, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False)
                nbts.AddParagraph(((local.Data).Rows(0)).Field(Of String)(DAL.Silos.TaxReturn_CorrespondenceAddress.Fields.CORRESPONDENCEAPARTMENTNO), True)
                _report.AddSection(nbts)
            End If
            If Not ((local.Data).Rows(0)).Field(Of String)(DAL.Silos.TaxReturn_CorrespondenceAddress.Fields.CORRESPONDENCESTREETADDRESS) Is Nothing Then
                Dim nbts As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)
                IsSectionCreated = True
                nbts.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(36930, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False)
                nbts.AddParagraph(((local.Data).Rows(0)).Field(Of String)(DAL.Silos.TaxReturn_CorrespondenceAddress.Fields.CORRESPONDENCESTREETADDRESS), True)
                _report.AddSection(nbts)
            End If
            If Not ((local.Data).Rows(0)).Field(Of String)(DAL.Silos.TaxReturn_CorrespondenceAddress.Fields.CORRESPONDENCETOWN) Is Nothing Then
                Dim nbts As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)
                IsSectionCreated = True
                nbts.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(36936, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False)
                nbts.AddParagraph(((local.Data).Rows(0)).Field(Of String)(DAL.Silos.TaxReturn_CorrespondenceAddress.Fields.CORRESPONDENCETOWN), True)
                _report.AddSection(nbts)
            End If
            If Not ((local.Data).Rows(0)).Field(Of Integer?)(DAL.Silos.TaxReturn_CorrespondenceAddress.Fields.CORRESPONDENCECOUNTRYID) Is Nothing Then
                Dim nbts As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)
                IsSectionCreated = True
                nbts.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(36933, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False)
                'Single Row
                Dim country As DAL.Framework.CacheItem = Helpers.RENNONOR.DataLayer.Country.Get(((local.Data).Rows(0)).Field(Of Integer?)(DAL.Silos.TaxReturn_CorrespondenceAddress.Fields.CORRESPONDENCECOUNTRYID), False, False, False, Nothing)
                If Not country.Success Then
                    Throw New Structures.CacheItemException(country, False, False)
                End If
                If Not country.IsSingleRow Then
                    Throw New Structures.CacheItemException(country, True, False)
                End If
                nbts.AddParagraph(((country.Data).Rows(0)).Field(Of String)(DAL.Silos.Country.Fields.COUNTRYNAME), True)
                _report.AddSection(nbts)
            End If
            If Not ((local.Data).Rows(0)).Field(Of String)(DAL.Silos.TaxReturn_CorrespondenceAddress.Fields.CORRESPONDENCECOUNTY) Is Nothing Then
                Dim nbts As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)
                IsSectionCreated = True
                nbts.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(36934, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False)
                nbts.AddParagraph(((local.Data).Rows(0)).Field(Of String)(DAL.Silos.TaxReturn_CorrespondenceAddress.Fields.CORRESPONDENCECOUNTY), True)
                _report.AddSection(nbts)
            End If
            If Not ((local.Data).Rows(0)).Field(Of Integer?)(DAL.Silos.TaxReturn_CorrespondenceAddress.Fields.CORRESPONDENCEUSSTATEID) Is Nothing Then
                Dim nbts As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)
                IsSectionCreated = True
                nbts.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(37656, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False)
                'Single Row
                Dim usState As DAL.Framework.CacheItem = Helpers.RENNONOR.DataLayer.USState.Get(((local.Data).Rows(0)).Field(Of Integer?)(DAL.Silos.TaxReturn_CorrespondenceAddress.Fields.CORRESPONDENCEUSSTATEID), False, Nothing)
                If Not usState.Success Then
                    Throw New Structures.CacheItemException(usState, False, False)
                End If
                If Not usState.IsSingleRow Then
                    Throw New Structures.CacheItemException(usState, True, False)
                End If
                nbts.AddParagraph(((usState.Data).Rows(0)).Field(Of String)(DAL.Silos.USState.Fields.USSTATENAME), True)
                _report.AddSection(nbts)
            End If
            If Not ((local.Data).Rows(0)).Field(Of String)(DAL.Silos.TaxReturn_CorrespondenceAddress.Fields.CORRESPONDENCEPOSTCODE) Is Nothing Then
                Dim nbts As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)
                IsSectionCreated = True
                nbts.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(36935, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False)
                nbts.AddParagraph(((local.Data).Rows(0)).Field(Of String)(DAL.Silos.TaxReturn_CorrespondenceAddress.Fields.CORRESPONDENCEPOSTCODE), True)
                _report.AddSection(nbts)
            End If
            If Not IsSectionCreated Then
                _report.AddTextSection("No answers provided")
            End If
            _report.AddVerticalSpacerSection()
        End If
    End Sub

End Class
End Namespace
