' A cache entry, keyed by an optional tax return ID, that builds the SQL parameter for its fetch
' and can produce a per-user filtered copy of its cached rows. ApplyLinq copies the entry's cache
' settings into a new instance. When a web user ID is given, it looks up that user's permitted
' client IDs from row-security data and keeps only the rows whose CLIENTID is in that set or is
' null. Without a user ID, the whole table is copied. The Fields module supplies the column names
' used by the filter.
#Region " Imports "

Imports System.Linq
Imports Microsoft.Data

Imports TELRAREL.Common.DAL.Framework.CacheItem

#End Region

Namespace DAL.Silos.TaxReturn_IRSConsent2

  Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region " Fields "

    Private _TaxReturnID As Integer?

#End Region

#Region " Properties "

    Public Property TaxReturnID As Integer?
      Get
        Return _TaxReturnID
      End Get
      Set(value As Integer?)
        _TaxReturnID = value
      End Set
    End Property

#End Region

#Region " DB Interaction Properties "

    ''' <summary>
    ''' Built fresh on each read, passing TaxReturnID, even when it is Nothing, as an input Int
    ''' parameter named "TaxReturnID".
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        Return New List(Of SqlClient.SqlParameter) From {
          Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, Me.TaxReturnID)
        }
      End Get
    End Property

    ''' <summary>
    ''' Holds the same parameters as SQLParameters, gathered into a separate list.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim sqlParams As New List(Of SqlClient.SqlParameter)
        sqlParams.AddRange(SQLParameters)

        Return sqlParams
      End Get
    End Property

#End Region

#Region " Constructors "

    Public Sub New()
      MyBase.New()

    End Sub

    Public Sub New(TaxReturnID As Integer?)
      MyBase.New()

      Me.TaxReturnID = TaxReturnID

    End Sub

#End Region

#Region " Linq Functions "

    Public Function ApplyLinq(WebUID As Integer?) As CacheItem

      ' The new entry keeps this entry's key and cache settings, and its MasterData is filled
      ' below with a new table rather than this entry's own.
      Dim LinqCache As New CacheItem(Me.TaxReturnID) With
       {
         .CacheItemID = Me.CacheItemID,
         .CacheExpiryMins = Me.CacheExpiryMins,
         .ExpiryDateTime = Me.ExpiryDateTime,
         .ProcName = Me.ProcName,
         .RootName = Me.RootName,
         .RootDisplayName = Me.RootDisplayName,
         .IsMaxRows = Me.IsMaxRows
       }

#Region " Linq Declarations"

      ' Stays empty when WebUID is Nothing, in which case the row filter is never applied.
      Dim LinqClientList As New List(Of Integer?)

#End Region

      ' Linq Declarations

      If WebUID.HasValue Then LinqClientList = TELRAREL.Common.Helpers.GeneralHelpers.DistinctValues(Of Integer?)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)

#Region " Linq Subroutines "

      ' Rows with a null CLIENTID always pass. For example, with permitted clients {5, 7}, a row
      ' with CLIENTID 5 is kept, 9 is dropped and null is kept.
      Dim LinqSubCompare = Function(row As DataRow) As Boolean

                             If WebUID.HasValue Then
                               If row.Field(Of Integer?)(Fields.CLIENTID).HasValue Then
                                 Return LinqClientList.Contains(row.Field(Of Integer?)(Fields.CLIENTID))
                               End If
                             End If

                             Return True
                           End Function

#End Region

      ' Apply Linq Commands
      If WebUID.HasValue Then

        Dim DataRows As IEnumerable(Of DataRow)

        Try
          DataRows = From row As DataRow
                     In MasterData
                     Where LinqSubCompare(row)
                     Select row
        Catch ex As Exception

          Throw New Exception("Linq filtering exception for TaxReturn_IRSConsent2", ex)

        End Try

        ' CopyToDataTable throws on an empty sequence, so when nothing matches, Clone is used
        ' instead to give an empty table with the same columns.
        If DataRows IsNot Nothing AndAlso DataRows.Count > 0 Then
          LinqCache.MasterData = DataRows.CopyToDataTable()
        Else
          LinqCache.MasterData = MasterData.Clone()
        End If

      Else

        ' Copy duplicates both the schema and the rows, so the result does not share this entry's
        ' table.
        LinqCache.MasterData = MasterData.Copy()

      End If

      Return LinqCache

    End Function

#End Region

  End Class

  ''' <summary>
  ''' Column names of the cached data; ApplyLinq filters on CLIENTID.
  ''' </summary>
  Public Module Fields

    Public CLIENTID As String = "CLIENTID"
    Public IRSCONSENT2DATETIME As String = "IRSCONSENT2DATETIME"
    Public IRSCONSENT2FIRSTNAME As String = "IRSCONSENT2FIRSTNAME"
    Public IRSCONSENT2LASTNAME As String = "IRSCONSENT2LASTNAME"
    Public IRSCONSENT2YNANSWERID As String = "IRSCONSENT2YNANSWERID"
    Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
    Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
    Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
    Public WINSCREENID As String = "WINSCREENID"
    Public VERSIONNO As String = "VERSIONNO"
    Public HASCONSENT As String = "HASCONSENT"

  End Module

End Namespace
