' Copies the selected parent project's complexity into the complexity combo box, or clears it when
' no parent is selected, and reports lookup failures as error results.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace Project.Editor

  Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

#Region " Private and Friend Declarations "

    Private ReadOnly _cfg As Configuration

    Friend Sub New(ByVal Config As Configuration)

      _cfg = Config

    End Sub

#End Region

    Friend Function ParentProjectIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs) As ICustomMethodResult

      With _cfg.Fields

        If .ParentProjectIDComboBox.SelectedValue.HasValue Then

          Dim Result As CacheItem = RENNONOR.DataLayer.Project_SimpleList.Get(.ParentProjectIDComboBox.SelectedValue, Nothing, False, False)

          ' If the lookup fails or does not return exactly one row, an error result is returned
          ' and the complexity selection is left unchanged.
          If Not Result.Success Then

            Return New CustomMethodError(Result)

          ElseIf Not Result.IsSingleRow Then

            Return New CustomMethodSingleRowDataError(Result)

          Else

            ' The complexity column is read as a nullable integer, so an empty value passes
            ' through as Nothing instead of failing the conversion.
            .ProjectComplexityIDComboBox.SelectedValue = Result.Data.Rows(0).Field(Of Integer?)(Project_SimpleList.Fields.PROJECTCOMPLEXITYID)

          End If

        Else

          .ProjectComplexityIDComboBox.SelectedValue = Nothing

        End If

      End With

      Return New CustomMethodSuccess()

    End Function

  End Class

End Namespace
