' Carries the TaxReturnID argument for one TaxHomeHistory_List load and turns it into
' stored-procedure parameters. Cache state such as MasterData and expiry comes from the framework
' item it inherits.
Imports System.ComponentModel.DataAnnotations
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data

Namespace DAL.Silos.TaxHomeHistory_List

  Public Class CacheItem
    Inherits Framework.CacheItem

    '==================================================
    'Base extended columns
    '==================================================

    Public Property TaxReturnID As Integer?

    '==================================================
    'SQL query and relevant parameters
    '==================================================

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        ' Built anew on each read, holding one Int input parameter named TaxReturnID, which may
        ' carry Nothing.
        Dim parameterList As New List(Of SqlClient.SqlParameter)
        parameterList.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
        Return parameterList
      End Get
    End Property

    '==================================================
    'LINQ filters and relevant parameters
    '==================================================

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        ' There are no extra filters here, so this is only a copy of SQLParameters.
        Dim parameterList As New List(Of SqlClient.SqlParameter)
        parameterList.AddRange(SQLParameters)
        Return parameterList
      End Get
    End Property

    '==================================================
    'Base manual codings
    '==================================================



    '==================================================
    'Manual codings
    '==================================================


    '==================================================
    'Constructors / finalisers etc
    '==================================================
    Sub New()
      ' Leaves TaxReturnID as Nothing.
      MyBase.New()

    End Sub

    ''' <summary>
    ''' API.Get uses this to stamp the requested TaxReturnID, which its cache lookup later compares.
    ''' </summary>
    Sub New(TaxReturnID As Integer?)
      MyBase.New()
      Me.TaxReturnID = TaxReturnID
    End Sub

  End Class

End Namespace
