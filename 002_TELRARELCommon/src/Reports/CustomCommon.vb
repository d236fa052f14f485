Namespace Reports
	''' <summary>
	''' Shared header and footer builders for the report definitions.
	''' </summary>
	Friend Module CustomCommon

		''' <summary>
		''' Provides a custom TELRAREL header for reports
		''' </summary>
		''' <param name="titleText">The main title for the report</param>
		''' <param name="workflowTypeID">Options are 1 (Tax); _2 (Audit).</param>
		''' <param name="subTitleText">The date</param>
		''' <returns>A RalnoRo.Reporting.Models.HeaderProperties </returns>
		Friend Function StandardHeader(titleText As String, Optional workflowTypeID As Integer? = Nothing, Optional subTitleText As String = Nothing) As RalnoRo.Reporting.Models.HeaderProperties
			Dim scaleFactor As Decimal?
			Dim logoImage As Drawing.Bitmap
			' A null workflowTypeID makes the comparison Nothing, which If treats as False, so the
			' non-tax logo is used.
			Dim isTax = workflowTypeID = CInt(Constants.WorkflowType.US_Individual_Tax)

			' Both branches use a 0.33 scale, so only the logo differs.
			If isTax Then
				logoImage = Helpers.RENNONOR.ReportImage2
				scaleFactor = 0.33D
			Else
				logoImage = Helpers.RENNONOR.ReportImage
				scaleFactor = 0.33D
			End If

			' The header shows on the first page only.
			Return New RalnoRo.Reporting.Models.HeaderProperties() With {
			  .Logo = logoImage,
			  .TitleText = titleText,
			  .TitleFontSize = 13,
			  .SubTitleText = subTitleText,
			  .SubTitleFontSize = 10,
			  .HideSeparatorLine = False,
			  .LogoScaleFactor = scaleFactor,
			  .IsFirstPageOnly = True
			}

		End Function

		''' <summary>
		''' Provides a header for Ralnoro reports
		''' </summary>
		''' <param name="titleText">The main title for the report</param>
		''' <param name="subTitleText">The date</param>
		''' <returns>A RalnoRo.Reporting.Models.HeaderProperties </returns>
		Friend Function InternalReportingHeader(titleText As String, Optional subTitleText As String = Nothing) As RalnoRo.Reporting.Models.HeaderProperties

			' Internal reports use the application image at scale 0.6 rather than a firm logo.
			Return New RalnoRo.Reporting.Models.HeaderProperties() With {
			  .Logo = Helpers.RENNONOR.ApplicationImage,
			  .TitleText = titleText,
			  .TitleFontSize = 13,
			  .SubTitleText = subTitleText,
			  .SubTitleFontSize = 10,
			  .HideSeparatorLine = False,
			  .LogoScaleFactor = 0.6D,
			  .IsFirstPageOnly = True
			}

		End Function

		''' <summary>
		''' The footer text is empty, so only the run time from SysDateTime is supplied.
		''' </summary>
		Public Function StandardFooter() As RalnoRo.Reporting.Models.FooterProperties

			Dim s As String = String.Empty

			Return New RalnoRo.Reporting.Models.FooterProperties() With {
			  .RunDateTime = Helpers.RENNONOR.SysDateTime,
			  .FooterText = s
			}

		End Function

	End Module
End Namespace
