Imports Microsoft.Data

Namespace DAL.Silos.CanadianTFSAType

  ''' <summary>
  ''' Class used to describe a single cached data set.
  ''' </summary>
  Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Input Parameters.
    ''' </summary>
    Public Property CanadianTFSATypeID As Integer?

    ''' <summary>
    ''' The SQL parameters - used for executing the SQL query.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        ' The list is rebuilt on every read, so the command and the item never share SqlParameter
        ' objects.
        Dim ParameterList = New List(Of SqlClient.SqlParameter) From _
        {DAL.Helpers.ParameterHelper.CreateParameter("CanadianTFSATypeID", SqlDbType.Int, ParameterDirection.Input, CanadianTFSATypeID)}
        Return ParameterList
      End Get
    End Property
    ''' <summary>
    ''' The Linq parameters - used for row by row filtering
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim LinqList As New List(Of SqlClient.SqlParameter)
        LinqList.AddRange(SQLParameters)
        Return LinqList
      End Get
    End Property

    ''' <summary>
    ''' Base constructor.
    ''' </summary>
    Public Sub New()
      MyBase.New()
    End Sub

    ''' <summary>
    ''' Constructor based on input parameters.
    ''' </summary>
    Public Sub New(CanadianTFSATypeID? As Integer)
      MyBase.New()
      Me.CanadianTFSATypeID = CanadianTFSATypeID
    End Sub

    ''' <summary>
    ''' Applies linq filtering and returns a single filtered cache item.
    ''' </summary>
    Public Function ApplyLinq(CanadianTFSATypeID? As Integer) As CacheItem

      Dim CopyCacheItem = New CacheItem(Me.CanadianTFSATypeID)

      ' The filter uses the caller's ID, not the cached one. For example, an item cached without
      ' an ID and asked for ID 3 returns only the rows with ID 3.
      CopyCacheItem.CanadianTFSATypeID = CanadianTFSATypeID

      'Standard cached data parameters.
      CopyCacheItem.CacheItemID = CacheItemID
      CopyCacheItem.CacheExpiryMins = CacheExpiryMins
      CopyCacheItem.ExpiryDateTime = ExpiryDateTime
      CopyCacheItem.ProcName = ProcName
      CopyCacheItem.RootName = RootName
      CopyCacheItem.RootDisplayName = RootDisplayName
      CopyCacheItem.IsMaxRows = IsMaxRows

      'Retrieve the master data.
      If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

        'Retrieve the filtered data - non filtered fields cannot be linqed.
        Dim data As IEnumerable(Of DataRow)
        Try
          data = MasterData.AsEnumerable.Where(Function(row)
                                                 ' A Nothing ID keeps every row. A row with a null ID
                                                 ' never matches a set ID, because the null
                                                 ' comparison falls back to False.
                                                 If (CopyCacheItem.CanadianTFSATypeID IsNot Nothing) Then If Not If(CopyCacheItem.CanadianTFSATypeID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CANADIANTFSATYPEID) = CopyCacheItem.CanadianTFSATypeID, False) Then Return False
                                                 Return True
                                               End Function).Select(Function(row) row)
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for CanadianTFSAType", ex)
        End Try

        'Filtered data.
        If data IsNot Nothing AndAlso data.Count > 0 Then CopyCacheItem.MasterData = data.CopyToDataTable Else CopyCacheItem.MasterData = MasterData.Clone
      Else
        ' A copy is returned so that the caller cannot change the cached rows.
        CopyCacheItem.MasterData = MasterData.Copy
      End If
      Return CopyCacheItem
    End Function

  End Class

End Namespace
