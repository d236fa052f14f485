Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers.ParameterHelper
Imports TELRAREL.Common.DAL.Silos.Fields
Imports TELRAREL.Common.DAL.Silos.RowSecurity
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.Helpers.GeneralHelpers

Namespace DAL.Silos.TaxReturn_LifeInsurance

''' <summary>
''' Cache entry for life insurance rows, keyed only by TaxReturnID. ApplyLinq narrows a copy of its
''' rows to the clients a user may see.
''' </summary>
Public Class CacheItem
	Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region " Properties "

	' PK Values
    Public Property TaxReturnID As Integer?

	''' <summary>
	''' Cache search paramters encapsulated in an SqlParameters collection object
	''' </summary>
	Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
		Get
			Dim wSQLParameters = New List(Of Microsoft.Data.SqlClient.SqlParameter)
            ' The only proc parameter. ApplyLinq copies it through the constructor, so the two
            ' must stay in step.
            wSQLParameters.Add(CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
            Return wSQLParameters
        End Get
	End Property

	''' <summary>
	''' Cache search fields as a collection Linq can filter.
	''' This is currently primitive in that it only returns fields that came from the stored proc as parameters.
	''' </summary>
	Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
		Get
			Dim wLinqParameters = New List(Of Microsoft.Data.SqlClient.SqlParameter)

            ' Add all SQLParameters
			wLinqParameters.AddRange(SQLParameters)

			Return wLinqParameters
		End Get
	End Property
#End Region

#Region " Methods "


    Public Sub New()
	End Sub


	Public Sub New(TaxReturnID As Integer?)

        ' Add passed in parameters to the Cache search parameters
        Me.TaxReturnID = TaxReturnID

    End Sub


	''' <summary>
	''' Must duplicate enough of the Constructors code to populate the linq parameters.
	''' Copy everyhing in the class from 'SQLParameters As List(Of SqlClient.SqlParameter)' to the return statement for the Linq Equivalent.
	''' </summary>
	''' <returns>if param is null return true else field(column) value must match the param value</returns>
	Public Function ApplyLinq(WebUID As Integer?) As CacheItem

		' Read only inside the WebUID branch, so it is never used unassigned.
		Dim rows As IEnumerable(Of DataRow)

		' Create Linq equivalents for the sproc parameters
		Dim wCacheItem = New CacheItem(Me.TaxReturnID) With {.CacheItemID = Me.CacheItemID, .CacheExpiryMins = Me.CacheExpiryMins, .ExpiryDateTime = Me.ExpiryDateTime, .ProcName = Me.ProcName, .RootName = Me.RootName, .RootDisplayName = Me.RootDisplayName, .IsMaxRows = Me.IsMaxRows}

		' Get all rowsecurity values from the dal cache if there is a webuid.
		Dim ClientIDs = New List(Of Integer?)
		' Row security is loaded only for a WebUID. Without one, the rows are returned unfiltered.
		If WebUID.HasValue() Then
            ClientIDs = DistinctValues(Of Integer?)(DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
		End If

        ' RowSecurity entity linq filter
        If WebUID.HasValue Then
            Try
                ' A row is kept if its CLIENTID is null or is in ClientIDs. If the user has no
                ' client rows, only null-client rows survive.
                rows = From order In MasterData
                       Where Not WebUID.HasValue OrElse order.Field(Of Integer?)(Fields.CLIENTID) Is Nothing OrElse ClientIDs.Contains(order.Field(Of Integer?)(Fields.CLIENTID))
                       Select order
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxReturn_LifeInsurance", ex)
            End Try

            ' filter
            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                ' Move the filtered rows to the copy
                wCacheItem.MasterData = rows.CopyToDataTable
            Else
                ' Create a copy of the MasterData table datastructure into the copy
                wCacheItem.MasterData = Me.MasterData.Clone
            End If
        Else
            ' return entire MasterData table
            wCacheItem.MasterData = Me.MasterData.Copy
        End If

        ' The returned copy always has its own MasterData: the filtered rows, an empty clone of
        ' the schema, or a full copy. This leaves the cached table unchanged.
        Return wCacheItem

	End Function

#End Region

End Class

''' <summary>
''' Column names read from the proc results by DataRow.Field. A renamed proc column breaks these
''' lookups.
''' </summary>
Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public LIFEINSURANCENOTES As String = "LIFEINSURANCENOTES"
    Public LIFEINSURANCETYPEID As String = "LIFEINSURANCETYPEID"
    Public LIFEINSURANCEYNANSWERID As String = "LIFEINSURANCEYNANSWERID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TAXYEAR As String = "TAXYEAR"
    Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
    Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
    Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
    Public VERSIONNO As String = "VERSIONNO"
    Public WINSCREENID As String = "WINSCREENID"
    Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
    Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
End Module

End Namespace
