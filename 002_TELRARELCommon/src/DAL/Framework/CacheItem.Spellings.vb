Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.Structures

Namespace DAL.Framework
Partial Public Class CacheItem

    ''' <summary>
    ''' GetSingleValue with exceptionOnNull:=True: a null column is an error too.
    ''' </summary>
    Public Function GetSingleValue(Of T)(fieldName As String, exceptionOnNull As Boolean?) As T
        If exceptionOnNull.GetValueOrDefault AndAlso Success AndAlso IsSingleRow AndAlso MasterData.Rows(0).IsNull(fieldName) Then
            Throw New ScreenDataException($"'{fieldName}' of the '{RootDisplayName}' record has no value", False, False, Nothing, ParameterText)
        End If
        Return GetSingleValue(Of T)(fieldName)
    End Function

    ''' <summary>
    ''' GetSingleValue with allowNulls:=True: a null column gives the default of T (e.g. False).
    ''' </summary>
    Public Function GetSingleValue(Of T)(fieldName As String, allowNulls As Boolean?, Optional isValidateSingleRow As Boolean = True) As T
        If allowNulls.GetValueOrDefault AndAlso Success AndAlso IsSingleRow AndAlso MasterData.Rows(0).IsNull(fieldName) Then
            Return Nothing
        End If
        Return GetSingleValue(Of T)(fieldName, isValidateSingleRow)
    End Function

    ''' <summary>
    ''' GetSingleValue without a type: the value as Object (Nothing for a null column).
    ''' </summary>
    Public Function GetSingleValue(fieldName As String, Optional isValidateSingleRow As Boolean = True) As Object
        Return GetSingleValue(Of Object)(fieldName, isValidateSingleRow)
    End Function

    ''' <summary>
    ''' A trace line about this item (e.g. why a screen drops it).
    ''' </summary>
    Public Sub Log(message As String)
        TELRAREL.Common.Helpers.GeneralHelpers.LogError(EventName, Enums.ErrorType.Trace, errorText:=$"CacheItemID {CacheItemID}: {message}")
    End Sub

End Class
End Namespace
