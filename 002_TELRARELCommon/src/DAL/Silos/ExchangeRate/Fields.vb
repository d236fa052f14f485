' Holds the ExchangeRate column names as public module-level strings, so any caller can look up a
' silo column by name without repeating the literal text.
Namespace DAL.Silos.ExchangeRate
''' <summary>
''' Column names of the ExchangeRate data silo
''' </summary>
Public Module Fields
    ''' <summary>
    ''' CacheItem.ApplyLinq reads this column and CURRENCYID as nullable integers, so each row's
    ''' value must be an integer or DBNull.
    ''' </summary>
    Public CALENDARYEAR As String = "CALENDARYEAR"
    Public CURRENCYID As String = "CURRENCYID"
    Public EXCHANGERATE As String = "EXCHANGERATE"
    Public EXCHANGERATEID As String = "EXCHANGERATEID"
    Public ISNOTUSD As String = "ISNOTUSD"
    Public TREASURYEXCHANGERATE As String = "TREASURYEXCHANGERATE"
    Public EXCHANGERATESOURCEID As String = "EXCHANGERATESOURCEID"
    Public LASTUPDATEDTEXT As String = "LASTUPDATEDTEXT"
    Public LASTUPDATEDDATEFROM As String = "LASTUPDATEDDATEFROM"
    Public FILTEREXCHANGERATESOURCEID As String = "FILTEREXCHANGERATESOURCEID"
    Public TREASURYEXCHANGERATESOURCEID As String = "TREASURYEXCHANGERATESOURCEID"
End Module
End Namespace
