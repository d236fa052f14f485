Imports System.Globalization

Namespace Helpers.FileImportHelper.Base
    Partial Public MustInherit Class FileImportHelper

        ''' <summary>
        ''' True when value reads as a number in the current culture with the given styles (e.g.
        ''' AllowDecimalPoint for a rate, Integer for a whole number).
        ''' </summary>
        Protected Shared Function IsNumeric(value As String, styles As NumberStyles) As Boolean
            Dim result As Decimal
            Return Decimal.TryParse(value, styles, CultureInfo.CurrentCulture, result)
        End Function

    End Class
End Namespace
