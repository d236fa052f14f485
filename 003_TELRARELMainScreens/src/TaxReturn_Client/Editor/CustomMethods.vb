' Save hooks for a tax return's client: before saving, the names on screen are compared with the
' stored client record and, on a mismatch, the user is asked whether to update the profile name.
' The answer goes into Fields.IsUpdateName, which Main_PostSave reads to decide whether to run
' Client_UpdateName, so the flag only has effect if Main_PreSave ran first in the same save.
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Base

Namespace TaxReturn_Client.Editor
    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        Private ReadOnly _cfg As Configuration

        Friend Sub New(ByVal config As Configuration)
            Me._cfg = config
        End Sub

        Friend Function Main_PreSave(ByVal sender As Object, ByVal e As System.EventArgs) As ICustomMethodResult
            Dim f = Me._cfg.Fields
            ' A failed load and a result that is not exactly one row each return their own error
            ' type, naming this method.
            Dim clientCache As CacheItem = RENNONOR.DataLayer.Client.Get(f.ClientID, Nothing)
            If Not clientCache.Success Then
                Return New CustomMethodError(clientCache,
                    "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Custom\TaxReturn_Client.Editor\CustomMethods.vb",
                    "Main_PreSave")

            ElseIf Not clientCache.IsSingleRow Then
                Return New CustomMethodSingleRowDataError(clientCache,
                    "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Custom\TaxReturn_Client.Editor\CustomMethods.vb",
                    "Main_PreSave")

            ElseIf ExactMatch(f.FirstNameTextBox.Value, clientCache.Data.Rows(0).Field(Of String)(Silos.Client.Fields.FIRSTNAME)) _
                AndAlso ExactMatch(f.MiddleNameTextBox.Value, clientCache.Data.Rows(0).Field(Of String)(Silos.Client.Fields.MIDDLENAME)) _
                AndAlso ExactMatch(f.LastNameTextBox.Value, clientCache.Data.Rows(0).Field(Of String)(Silos.Client.Fields.LASTNAME)) Then
                ' Only when all three names match under ExactMatch is the prompt skipped;
                ' IsUpdateName then keeps whatever value it already held.
                Return New CustomMethodSuccess()
            Else
                ' Either answer returns success, so the save is not blocked; only the flag
                ' differs.
                Dim dr = RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo("The name does not match your profile name. Would you like update your profile name?",
                    False)

                ' The answer sets the flag: Yes to True, No to False.
                f.IsUpdateName = (dr = DialogResult.Yes)

                Return New CustomMethodSuccess
            End If


        End Function

        Friend Function Main_PostSave(ByVal sender As Object, ByVal e As System.EventArgs, ByVal isTabSuccess As Boolean) As ICustomMethodResult
            Dim f As Fields = Me._cfg.Fields
            ' An unset flag counts as False, so nothing is updated; the update is keyed by
            ' TaxReturnID rather than ClientID.
            If f.IsUpdateName.GetValueOrDefault Then
                Dim applyToClientResult As ProcResult = RENNONOR.DataLayer.Client_UpdateName.Execute(f.TaxReturnID, Nothing, Nothing)
                If Not applyToClientResult.Success Then
                    Return New CustomMethodError(applyToClientResult,
                        "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Custom\TaxReturn_Client.Editor\CustomMethods.vb",
                        "Main_PostSave")

                End If
            End If

            Return New CustomMethodSuccess()
        End Function
    End Class
End Namespace
