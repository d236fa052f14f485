' Keys for a main tab holding two grids, one for IRS payments and one for state payments, each
' with an add button on the main tab and an edit button on the grid.
Namespace TaxReturn_USTaxPaid.Editor

Module Constants 'Global to the Form

    Public Const TAB_MAIN As String = "Main"
    Public Const TAXPAYMENT_IRSGRID As String = "TaxPayment_IRSGrid"
    Public Const TAXPAYMENT_USSTATEGRID As String = "TaxPayment_USStateGrid"

    Public Const MAIN_ADDTAXPAYMENT_USSTATEBUTTON As String = "MAIN_ADDTAXPAYMENT_USSTATEBUTTON"
    Public Const MAIN_ADDTAXPAYMENT_IRSBUTTON As String = "MAIN_ADDTAXPAYMENT_IRSBUTTON"
    ''' <summary>
    ''' Prefixed with the uppercased TAXPAYMENT_IRSGRID value: "TaxPayment_IRSGrid" becomes
    ''' TAXPAYMENT_IRSGRID_, followed by the button name.
    ''' </summary>
    Public Const TAXPAYMENT_IRSGRID_EDITTAXPAYMENT_IRSBUTTON As String = "TAXPAYMENT_IRSGRID_EDITTAXPAYMENT_IRSBUTTON"
    ''' <summary>
    ''' Built the same way from TAXPAYMENT_USSTATEGRID, whose value "TaxPayment_USStateGrid"
    ''' upper-cases to this prefix.
    ''' </summary>
    Public Const TAXPAYMENT_USSTATEGRID_EDITTAXPAYMENT_USSTATEBUTTON As String = "TAXPAYMENT_USSTATEGRID_EDITTAXPAYMENT_USSTATEBUTTON"

End Module
End Namespace
