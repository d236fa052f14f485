' Supplies custom handlers for the tax return details screen, each reading state through the
' shared Configuration's Fields and returning an ICustomMethodResult for success, a data error or
' a validation message. PostRefresh reloads the return to label the files button with its count.
' The pre-navigation handler gates marking a return ready for CCH. The complexity handler compares
' complexity names across a configuration refresh and reports the result in a message box.
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings

Namespace TaxReturn.Details

  Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    ''' <summary>
    ''' Shared with the screen: every handler reads its Fields, and the complexity handler also
    ''' refreshes it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Friend Sub New(config As Configuration)
      _cfg = config
    End Sub


    Friend Function PostRefresh() As TELRAREL.Common.Structures.ICustomMethodResult

      Dim flds As Fields = _cfg.Fields

      Dim r As DAL.Framework.CacheItem = RENNONOR.DataLayer.TaxReturn.Get(flds.TaxReturnID)
      ' A failed or non-single-row lookup returns an error result before the caption is touched.
      If Not r.Success Then Return New Structures.CustomMethodError(r)
      If Not r.IsSingleRow Then Return New Structures.CustomMethodSingleRowDataError(r)

      Dim fileCount As Integer? = r.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn.Fields.TAXRETURNFILECOUNT)
      If fileCount.HasValue Then
        ' A count of 3 gives "Files (3) >>", while a null count restores the default caption.
        flds.EditTaxReturnFileButton.Caption = $"Files ({fileCount}) >>"
      Else
        flds.EditTaxReturnFileButton.ResetCaption()
      End If

      Return New Structures.CustomMethodSuccess

    End Function


    Friend Function MAIN_MARKASREADYTOSENDTOCCHBUTTON_PreNav(sender As Object, e As EventArgs) As TELRAREL.Common.Structures.ICustomMethodResult

      Dim flds As Fields = _cfg.Fields
      ' The checks run in order, and the first one to fail returns its message and blocks
      ' navigation.
      If flds.HasNotExportProjectLastYear AndAlso flds.HasProformaData = False Then
        Return New Structures.CustomMethodValidation("This TDO is not eligible to send to CCH. The client has not used proforma data but a 1040 project exists for last year.")
      End If

      ' Any other database ID is refused unless the office is a training office.
      If WFSV.CurrentUser.DatabaseID <> 172 AndAlso flds.IsTrainingOffice = False Then
        Return New Structures.CustomMethodValidation("Only the live database can export a non-training office TDO")
      End If

      Return New Structures.CustomMethodSuccess

    End Function

    Friend Function TaxReturnComplexity_PostRefresh(sender As Object, e As EventArgs) As TELRAREL.Common.Structures.ICustomMethodResult

      Dim f As Fields = _cfg.Fields
      Dim prevComplexity As String = Nothing
      If f.PrevProjectComplexityID.HasValue Then
        Dim ci = RENNONOR.DataLayer.ProjectComplexity.Get(f.PrevProjectComplexityID)
        If Not ci.Success Then Return New Structures.CustomMethodError(ci)
        If Not ci.IsSingleRow Then Return New Structures.CustomMethodSingleRowDataError(ci)

        prevComplexity = ci.Data.Rows(0).Field(Of String)(DAL.Silos.ProjectComplexity.Fields.PROJECTCOMPLEXITYNAME)
      End If

      ' The previous name is read before this refresh and the new one after, so the two can
      ' differ.
      _cfg.Refresh()

      Dim newComplexity As String = Nothing
      If f.ProjectComplexityID.HasValue Then
        Dim ci = RENNONOR.DataLayer.ProjectComplexity.Get(f.ProjectComplexityID)
        If Not ci.Success Then Return New Structures.CustomMethodError(ci)
        If Not ci.IsSingleRow Then Return New Structures.CustomMethodSingleRowDataError(ci)

        newComplexity = ci.Data.Rows(0).Field(Of String)(DAL.Silos.ProjectComplexity.Fields.PROJECTCOMPLEXITYNAME)
      End If

      ' A change from "Low" to "High" is reported as a change. With no previous name, or an
      ' unchanged one, only the current name is shown.
      If prevComplexity IsNot Nothing AndAlso prevComplexity <> newComplexity Then
        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"Assessment of Project Complexity changed from '{prevComplexity}' to '{newComplexity}'")
      ElseIf newComplexity IsNot Nothing Then
        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"Assessment of Project Complexity '{newComplexity}'")
      End If

      Return New Structures.CustomMethodSuccess

    End Function

  End Class

End Namespace
