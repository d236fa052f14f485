' Defines the cache entry for office data, keyed by an optional office ID, and the column names
' used to read its rows. Each time SQLParameters is read, the current OfficeID becomes a single
' Int input parameter named OfficeID, so setting OfficeID after construction changes the next
' list. LinqParameters copies that same list into a new one.
Imports Microsoft.Data.SqlClient
Imports System.Linq.Expressions
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Contracts
Imports TELRAREL.Common.Models

Namespace DAL.Silos.Office

  Public Class [CacheItem] : Inherits TELRAREL.Common.DAL.Framework.CacheItem

    Public Property [OfficeID] As Integer?
    ''' <summary>
    ''' Builds a new list on each read, so adding to a returned list does not change what later
    ''' reads return.
    ''' </summary>
    Public ReadOnly Property [SQLParameters] As List(Of SqlParameter)
      Get
        Return New List(Of SqlParameter) From {
          [ParameterHelper].CreateParameter("OfficeID", SqlDbType.Int, ParameterDirection.Input, Me.[OfficeID])
        }
      End Get
    End Property
    Public ReadOnly Property [LinqParameters] As List(Of SqlParameter)
      Get
        Dim outList As New List(Of SqlParameter)
        outList.AddRange(Me.SQLParameters)
        Return outList
      End Get
    End Property
    Public Sub New()
      MyBase.New()
    End Sub
    ''' <summary>
    ''' Passing Nothing leaves the office ID unset, just as the parameterless constructor does.
    ''' </summary>
    Public Sub New([OfficeID] As Integer?)
      MyBase.New()
      Me.[OfficeID] = [OfficeID]
    End Sub
  End Class

  ''' <summary>
  ''' Each value equals its own name, for example OFFICEID holds "OFFICEID".
  ''' </summary>
  Public Module [Fields]
    Public [OFFICEID] As String = "OFFICEID"
    Public [OFFICENAME] As String = "OFFICENAME"
    Public [EMAILSIGNATURE] As String = "EMAILSIGNATURE"
    Public [ENGAGEMENTLETTERACCEPTANCETEXT] As String = "ENGAGEMENTLETTERACCEPTANCETEXT"
    Public [ENGAGEMENTLETTERACCEPTANCEURL] As String = "ENGAGEMENTLETTERACCEPTANCEURL"
    Public [ENGAGEMENTLETTERINFORMATIONTEXT] As String = "ENGAGEMENTLETTERINFORMATIONTEXT"
    Public [ENGAGEMENTLETTERINFORMATIONURL] As String = "ENGAGEMENTLETTERINFORMATIONURL"
    Public [ENGAGEMENTLETTERTERMSTEXT] As String = "ENGAGEMENTLETTERTERMSTEXT"
    Public [ENGAGEMENTLETTERTERMSURL] As String = "ENGAGEMENTLETTERTERMSURL"
    Public [ISEUSTDUBAI] As String = "ISEUSTDUBAI"
    Public [ISEUSTMELBOURNE] As String = "ISEUSTMELBOURNE"
    Public [PHONENO] As String = "PHONENO"
    Public [CURRENCYID] As String = "CURRENCYID"
    Public [EMAILREMOTESERVERID] As String = "EMAILREMOTESERVERID"
    Public [ENGAGEMENTLETTERTERMSINFOTEXT] As String = "ENGAGEMENTLETTERTERMSINFOTEXT"
    Public [ENGAGEMENTLETTERTERMSEMAILTEXT] As String = "ENGAGEMENTLETTERTERMSEMAILTEXT"
    Public [ISEUST] As String = "ISEUST"
  End Module

End Namespace
