Namespace Interfaces
''' <summary>
''' A screen's DataBinder: loads the controls from the data and saves them back.
''' </summary>
Public Interface IDataBinder
    Sub RefreshControls()
    Sub SetControlInitialValues()
    Function Main_PreSave() As Boolean
    Function Main_Save() As Boolean
End Interface
''' <summary>
''' A DataBinder that also fills a grid.
''' </summary>
Public Interface IGridDataBinder
    Sub Refresh_Grid()
End Interface
End Namespace
