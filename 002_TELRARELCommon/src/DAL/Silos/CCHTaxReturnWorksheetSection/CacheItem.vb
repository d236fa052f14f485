' Holds one cached result of the worksheet section read procedure together with the FragmentID it
' was fetched for. API.Get uses SQLParameters to build the command and stores the item in its
' cache list. It then calls ApplyLinq on the chosen item to give the caller a separate copy that
' holds only the requested fragment's rows.
Imports SqlClient = Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Namespace DAL.Silos.CCHTaxReturnWorksheetSection
Public Class CacheItem
    Inherits Framework.CacheItem
    ' Standard Parameters 
    Public Property FragmentID As Integer?
    ''' <summary>
    ''' Builds new SqlParameter objects on every read, because one SqlParameter can belong to only
    ''' one command's collection.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
        Get
            Dim parameterList As New List(Of SqlClient.SqlParameter)
            parameterList.Add(ParameterHelper.CreateParameter("FragmentID", SqlDbType.Int, ParameterDirection.Input, FragmentID))
            Return parameterList
        End Get
    End Property
    Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
        Get
            Dim parameterList As New List(Of SqlClient.SqlParameter)
            parameterList.AddRange(SQLParameters)
            Return parameterList
        End Get
    End Property
    Public Sub New()
    End Sub
    Public Sub New(ByVal FragmentID As Integer?)
        Me.FragmentID = FragmentID
    End Sub
    Public Function ApplyLinq(ByVal FragmentID As Integer?) As CacheItem
        ' The copy takes this item's FragmentID first and then the requested one, so the result
        ' describes what the caller asked for rather than what was fetched.
        Dim newCacheItem As New CacheItem(Me.FragmentID)
        newCacheItem.FragmentID = FragmentID
        ' Apply Generic Properties 
        newCacheItem.CacheItemID = CacheItemID
        newCacheItem.CacheExpiryMins = CacheExpiryMins
        newCacheItem.ExpiryDateTime = ExpiryDateTime
        newCacheItem.ProcName = ProcName
        newCacheItem.RootName = RootName
        newCacheItem.RootDisplayName = RootDisplayName
        newCacheItem.IsMaxRows = IsMaxRows

        If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then
            Dim row As IEnumerable(Of DataRow)
            Try

                ' FragmentID here is the argument, not the property. Nothing keeps every row;
                ' otherwise only rows whose FRAGMENTID equals it are kept, and a row with a null
                ' FRAGMENTID compares to Nothing and is left out.
                row = From item In MasterData
                      Where _
                          (FragmentID Is Nothing OrElse item.Field(Of Integer?)(Fields.FRAGMENTID) = FragmentID)
                      Select item
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for CCHTaxReturnWorksheetSection", ex)
            End Try
            If Not row Is Nothing AndAlso row.Count > 0 Then
                ' Clever way to create new data table of same schema structure only, then load new DataRow dynamically 
                newCacheItem.MasterData = row.CopyToDataTable
            Else
                ' When no rows match, the result is an empty table with the same columns rather
                ' than Nothing.
                newCacheItem.MasterData = MasterData.Clone
            End If
        Else
            newCacheItem.MasterData = MasterData.Copy
        End If

        Return newCacheItem
    End Function
End Class
End Namespace
