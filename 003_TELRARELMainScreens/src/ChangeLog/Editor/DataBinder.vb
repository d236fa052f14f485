' Fills the change-log editor's controls from one stored record. On the first refresh
' RefreshControls clears all values and takes ChangeLogID from the spawn parameters.
' LoadScreenData then reads that record into SCREENDATA.CacheItem, and the traffic light ID and
' text boxes are copied from it. Events stay suppressed while this runs and are switched back on
' at every exit.
Option Strict On


Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Settings

Namespace ChangeLog.Editor
Public Class DataBinder

    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Set False here and after each successful fill; Configuration.Refresh reloads the controls
    ''' when it is True.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        _cfg = configuration
        IsDirty = False
    End Sub

    Private Sub LoadScreenData()

        Dim f = _cfg.Fields

        'GET CACHE ITEM
        If f.ChangeLogID.HasValue Then
            ' A failed read throws with flags False, False; a result that is not exactly one row
            ' throws with True, False.
            Dim ci = RENNONOR.DataLayer.ChangeLog.Get(f.ChangeLogID)
            If Not ci.Success Then Throw New ScreenDataException(ci, False, False)
            If Not ci.IsSingleRow Then Throw New ScreenDataException(ci, True, False)
            SCREENDATA.CacheItem = ci
        Else
            ' With no ID there is no cache item, and RefreshControls then fills nothing.
            SCREENDATA.CacheItem = Nothing
        End If

    End Sub

    Public Sub RefreshControls()

        Dim f = _cfg.Fields

        WFSV.IsSuppressEvents = True


        ' Only the first refresh resets values; later refreshes reload the record whose ID is
        ' already on Fields.
        If Not _cfg.IsInitialised Then

            ' Variables
            f.ChangeLogID = Nothing
            f.TrafficLightID = Nothing

            ' Textboxes
            f.AddedTextTextBox.Value = Nothing
            f.ChangeLogTypeNameTextBox.Value = Nothing
            f.ChangeTextTextBox.Value = Nothing
            f.ItemNameTextBox.Value = Nothing
            f.ItemTypeNameTextBox.Value = Nothing
            f.ParentItemNameTextBox.Value = Nothing

            f.ChangeLogID = _cfg.SpawnParameters.ChangeLogID
        End If


        ' Re-enables events before rethrowing, so a failed load does not leave events suppressed.
        Try
            LoadScreenData()
        Catch
            WFSV.IsSuppressEvents = False
            Throw
        End Try
        ' When the screen is flagged to abort, it stops before filling controls, with events back
        ' on and IsDirty unchanged.
        If _cfg.IsAbortAndClose Then
            WFSV.IsSuppressEvents = False
            Exit Sub
        End If

        ' Reads from the cache item, which LoadScreenData has set for any non-null ID.
        If f.ChangeLogID IsNot Nothing Then

            ' Fields : New Values
            f.TrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.ChangeLog.Fields.TRAFFICLIGHTID, True)

            ' Fields : Control Values
            If f.ChangeLogID IsNot Nothing Then f.AddedTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.ChangeLog.Fields.ADDEDTEXT, True)
            If f.ChangeLogID IsNot Nothing Then f.ChangeLogTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.ChangeLog.Fields.CHANGELOGTYPENAME, True)
            If f.ChangeLogID IsNot Nothing Then f.ChangeTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.ChangeLog.Fields.CHANGETEXT, True)
            If f.ChangeLogID IsNot Nothing Then f.ItemNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.ChangeLog.Fields.ITEMNAME, True)
            If f.ChangeLogID IsNot Nothing Then f.ItemTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.ChangeLog.Fields.ITEMTYPENAME, True)
            If f.ChangeLogID IsNot Nothing Then f.ParentItemNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.ChangeLog.Fields.PARENTITEMNAME, True)

        End If


        WFSV.IsSuppressEvents = False
        IsDirty = False

    End Sub


    ''' <summary>
    ''' Called by ShowScreen after Refresh; it currently sets nothing.
    ''' </summary>
    Public Sub SetControlInitialValues()

    End Sub

End Class
End Namespace
