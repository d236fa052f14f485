' Splits a colon-separated return identifier once, at construction, into tax year, client id and
' version, and keeps the raw string alongside them.
Namespace Helpers.CCHAxcess.Models

    Public Class CCHReturnID
        Public ReadOnly Property ReturnID As String
        Public ReadOnly Property TaxYear As Integer
        Public ReadOnly Property ClientID As String
        Public ReadOnly Property ReturnVersion As Integer

        Public Sub New(returnID As String)
            Me.ReturnID = returnID
            ' Needs at least three colon-separated parts, at least four leading digits in the
            ' first part, and a digit as the second character of the third part, or the indexing
            ' or CInt throws. For example "2021X:C100:V3" gives TaxYear 2021, ClientID "C100" and
            ' ReturnVersion 3, and only that one character is read, so "V12" gives 1.
            Dim rid() As String = returnID.Split(":")
            Me.TaxYear = CInt(rid(0).Substring(0, 4))
            Me.ClientID = rid(1)
            Me.ReturnVersion = CInt(rid(2).Substring(1, 1))
        End Sub

    End Class

End Namespace
