Namespace Reports.SQLTimeoutAlert.Template

	''' <summary>
	''' PDF attached to the SQL timeout alert email: the alert text and, on Azure, the database level
	''' line in the colour the job chose (red when elevated).
	''' </summary>
	Public Class Report
		Implements RalnoRo.Reporting.Interfaces.IReport

		Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport
		Private ReadOnly _reportTitle As String
		Private ReadOnly _timeoutAlertFullText As String
		Private ReadOnly _azureLevelText As String
		Private ReadOnly _azureLevelTextColour As Drawing.Color
		Public ReadOnly Property DocumentFileName As String Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName

		Sub New(timeoutAlertFullText As String, azureLevelText As String, azureLevelTextColour As Drawing.Color)
			_timeoutAlertFullText = timeoutAlertFullText
			_azureLevelText = azureLevelText
			_azureLevelTextColour = azureLevelTextColour
			_reportTitle = "SQL Timeout Alert"
			_DocumentFileName = _reportTitle
		End Sub

		Public Function GenerateReport() As RalnoRo.Reporting.Rendering.RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport
			_report = New RalnoRo.Reporting.Rendering.RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Portrait, Nothing)
			HeaderFooterSection()
			AlertSection()
			Return _report
		End Function

		''' <summary>
		''' Standard Header and Footer
		''' </summary>
		Private Sub HeaderFooterSection()
			_report.AddHeaderSection(InternalReportingHeader(_reportTitle))
			_report.AddFooterSection(GenericFooter(Nothing))
		End Sub

		''' <summary>
		''' The alert text, then the Azure level line when the job set one (outside Azure it stays
		''' Nothing and the line is left out).
		''' </summary>
		Private Sub AlertSection()
			_report.AddTextSection(_timeoutAlertFullText, fontSize:=10, spacerType:=RalnoRo.Reporting.Constants.SpacerType.Medium)
			If _azureLevelText IsNot Nothing Then
				_report.AddTextSection(_azureLevelText, bold:=True, fontSize:=10, fontColor:=_azureLevelTextColour)
			End If
		End Sub

	End Class

End Namespace
