' Holds column-name strings for tax-period result rows.
Option Explicit On
Option Strict On


Namespace DAL.Silos.TaxPeriod

Public Module Fields

	Public TAXPERIODID As String = "TAXPERIODID"
	Public TAXPERIODNAME As String = "TAXPERIODNAME"

End Module

End Namespace
