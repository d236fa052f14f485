' After initialisation, sets TSJTypeIDComboBox to 1 when TaxGiftID has no value and
' InclSpouse_IsNo is true, and reports success whether or not it changed anything.
Option Explicit On
Option Infer Off
Option Strict On

Imports TELRAREL.Common.Structures

Namespace TaxGift_FromCorp.Editor

	Public Class CustomMethods
		Inherits RalnoRo.WinForms.Base.CustomMethods

		Private ReadOnly _cfg As Configuration
		Friend Sub New(config As Configuration)
			_cfg = config
		End Sub

		Friend Function PostInitialise() As ICustomMethodResult
			With _cfg.Fields
				If Not .TaxGiftID.HasValue AndAlso .InclSpouse_IsNo = True Then
					' When TaxGiftID has a value, the combo box selection is left as loaded.
					.TSJTypeIDComboBox.SelectedValue = 1
				End If
			End With
			Return New CustomMethodSuccess()
		End Function

	End Class

End Namespace
