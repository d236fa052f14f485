' Collects readable field changes for a change log. Compare is called once per field with the new
' and previous values. Each difference worth recording is appended as 'Caption: old > new' or as a
' single value, depending on whether the helper was built for an edit, a delete, a process or none
' of these. ChangeText joins the lines with blank lines between them.
Imports TELRAREL.Common.Structures

Namespace DAL.Helpers
Friend Class ChangeLogHelper
    Friend ReadOnly Property HasChanges As Boolean
        Get
            Return _changeList.Count > 0
        End Get
    End Property

    Friend ReadOnly Property ChangeText As String
        Get
            Return String.Join(vbNewLine & vbNewLine, _changeList)
        End Get
    End Property

    Private ReadOnly _isEdit As Boolean
    Private ReadOnly _isDelete As Boolean
    Private ReadOnly _isProcess As Boolean

    Private Const BLANKCAPTION As String = "*"
    Private ReadOnly _changeList As List(Of String)

    Friend Sub New(Optional isEdit As Boolean = False, Optional isDelete As Boolean = False, Optional isProcess As Boolean = False)
        _isEdit = isEdit
        _isDelete = isDelete
        _isProcess = isProcess

        _changeList = New List(Of String)
    End Sub

    Friend Sub Compare(Of T)(caption As String,
        Optional value As T = Nothing,
        Optional prevValue As T = Nothing,
        Optional displayValue As String = Nothing,
        Optional prevDisplayValue As String = Nothing,
        Optional isDateOnlyField As Boolean = False)

        ' Quotes are decided before values are rewritten, so string values, and any call given
        ' display text, are shown in single quotes.
        Dim quote As String = If(displayValue IsNot Nothing OrElse prevDisplayValue IsNot Nothing OrElse GetType(T) Is GetType(String), "'", "")
        Dim prevQuote As String = quote

        If GetType(T) Is GetType(String) Then
            ' For strings, a new value equal to '*' and a previous empty string both count as no
            ' value.
            If Not value Is Nothing AndAlso value.ToString = BLANKCAPTION Then
                value = Nothing
            End If
            If Not prevValue Is Nothing AndAlso prevValue.ToString = String.Empty Then
                prevValue = Nothing
            End If
        End If

        If GetType(T) Is GetType(Date?) Then
            ' Only date-only fields get 'dd MMM yyyy' text; other dates fall back to their
            ' ToString form below.
            If isDateOnlyField Then
                If value IsNot Nothing Then
                    displayValue = Convert.ToDateTime(value).ToString("dd MMM yyyy")
                End If
                If prevValue IsNot Nothing Then
                    prevDisplayValue = Convert.ToDateTime(prevValue).ToString("dd MMM yyyy")
                End If
            End If
        End If

        Dim valuePresent As Boolean = value IsNot Nothing
        Dim previousPresent As Boolean = prevValue IsNot Nothing
        ' A line is written when deleting with a previous value, when not editing and a value
        ' exists, when only one side exists, or when both exist and differ. Outside edit mode,
        ' even unchanged values are therefore recorded.
        If (_isDelete And previousPresent) _
            OrElse (Not _isEdit And valuePresent) _
            OrElse (valuePresent And Not previousPresent) _
            OrElse (Not valuePresent And previousPresent) _
            OrElse (valuePresent AndAlso Not value.Equals(prevValue)) Then

            If displayValue Is Nothing Then displayValue = value?.ToString
            If prevDisplayValue Is Nothing Then prevDisplayValue = prevValue?.ToString

            ' A missing side is shown as an unquoted BLANK, e.g. an edit from nothing to 5 gives
            ' 'Qty: BLANK > 5'.
            If String.IsNullOrEmpty(displayValue) AndAlso
                Not String.IsNullOrEmpty(prevDisplayValue) Then
                displayValue = "BLANK"
                quote = Nothing
            End If

            If String.IsNullOrEmpty(prevDisplayValue) AndAlso
                Not String.IsNullOrEmpty(displayValue) Then
                prevDisplayValue = "BLANK"
                prevQuote = Nothing
            End If

            ' Delete takes priority over edit if both flags are set, and process gives the same
            ' single-value line as the default case.
            If _isDelete Then
                _changeList.Add($"{caption}: {prevQuote}{prevDisplayValue}{prevQuote}")
            ElseIf _isEdit Then
                _changeList.Add($"{caption}: {prevQuote}{prevDisplayValue}{prevQuote} > {quote}{displayValue}{quote}")
            ElseIf _isProcess Then
                _changeList.Add($"{caption}: {quote}{displayValue}{quote}")
            Else
                _changeList.Add($"{caption}: {quote}{displayValue}{quote}")
            End If
        End If
    End Sub
End Class
End Namespace
