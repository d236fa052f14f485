' Part of the Fields class, holding its configuration as a read-only field.
Imports RalnoRo.WinForms

Namespace TaxReturn.Details
Partial Public Class Fields
    Implements Interfaces.IFields

#Region "Fields"

    ''' <summary>
    ''' Being ReadOnly, this can be assigned only in a constructor.
    ''' </summary>
    Private ReadOnly _cfg As Configuration


#End Region
End Class
End Namespace
