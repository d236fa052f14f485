' Saves one tax-return filing record through the usp_SaveTaxReturn_Filing stored procedure and,
' when the shared RENNONOR settings have change logging on, writes a change-log entry describing
' what changed. Save builds the SQL parameter list, reads the record as it stands through
' RENNONOR.DataLayer.TaxReturn.Get when updating, and passes each old and new value to a
' ChangeLogHelper, looking up display names for the ID fields. It then opens its own connection
' with the credentials given to the constructor, runs the procedure and takes the record ID from
' its InputOutput parameter as the result's ReturnValue. Related cache is expired after every
' attempt, and a log entry is saved only after a successful save with changes. The class also
' keeps a blocking collection of cache items that its default CacheExists property searches by ID.
#Region " Imports "

Imports System.Collections.Concurrent

Imports Microsoft.Data.SqlClient

Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers

#End Region

Namespace DAL.Silos.TaxReturn_Filing

    ''' <summary>
    ''' Holds the database credentials for its whole lifetime; each Save call opens and closes a
    ''' fresh connection with them rather than keeping one open between calls.
    ''' </summary>
    Public Class API

#Region " Declarations "

        ''' <summary>
        ''' Set once by the constructor; its Server, Database, UserName and Password are handed to
        ''' OpenConn at the start of every save.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Thread-safe collection of cached items for this record type; CacheExists reads it, and
        ''' nothing in this class adds to or removes from it, so its contents come from other code
        ''' in the assembly.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of Framework.CacheItem)
        ''' <summary>
        ''' Friend, so code elsewhere in the assembly can read or replace it; nothing in this class
        ''' reads it.
        ''' </summary>
        Friend Property CacheName As String = "TaxReturn_Filing"

#End Region

#Region " Cache "

        ''' <summary>
        ''' Default property, so writing api(id) returns whether the cache holds exactly one item
        ''' with that CacheItemID. With cached IDs 5, 7 and 7, api(5) is True, while api(7) with two
        ''' matches and api(9) with none are both False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' Count = 1 has to scan the entire collection to rule out a second match, so each
                ' call costs a full pass over the cached items.
                Return Me.CacheItemList.
                    Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Stores the credentials only; no connection is opened and nothing is checked until Save
        ''' runs.
        ''' </summary>
        Sub New(appDbCredentials As AppDBCredentials)
            MyBase.New()

            _appDbCredentials = appDbCredentials

        End Sub

#End Region

#Region " Save - call this to add or update a record to the database "

        ''' <summary>
        ''' Inserts when TaxReturnID is Nothing and updates otherwise, and returns the ProcResult
        ''' built below. Database failures come back inside that result instead of as exceptions,
        ''' but anything thrown before the connection block (for example by the change-log lookups)
        ''' or by the change-log save is not caught here and reaches the caller once the hourglass
        ''' is hidden.
        ''' </summary>
        Public Function Save(TaxReturnID As Integer?, CapitalGainYNAnswerID As Integer?, CapitalGainQty As Integer?, ChildTaxCreditNotes As String, FBARYNAnswerID As Integer?, FBARQty As Integer?, FilingStatusID As Integer?, FilingNotes As String, ForeignTaxStatusID As Integer?, SpouseForeignTaxStatusID As Integer?, ForeignTaxNotes As String, Form3520YNAnswerID As Integer?, Form3520Qty As Integer?, Form5471YNAnswerID As Integer?, Form5471Qty As Integer?, Form8621YNAnswerID As Integer?, Form8621Qty As Integer?, Form8858YNAnswerID As Integer?, Form8858Qty As Integer?, Form8865YNAnswerID As Integer?, Form8865Qty As Integer?, Form8938YNAnswerID As Integer?, Form8938Qty As Integer?, FTCPaymentTypeID As Integer?, IsStreamLineProcess As Boolean, IsTreatyResourcing As Boolean, OtherParticularsNotes As String, ProjectComplexityID As Integer?, ProjectTypeID As Integer?, RentalPropertyYNAnswerID As Integer?, RentalPropertyQty As Integer?, ResidenceStatusID As Integer?, SpouseResidenceStatusID As Integer?, ChildTaxCreditStatusID As Integer?, ResidenceNotes As String, SelfEmploymentYNAnswerID As Integer?, SelfEmploymentQty As Integer?, Optional ClientID As Integer? = Nothing) As Framework.ProcResult

#Region " Initialise "

            ' One list serves twice: it is stored on procResult.Parameters and later added to the
            ' SqlCommand, so the ID the procedure writes back into the TaxReturnID parameter is
            ' visible through both.
            Dim SP_PARAMETER_LIST As New List(Of SqlParameter)
            ' Stays Nothing throughout this method; it is simply passed as the first argument to
            ' each Finalise call in the save block.
            Dim customProcessName As String = Nothing
            ' Assigned inside the Try before any path that uses it; the early return after a
            ' failed old-data read hands it back already finalised with that read's error.
            Dim procResult As Framework.ProcResult
            ' Decides insert versus update for the whole method: it skips the old-data read for an
            ' insert, makes the first ChangeLogHelper argument False, and makes the change-log
            ' code 1 instead of 2.
            Dim IsNew As Boolean = TaxReturnID Is Nothing
            ' Captured once at the start, so a change to RENNONOR.HasChangeLog while the save runs
            ' cannot make the before-read and the after-save log disagree.
            Dim ChangeLogEnabled As Boolean = RENNONOR.HasChangeLog

            ' Stamped before any work is done, so it records the attempt even when the save later
            ' fails or returns early.
            RENNONOR.LastActivityDateTime = DateTime.Now
            ' A Try with only a Finally: its purpose is to hide the hourglass on every way out,
            ' including the early return and any exception that escapes to the caller.
            Try

                ' InputOutput so one parameter carries the ID in for an update, or Nothing for an
                ' insert, and carries the stored procedure's ID back out; it is read after
                ' ExecuteNonQuery.
                SP_PARAMETER_LIST.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
                ' With a stored-procedure command SqlClient binds parameters by name, so each name
                ' here must match a parameter of usp_SaveTaxReturn_Filing, while the order of the
                ' Add calls does not matter.
                SP_PARAMETER_LIST.Add(ParameterHelper.CreateParameter("CapitalGainYNAnswerID", SqlDbType.Int, ParameterDirection.Input, CapitalGainYNAnswerID))
                SP_PARAMETER_LIST.Add(ParameterHelper.CreateParameter("CapitalGainQty", SqlDbType.Int, ParameterDirection.Input, CapitalGainQty))
                ' Text fields are sent as VarChar and no size is given here, so any length limit
                ' is left to ParameterHelper and the procedure.
                SP_PARAMETER_LIST.Add(ParameterHelper.CreateParameter("ChildTaxCreditNotes", SqlDbType.VarChar, ParameterDirection.Input, ChildTaxCreditNotes))
                SP_PARAMETER_LIST.Add(ParameterHelper.CreateParameter("FBARYNAnswerID", SqlDbType.Int, ParameterDirection.Input, FBARYNAnswerID))
                SP_PARAMETER_LIST.Add(ParameterHelper.CreateParameter("FBARQty", SqlDbType.Int, ParameterDirection.Input, FBARQty))
                SP_PARAMETER_LIST.Add(ParameterHelper.CreateParameter("FilingStatusID", SqlDbType.Int, ParameterDirection.Input, FilingStatusID))
                SP_PARAMETER_LIST.Add(ParameterHelper.CreateParameter("FilingNotes", SqlDbType.VarChar, ParameterDirection.Input, FilingNotes))
                SP_PARAMETER_LIST.Add(ParameterHelper.CreateParameter("ForeignTaxStatusID", SqlDbType.Int, ParameterDirection.Input, ForeignTaxStatusID))
                SP_PARAMETER_LIST.Add(ParameterHelper.CreateParameter("SpouseForeignTaxStatusID", SqlDbType.Int, ParameterDirection.Input, SpouseForeignTaxStatusID))
                SP_PARAMETER_LIST.Add(ParameterHelper.CreateParameter("ForeignTaxNotes", SqlDbType.VarChar, ParameterDirection.Input, ForeignTaxNotes))
                SP_PARAMETER_LIST.Add(ParameterHelper.CreateParameter("Form3520YNAnswerID", SqlDbType.Int, ParameterDirection.Input, Form3520YNAnswerID))
                SP_PARAMETER_LIST.Add(ParameterHelper.CreateParameter("Form3520Qty", SqlDbType.Int, ParameterDirection.Input, Form3520Qty))
                SP_PARAMETER_LIST.Add(ParameterHelper.CreateParameter("Form5471YNAnswerID", SqlDbType.Int, ParameterDirection.Input, Form5471YNAnswerID))
                SP_PARAMETER_LIST.Add(ParameterHelper.CreateParameter("Form5471Qty", SqlDbType.Int, ParameterDirection.Input, Form5471Qty))
                SP_PARAMETER_LIST.Add(ParameterHelper.CreateParameter("Form8621YNAnswerID", SqlDbType.Int, ParameterDirection.Input, Form8621YNAnswerID))
                SP_PARAMETER_LIST.Add(ParameterHelper.CreateParameter("Form8621Qty", SqlDbType.Int, ParameterDirection.Input, Form8621Qty))
                SP_PARAMETER_LIST.Add(ParameterHelper.CreateParameter("Form8858YNAnswerID", SqlDbType.Int, ParameterDirection.Input, Form8858YNAnswerID))
                SP_PARAMETER_LIST.Add(ParameterHelper.CreateParameter("Form8858Qty", SqlDbType.Int, ParameterDirection.Input, Form8858Qty))
                SP_PARAMETER_LIST.Add(ParameterHelper.CreateParameter("Form8865YNAnswerID", SqlDbType.Int, ParameterDirection.Input, Form8865YNAnswerID))
                SP_PARAMETER_LIST.Add(ParameterHelper.CreateParameter("Form8865Qty", SqlDbType.Int, ParameterDirection.Input, Form8865Qty))
                SP_PARAMETER_LIST.Add(ParameterHelper.CreateParameter("Form8938YNAnswerID", SqlDbType.Int, ParameterDirection.Input, Form8938YNAnswerID))
                SP_PARAMETER_LIST.Add(ParameterHelper.CreateParameter("Form8938Qty", SqlDbType.Int, ParameterDirection.Input, Form8938Qty))
                SP_PARAMETER_LIST.Add(ParameterHelper.CreateParameter("FTCPaymentTypeID", SqlDbType.Int, ParameterDirection.Input, FTCPaymentTypeID))
                ' Save takes these two flags as plain Boolean, so unlike the other fields they
                ' always send True or False and never a null.
                SP_PARAMETER_LIST.Add(ParameterHelper.CreateParameter("IsStreamLineProcess", SqlDbType.Bit, ParameterDirection.Input, IsStreamLineProcess))
                SP_PARAMETER_LIST.Add(ParameterHelper.CreateParameter("IsTreatyResourcing", SqlDbType.Bit, ParameterDirection.Input, IsTreatyResourcing))
                SP_PARAMETER_LIST.Add(ParameterHelper.CreateParameter("OtherParticularsNotes", SqlDbType.VarChar, ParameterDirection.Input, OtherParticularsNotes))
                SP_PARAMETER_LIST.Add(ParameterHelper.CreateParameter("ProjectComplexityID", SqlDbType.Int, ParameterDirection.Input, ProjectComplexityID))
                SP_PARAMETER_LIST.Add(ParameterHelper.CreateParameter("ProjectTypeID", SqlDbType.Int, ParameterDirection.Input, ProjectTypeID))
                SP_PARAMETER_LIST.Add(ParameterHelper.CreateParameter("RentalPropertyYNAnswerID", SqlDbType.Int, ParameterDirection.Input, RentalPropertyYNAnswerID))
                SP_PARAMETER_LIST.Add(ParameterHelper.CreateParameter("RentalPropertyQty", SqlDbType.Int, ParameterDirection.Input, RentalPropertyQty))
                SP_PARAMETER_LIST.Add(ParameterHelper.CreateParameter("ResidenceStatusID", SqlDbType.Int, ParameterDirection.Input, ResidenceStatusID))
                SP_PARAMETER_LIST.Add(ParameterHelper.CreateParameter("SpouseResidenceStatusID", SqlDbType.Int, ParameterDirection.Input, SpouseResidenceStatusID))
                SP_PARAMETER_LIST.Add(ParameterHelper.CreateParameter("ChildTaxCreditStatusID", SqlDbType.Int, ParameterDirection.Input, ChildTaxCreditStatusID))
                SP_PARAMETER_LIST.Add(ParameterHelper.CreateParameter("ResidenceNotes", SqlDbType.VarChar, ParameterDirection.Input, ResidenceNotes))
                SP_PARAMETER_LIST.Add(ParameterHelper.CreateParameter("SelfEmploymentYNAnswerID", SqlDbType.Int, ParameterDirection.Input, SelfEmploymentYNAnswerID))
                SP_PARAMETER_LIST.Add(ParameterHelper.CreateParameter("SelfEmploymentQty", SqlDbType.Int, ParameterDirection.Input, SelfEmploymentQty))

#End Region

#Region " Pre "

                ' ProcName also becomes the CommandText of the command below, so changing it here
                ' changes which procedure runs as well as how the result is labelled.
                procResult = New Framework.ProcResult With {.ProcName = "usp_SaveTaxReturn_Filing", .RootName = "TaxReturn_Filing", .Parameters = SP_PARAMETER_LIST, .ProcType = Constants.Enums.ProcType.SAVE}
                ' The ?.Invoke skips the call when no hourglass handler is set; the matching hide
                ' runs in the outer Finally whatever happens next.
                RENNONOR.ShowDALHourGlass?.Invoke()

#End Region

#Region " Change Log "

                ' Built for inserts and updates alike, with True as the first argument only for an
                ' update. It is created even when change logging is off, but then no Compare call
                ' reaches it and the log save at the end is skipped.
                Dim CL As New ChangeLogHelper(Not IsNew, False, False)

#Region " Get Old Values "

                ' Holds the record read before the save; it stays Nothing for an insert or when
                ' change logging is off.
                Dim TaxReturn_BeforeData As CacheItem = Nothing
                ' The parent ID and name are never assigned in this method, so every change-log
                ' entry written here gets Nothing for both.
                Dim ChangeLogParentID As Integer? = Nothing
                Dim ChangeLogParentName As String = Nothing

                ' TaxReturnID
                Dim OLD_TaxReturnID As Integer? = Nothing
                ' CapitalGainYNAnswerID
                Dim OLD_CapitalGainYNAnswerID As Integer? = Nothing
                ' CapitalGainQty
                Dim OLD_CapitalGainQty As Integer? = Nothing
                ' ChildTaxCreditNotes
                Dim OLD_ChildTaxCreditNotes As String = Nothing
                ' FBARYNAnswerID
                Dim OLD_FBARYNAnswerID As Integer? = Nothing
                ' FBARQty
                Dim OLD_FBARQty As Integer? = Nothing
                ' FilingStatusID
                Dim OLD_FilingStatusID As Integer? = Nothing
                ' FilingNotes
                Dim OLD_FilingNotes As String = Nothing
                ' ForeignTaxStatusID
                Dim OLD_ForeignTaxStatusID As Integer? = Nothing
                ' SpouseForeignTaxStatusID
                Dim OLD_SpouseForeignTaxStatusID As Integer? = Nothing
                ' ForeignTaxNotes
                Dim OLD_ForeignTaxNotes As String = Nothing
                ' Form3520YNAnswerID
                Dim OLD_Form3520YNAnswerID As Integer? = Nothing
                ' Form3520Qty
                Dim OLD_Form3520Qty As Integer? = Nothing
                ' Form5471YNAnswerID
                Dim OLD_Form5471YNAnswerID As Integer? = Nothing
                ' Form5471Qty
                Dim OLD_Form5471Qty As Integer? = Nothing
                ' Form8621YNAnswerID
                Dim OLD_Form8621YNAnswerID As Integer? = Nothing
                ' Form8621Qty
                Dim OLD_Form8621Qty As Integer? = Nothing
                ' Form8858YNAnswerID
                Dim OLD_Form8858YNAnswerID As Integer? = Nothing
                ' Form8858Qty
                Dim OLD_Form8858Qty As Integer? = Nothing
                ' Form8865YNAnswerID
                Dim OLD_Form8865YNAnswerID As Integer? = Nothing
                ' Form8865Qty
                Dim OLD_Form8865Qty As Integer? = Nothing
                ' Form8938YNAnswerID
                Dim OLD_Form8938YNAnswerID As Integer? = Nothing
                ' Form8938Qty
                Dim OLD_Form8938Qty As Integer? = Nothing
                ' FTCPaymentTypeID
                Dim OLD_FTCPaymentTypeID As Integer? = Nothing
                ' IsStreamLineProcess
                Dim OLD_IsStreamLineProcess As Boolean = Nothing
                ' IsTreatyResourcing
                Dim OLD_IsTreatyResourcing As Boolean = Nothing
                ' OtherParticularsNotes
                Dim OLD_OtherParticularsNotes As String = Nothing
                ' ProjectComplexityID
                Dim OLD_ProjectComplexityID As Integer? = Nothing
                ' ProjectTypeID
                Dim OLD_ProjectTypeID As Integer? = Nothing
                ' RentalPropertyYNAnswerID
                Dim OLD_RentalPropertyYNAnswerID As Integer? = Nothing
                ' RentalPropertyQty
                Dim OLD_RentalPropertyQty As Integer? = Nothing
                ' ResidenceStatusID
                Dim OLD_ResidenceStatusID As Integer? = Nothing
                ' SpouseResidenceStatusID
                Dim OLD_SpouseResidenceStatusID As Integer? = Nothing
                ' ChildTaxCreditStatusID
                Dim OLD_ChildTaxCreditStatusID As Integer? = Nothing
                ' ResidenceNotes
                Dim OLD_ResidenceNotes As String = Nothing
                ' SelfEmploymentYNAnswerID
                Dim OLD_SelfEmploymentYNAnswerID As Integer? = Nothing
                ' SelfEmploymentQty
                Dim OLD_SelfEmploymentQty As Integer? = Nothing

                ' The whole comparison stage sits behind this flag, so with logging off neither
                ' the old record nor any lookup table is read. For each ID field backed by a
                ' lookup table, Compare also receives display names: one Get for the new ID and
                ' one for the old, each skipped when its ID is Nothing, and ?. leaves a name
                ' Nothing when SafeRows gives no row. For example FilingStatusID 3 over an old 3
                ' still issues two FilingStatus.Get calls, while Nothing over an old 3 issues only
                ' the one for 3.
                If ChangeLogEnabled Then

                    ' For an insert the OLD_ values keep their defaults, Nothing for the nullable
                    ' ones and False for the two Boolean flags, so each Compare below sees the new
                    ' value set against an empty old one.
                    If Not IsNew Then
                        ' Must run before the save: read afterwards, it would return the new
                        ' values and no difference could be found.
                        TaxReturn_BeforeData = RENNONOR.DataLayer.TaxReturn.Get(TaxReturnID) ' get the old data from the cache
                        ' A failed read stops the save completely, so nothing is written to the
                        ' database and the read's error message becomes the result's error.
                        If Not TaxReturn_BeforeData.Success Then
                            ' No timer has started yet, so Finalise gets Nothing for the start
                            ' ticks as well as the process name.
                            procResult.Finalise(Nothing, Nothing, TaxReturn_BeforeData.ExtendedErrorMessage, Nothing, Nothing, False)
                            ' The outer Finally still hides the hourglass on this early return.
                            Return procResult
                        End If
                        ' An empty result is not treated as an error: the old values keep their
                        ' defaults and the comparison runs as it would for an insert.
                        If IsNotEmpty(TaxReturn_BeforeData.Data) Then
                            ' Only the first row is read; Field(Of Integer?) and Field(Of String)
                            ' turn a database NULL into Nothing, so a blank column compares as
                            ' Nothing.
                            OLD_TaxReturnID = TaxReturn_BeforeData.Data.Rows(0).Field(Of Integer?)(TaxReturn.Fields.TAXRETURNID)
                            OLD_CapitalGainYNAnswerID = TaxReturn_BeforeData.Data.Rows(0).Field(Of Integer?)(TaxReturn.Fields.CAPITALGAINYNANSWERID)
                            OLD_CapitalGainQty = TaxReturn_BeforeData.Data.Rows(0).Field(Of Integer?)(TaxReturn.Fields.CAPITALGAINQTY)
                            OLD_ChildTaxCreditNotes = TaxReturn_BeforeData.Data.Rows(0).Field(Of String)(TaxReturn.Fields.CHILDTAXCREDITNOTES)
                            OLD_FBARYNAnswerID = TaxReturn_BeforeData.Data.Rows(0).Field(Of Integer?)(TaxReturn.Fields.FBARYNANSWERID)
                            OLD_FBARQty = TaxReturn_BeforeData.Data.Rows(0).Field(Of Integer?)(TaxReturn.Fields.FBARQTY)
                            OLD_FilingStatusID = TaxReturn_BeforeData.Data.Rows(0).Field(Of Integer?)(TaxReturn.Fields.FILINGSTATUSID)
                            OLD_FilingNotes = TaxReturn_BeforeData.Data.Rows(0).Field(Of String)(TaxReturn.Fields.FILINGNOTES)
                            OLD_ForeignTaxStatusID = TaxReturn_BeforeData.Data.Rows(0).Field(Of Integer?)(TaxReturn.Fields.FOREIGNTAXSTATUSID)
                            OLD_SpouseForeignTaxStatusID = TaxReturn_BeforeData.Data.Rows(0).Field(Of Integer?)(TaxReturn.Fields.SPOUSEFOREIGNTAXSTATUSID)
                            OLD_ForeignTaxNotes = TaxReturn_BeforeData.Data.Rows(0).Field(Of String)(TaxReturn.Fields.FOREIGNTAXNOTES)
                            OLD_Form3520YNAnswerID = TaxReturn_BeforeData.Data.Rows(0).Field(Of Integer?)(TaxReturn.Fields.FORM3520YNANSWERID)
                            OLD_Form3520Qty = TaxReturn_BeforeData.Data.Rows(0).Field(Of Integer?)(TaxReturn.Fields.FORM3520QTY)
                            OLD_Form5471YNAnswerID = TaxReturn_BeforeData.Data.Rows(0).Field(Of Integer?)(TaxReturn.Fields.FORM5471YNANSWERID)
                            OLD_Form5471Qty = TaxReturn_BeforeData.Data.Rows(0).Field(Of Integer?)(TaxReturn.Fields.FORM5471QTY)
                            OLD_Form8621YNAnswerID = TaxReturn_BeforeData.Data.Rows(0).Field(Of Integer?)(TaxReturn.Fields.FORM8621YNANSWERID)
                            OLD_Form8621Qty = TaxReturn_BeforeData.Data.Rows(0).Field(Of Integer?)(TaxReturn.Fields.FORM8621QTY)
                            OLD_Form8858YNAnswerID = TaxReturn_BeforeData.Data.Rows(0).Field(Of Integer?)(TaxReturn.Fields.FORM8858YNANSWERID)
                            OLD_Form8858Qty = TaxReturn_BeforeData.Data.Rows(0).Field(Of Integer?)(TaxReturn.Fields.FORM8858QTY)
                            OLD_Form8865YNAnswerID = TaxReturn_BeforeData.Data.Rows(0).Field(Of Integer?)(TaxReturn.Fields.FORM8865YNANSWERID)
                            OLD_Form8865Qty = TaxReturn_BeforeData.Data.Rows(0).Field(Of Integer?)(TaxReturn.Fields.FORM8865QTY)
                            OLD_Form8938YNAnswerID = TaxReturn_BeforeData.Data.Rows(0).Field(Of Integer?)(TaxReturn.Fields.FORM8938YNANSWERID)
                            OLD_Form8938Qty = TaxReturn_BeforeData.Data.Rows(0).Field(Of Integer?)(TaxReturn.Fields.FORM8938QTY)
                            OLD_FTCPaymentTypeID = TaxReturn_BeforeData.Data.Rows(0).Field(Of Integer?)(TaxReturn.Fields.FTCPAYMENTTYPEID)
                            ' These two are read as plain Boolean, matching the non-nullable
                            ' Boolean parameters Save takes for the same flags.
                            OLD_IsStreamLineProcess = TaxReturn_BeforeData.Data.Rows(0).Field(Of Boolean)(TaxReturn.Fields.ISSTREAMLINEPROCESS)
                            OLD_IsTreatyResourcing = TaxReturn_BeforeData.Data.Rows(0).Field(Of Boolean)(TaxReturn.Fields.ISTREATYRESOURCING)
                            OLD_OtherParticularsNotes = TaxReturn_BeforeData.Data.Rows(0).Field(Of String)(TaxReturn.Fields.OTHERPARTICULARSNOTES)
                            OLD_ProjectComplexityID = TaxReturn_BeforeData.Data.Rows(0).Field(Of Integer?)(TaxReturn.Fields.PROJECTCOMPLEXITYID)
                            OLD_ProjectTypeID = TaxReturn_BeforeData.Data.Rows(0).Field(Of Integer?)(TaxReturn.Fields.PROJECTTYPEID)
                            OLD_RentalPropertyYNAnswerID = TaxReturn_BeforeData.Data.Rows(0).Field(Of Integer?)(TaxReturn.Fields.RENTALPROPERTYYNANSWERID)
                            OLD_RentalPropertyQty = TaxReturn_BeforeData.Data.Rows(0).Field(Of Integer?)(TaxReturn.Fields.RENTALPROPERTYQTY)
                            OLD_ResidenceStatusID = TaxReturn_BeforeData.Data.Rows(0).Field(Of Integer?)(TaxReturn.Fields.RESIDENCESTATUSID)
                            OLD_SpouseResidenceStatusID = TaxReturn_BeforeData.Data.Rows(0).Field(Of Integer?)(TaxReturn.Fields.SPOUSERESIDENCESTATUSID)
                            OLD_ChildTaxCreditStatusID = TaxReturn_BeforeData.Data.Rows(0).Field(Of Integer?)(TaxReturn.Fields.CHILDTAXCREDITSTATUSID)
                            OLD_ResidenceNotes = TaxReturn_BeforeData.Data.Rows(0).Field(Of String)(TaxReturn.Fields.RESIDENCENOTES)
                            OLD_SelfEmploymentYNAnswerID = TaxReturn_BeforeData.Data.Rows(0).Field(Of Integer?)(TaxReturn.Fields.SELFEMPLOYMENTYNANSWERID)
                            ' After this read come the Compare calls, one per saved field in the
                            ' same order as the parameter list, each given a display label, the
                            ' new value, the old value and then the new and old display names,
                            ' with Nothing for both names on plain values.
                            OLD_SelfEmploymentQty = TaxReturn_BeforeData.Data.Rows(0).Field(Of Integer?)(TaxReturn.Fields.SELFEMPLOYMENTQTY)
                        End If
                    End If

#End Region

                    ' TaxReturnID
                    CL.Compare("TaxReturnID", TaxReturnID, OLD_TaxReturnID, Nothing, Nothing, False)
                    ' CapitalGainYNAnswerID
                    CL.Compare("Capital Gains?", CapitalGainYNAnswerID,
                        OLD_CapitalGainYNAnswerID, If(CapitalGainYNAnswerID Is Nothing, Nothing, SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, CapitalGainYNAnswerID, False, Nothing).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)),
                        If(OLD_CapitalGainYNAnswerID Is Nothing, Nothing, SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, OLD_CapitalGainYNAnswerID, False, Nothing).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)), False)
                    ' CapitalGainQty
                    CL.Compare("Qty", CapitalGainQty, OLD_CapitalGainQty, Nothing, Nothing, False)
                    ' ChildTaxCreditNotes
                    CL.Compare("Child Tax Credit Notes", ChildTaxCreditNotes, OLD_ChildTaxCreditNotes, Nothing, Nothing, False)
                    ' FBARYNAnswerID
                    CL.Compare("FBAR?", FBARYNAnswerID,
                        OLD_FBARYNAnswerID, If(FBARYNAnswerID Is Nothing, Nothing, SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, FBARYNAnswerID, False, Nothing).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)),
                        If(OLD_FBARYNAnswerID Is Nothing, Nothing, SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, OLD_FBARYNAnswerID, False, Nothing).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)), False)
                    ' FBARQty
                    CL.Compare("Qty", FBARQty, OLD_FBARQty, Nothing, Nothing, False)
                    ' FilingStatusID
                    CL.Compare("Filing Status", FilingStatusID,
                        OLD_FilingStatusID, If(FilingStatusID Is Nothing, Nothing, SafeRows(RENNONOR.DataLayer.FilingStatus.Get(FilingStatusID).Data, 0)?.Field(Of String)(FilingStatus.Fields.FILINGSTATUSNAME)),
                        If(OLD_FilingStatusID Is Nothing, Nothing, SafeRows(RENNONOR.DataLayer.FilingStatus.Get(OLD_FilingStatusID).Data, 0)?.Field(Of String)(FilingStatus.Fields.FILINGSTATUSNAME)), False)
                    ' FilingNotes
                    CL.Compare("Notes", FilingNotes, OLD_FilingNotes, Nothing, Nothing, False)
                    ' ForeignTaxStatusID
                    CL.Compare("FEIE or FTC Status", ForeignTaxStatusID,
                        OLD_ForeignTaxStatusID, If(ForeignTaxStatusID Is Nothing, Nothing, SafeRows(RENNONOR.DataLayer.ForeignTaxStatus.Get(ForeignTaxStatusID).Data, 0)?.Field(Of String)(ForeignTaxStatus.Fields.FOREIGNTAXSTATUSNAME)),
                        If(OLD_ForeignTaxStatusID Is Nothing, Nothing, SafeRows(RENNONOR.DataLayer.ForeignTaxStatus.Get(OLD_ForeignTaxStatusID).Data, 0)?.Field(Of String)(ForeignTaxStatus.Fields.FOREIGNTAXSTATUSNAME)), False)
                    ' SpouseForeignTaxStatusID
                    CL.Compare("FEIE or FTC Status (Spouse)", SpouseForeignTaxStatusID,
                        OLD_SpouseForeignTaxStatusID, If(SpouseForeignTaxStatusID Is Nothing, Nothing, SafeRows(RENNONOR.DataLayer.ForeignTaxStatus.Get(SpouseForeignTaxStatusID).Data, 0)?.Field(Of String)(ForeignTaxStatus.Fields.FOREIGNTAXSTATUSNAME)),
                        If(OLD_SpouseForeignTaxStatusID Is Nothing, Nothing, SafeRows(RENNONOR.DataLayer.ForeignTaxStatus.Get(OLD_SpouseForeignTaxStatusID).Data, 0)?.Field(Of String)(ForeignTaxStatus.Fields.FOREIGNTAXSTATUSNAME)), False)
                    ' ForeignTaxNotes
                    CL.Compare("Notes", ForeignTaxNotes, OLD_ForeignTaxNotes, Nothing, Nothing, False)
                    ' Form3520YNAnswerID
                    CL.Compare("Form 3520?", Form3520YNAnswerID,
                        OLD_Form3520YNAnswerID, If(Form3520YNAnswerID Is Nothing, Nothing, SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, Form3520YNAnswerID, False, Nothing).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)),
                        If(OLD_Form3520YNAnswerID Is Nothing, Nothing, SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, OLD_Form3520YNAnswerID, False, Nothing).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)), False)
                    ' Form3520Qty
                    CL.Compare("Qty", Form3520Qty, OLD_Form3520Qty, Nothing, Nothing, False)
                    ' Form5471YNAnswerID
                    CL.Compare("Form 5471?", Form5471YNAnswerID,
                        OLD_Form5471YNAnswerID, If(Form5471YNAnswerID Is Nothing, Nothing, SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, Form5471YNAnswerID, False, Nothing).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)),
                        If(OLD_Form5471YNAnswerID Is Nothing, Nothing, SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, OLD_Form5471YNAnswerID, False, Nothing).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)), False)
                    ' Form5471Qty
                    CL.Compare("Qty", Form5471Qty, OLD_Form5471Qty, Nothing, Nothing, False)
                    ' Form8621YNAnswerID
                    CL.Compare("Form 8621?", Form8621YNAnswerID,
                        OLD_Form8621YNAnswerID, If(Form8621YNAnswerID Is Nothing, Nothing, SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, Form8621YNAnswerID, False, Nothing).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)),
                        If(OLD_Form8621YNAnswerID Is Nothing, Nothing, SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, OLD_Form8621YNAnswerID, False, Nothing).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)), False)
                    ' Form8621Qty
                    CL.Compare("Qty", Form8621Qty, OLD_Form8621Qty, Nothing, Nothing, False)
                    ' Form8858YNAnswerID
                    CL.Compare("Form 8858?", Form8858YNAnswerID,
                        OLD_Form8858YNAnswerID, If(Form8858YNAnswerID Is Nothing, Nothing, SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, Form8858YNAnswerID, False, Nothing).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)),
                        If(OLD_Form8858YNAnswerID Is Nothing, Nothing, SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, OLD_Form8858YNAnswerID, False, Nothing).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)), False)
                    ' Form8858Qty
                    CL.Compare("Qty", Form8858Qty, OLD_Form8858Qty, Nothing, Nothing, False)
                    ' Form8865YNAnswerID
                    CL.Compare("Form 8865?", Form8865YNAnswerID,
                        OLD_Form8865YNAnswerID, If(Form8865YNAnswerID Is Nothing, Nothing, SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, Form8865YNAnswerID, False, Nothing).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)),
                        If(OLD_Form8865YNAnswerID Is Nothing, Nothing, SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, OLD_Form8865YNAnswerID, False, Nothing).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)), False)
                    ' Form8865Qty
                    CL.Compare("Qty", Form8865Qty, OLD_Form8865Qty, Nothing, Nothing, False)
                    ' Form8938YNAnswerID
                    CL.Compare("Form 8938?", Form8938YNAnswerID,
                        OLD_Form8938YNAnswerID, If(Form8938YNAnswerID Is Nothing, Nothing, SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, Form8938YNAnswerID, False, Nothing).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)),
                        If(OLD_Form8938YNAnswerID Is Nothing, Nothing, SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, OLD_Form8938YNAnswerID, False, Nothing).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)), False)
                    ' Form8938Qty
                    CL.Compare("Qty", Form8938Qty, OLD_Form8938Qty, Nothing, Nothing, False)
                    ' FTCPaymentTypeID
                    CL.Compare("FTC Paid or Accrued?", FTCPaymentTypeID,
                        OLD_FTCPaymentTypeID, If(FTCPaymentTypeID Is Nothing, Nothing, SafeRows(RENNONOR.DataLayer.FTCPaymentType.Get(FTCPaymentTypeID).Data, 0)?.Field(Of String)(FTCPaymentType.Fields.FTCPAYMENTTYPENAME)),
                        If(OLD_FTCPaymentTypeID Is Nothing, Nothing, SafeRows(RENNONOR.DataLayer.FTCPaymentType.Get(OLD_FTCPaymentTypeID).Data, 0)?.Field(Of String)(FTCPaymentType.Fields.FTCPAYMENTTYPENAME)), False)
                    ' IsStreamLineProcess
                    CL.Compare("Streamline Process?", IsStreamLineProcess, OLD_IsStreamLineProcess, Nothing, Nothing, False)
                    ' IsTreatyResourcing
                    CL.Compare("Treaty Resourcing?", IsTreatyResourcing, OLD_IsTreatyResourcing, Nothing, Nothing, False)
                    ' OtherParticularsNotes
                    CL.Compare("Other Particulars", OtherParticularsNotes, OLD_OtherParticularsNotes, Nothing, Nothing, False)
                    ' ProjectComplexityID
                    CL.Compare("Complexity", ProjectComplexityID,
                        OLD_ProjectComplexityID, If(ProjectComplexityID Is Nothing, Nothing, SafeRows(RENNONOR.DataLayer.ProjectComplexity.Get(ProjectComplexityID).Data, 0)?.Field(Of String)(ProjectComplexity.Fields.PROJECTCOMPLEXITYNAME)),
                        If(OLD_ProjectComplexityID Is Nothing, Nothing, SafeRows(RENNONOR.DataLayer.ProjectComplexity.Get(OLD_ProjectComplexityID).Data, 0)?.Field(Of String)(ProjectComplexity.Fields.PROJECTCOMPLEXITYNAME)), False)
                    ' ProjectTypeID
                    CL.Compare("Project Type", ProjectTypeID,
                        OLD_ProjectTypeID, If(ProjectTypeID Is Nothing, Nothing, SafeRows(RENNONOR.DataLayer.ProjectType.Get(False, ProjectTypeID, Nothing, Nothing).Data, 0)?.Field(Of String)(ProjectType.Fields.PROJECTTYPENAME)),
                        If(OLD_ProjectTypeID Is Nothing, Nothing, SafeRows(RENNONOR.DataLayer.ProjectType.Get(False, OLD_ProjectTypeID, Nothing, Nothing).Data, 0)?.Field(Of String)(ProjectType.Fields.PROJECTTYPENAME)), False)
                    ' RentalPropertyYNAnswerID
                    CL.Compare("Rental Property?", RentalPropertyYNAnswerID,
                        OLD_RentalPropertyYNAnswerID, If(RentalPropertyYNAnswerID Is Nothing, Nothing, SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, RentalPropertyYNAnswerID, False, Nothing).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)),
                        If(OLD_RentalPropertyYNAnswerID Is Nothing, Nothing, SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, OLD_RentalPropertyYNAnswerID, False, Nothing).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)), False)
                    ' RentalPropertyQty
                    CL.Compare("Qty", RentalPropertyQty, OLD_RentalPropertyQty, Nothing, Nothing, False)
                    ' ResidenceStatusID
                    CL.Compare("FEIE Test", ResidenceStatusID,
                        OLD_ResidenceStatusID, If(ResidenceStatusID Is Nothing, Nothing, SafeRows(RENNONOR.DataLayer.ResidenceStatus.Get(ResidenceStatusID).Data, 0)?.Field(Of String)(ResidenceStatus.Fields.RESIDENCESTATUSNAME)),
                        If(OLD_ResidenceStatusID Is Nothing, Nothing, SafeRows(RENNONOR.DataLayer.ResidenceStatus.Get(OLD_ResidenceStatusID).Data, 0)?.Field(Of String)(ResidenceStatus.Fields.RESIDENCESTATUSNAME)), False)
                    ' SpouseResidenceStatusID
                    CL.Compare("FEIE Test (Spouse)", SpouseResidenceStatusID,
                        OLD_SpouseResidenceStatusID, If(SpouseResidenceStatusID Is Nothing, Nothing, SafeRows(RENNONOR.DataLayer.ResidenceStatus.Get(SpouseResidenceStatusID).Data, 0)?.Field(Of String)(ResidenceStatus.Fields.RESIDENCESTATUSNAME)),
                        If(OLD_SpouseResidenceStatusID Is Nothing, Nothing, SafeRows(RENNONOR.DataLayer.ResidenceStatus.Get(OLD_SpouseResidenceStatusID).Data, 0)?.Field(Of String)(ResidenceStatus.Fields.RESIDENCESTATUSNAME)), False)
                    ' ChildTaxCreditStatusID
                    CL.Compare("Child Tax Credit Status", ChildTaxCreditStatusID,
                        OLD_ChildTaxCreditStatusID, If(ChildTaxCreditStatusID Is Nothing, Nothing, SafeRows(RENNONOR.DataLayer.TaxCreditStatus.Get(ChildTaxCreditStatusID).Data, 0)?.Field(Of String)(TaxCreditStatus.Fields.TAXCREDITSTATUSNAME)),
                        If(OLD_ChildTaxCreditStatusID Is Nothing, Nothing, SafeRows(RENNONOR.DataLayer.TaxCreditStatus.Get(OLD_ChildTaxCreditStatusID).Data, 0)?.Field(Of String)(TaxCreditStatus.Fields.TAXCREDITSTATUSNAME)), False)
                    ' ResidenceNotes
                    CL.Compare("Notes", ResidenceNotes, OLD_ResidenceNotes, Nothing, Nothing, False)
                    ' SelfEmploymentYNAnswerID
                    CL.Compare("Self Employment?", SelfEmploymentYNAnswerID,
                        OLD_SelfEmploymentYNAnswerID, If(SelfEmploymentYNAnswerID Is Nothing, Nothing, SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, SelfEmploymentYNAnswerID, False, Nothing).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)),
                        If(OLD_SelfEmploymentYNAnswerID Is Nothing, Nothing, SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, OLD_SelfEmploymentYNAnswerID, False, Nothing).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)), False)
                    ' SelfEmploymentQty
                    CL.Compare("Qty", SelfEmploymentQty, OLD_SelfEmploymentQty, Nothing, Nothing, False)

                End If

#End Region

#Region " Save "

                ' A new connection for this call only; the inner Finally closes and disposes it
                ' whatever the outcome of the save.
                Dim appDBConnection As New Framework.Connection
                Dim cmd As SqlCommand
                ' Start time in ticks, passed as the second argument to each Finalise call in this
                ' block.
                Dim sw As Long = DateTime.Now.Ticks
                Dim procResultID As Integer?

                ' This inner Try turns database failures into a failed ProcResult instead of
                ' throwing; its Finally then expires cache, writes the change log and closes the
                ' connection.
                Try

                    ' A failed open becomes an exception carrying the connection's own error text,
                    ' so it ends up in the general Catch below like any other failure.
                    If Not appDBConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(appDBConnection.ConnectionError)

                    ' ** Save TaxReturn_Filing to the database
                    cmd = New SqlCommand With {.Connection = appDBConnection.Conn,
                                               .CommandType = CommandType.StoredProcedure,
                                               .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_Filing),
                                               .CommandText = procResult.ProcName}

                    ' These are the same SqlParameter objects held by procResult.Parameters; a
                    ' SqlParameter can belong to only one parameter collection at a time, so the
                    ' list cannot be added to a second command while this one holds it.
                    cmd.Parameters.AddRange(SP_PARAMETER_LIST.ToArray)
                    ' Any rows or row counts are ignored; the only output used is the TaxReturnID
                    ' parameter.
                    cmd.ExecuteNonQuery()

                    ' The procedure must hand back an ID; a NULL output is turned into an
                    ' exception, so the save is finalised through the general Catch with this
                    ' message instead of as a success.
                    If cmd.Parameters("@TaxReturnID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxReturnID")
                    ' The value is read back by its "@"-prefixed name. For an insert this is the
                    ' only place the new row's ID comes from, and the change-log code below uses
                    ' it to re-read the record.
                    procResult.ReturnValue = DirectCast(cmd.Parameters("@TaxReturnID").Value, Integer?)

                    ' Only non-web callers record a web cache expiry for this procedure, and any
                    ' failure earlier in the Try skips it.
                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_Filing)
                    ' Both error arguments are Nothing on this path, the successful one.
                    procResult.Finalise(customProcessName, sw, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' SqlException is caught first and goes in the fifth argument; because VB
                    ' takes the first matching Catch, moving the general Catch above this one
                    ' would swallow it there.
                    procResult.Finalise(customProcessName, sw, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    ' Every other exception, including the failed open and the missing-ID case
                    ' above, goes in the fourth argument.
                    procResult.Finalise(customProcessName, sw, Nothing, ex, Nothing, False)
                Finally

                    ' Runs in Finally so related cache is expired after every attempt, successful
                    ' or not, and before the saved record is read back for the change log.
                    CacheExpiry.ExpireSaveRelatedCache()

#Region " Change Log "

                    ' ** Save change logs to the database
                    If ChangeLogEnabled Then
                        ' A log entry needs all three conditions: logging on when the save
                        ' started, a successful save, and at least one change found by the helper.
                        ' A failed save therefore logs nothing even though its old values were
                        ' already read.
                        If procResult.Success Then
                            If CL.HasChanges Then
                                Dim TaxReturn_AfterData As CacheItem
                                ' Reads the record again by the returned ID only to take its
                                ' TAXRETURNFULLNAME for the log; SafeRows with ?. gives Nothing
                                ' for the name when no row comes back.
                                TaxReturn_AfterData = RENNONOR.DataLayer.TaxReturn.Get(procResult.ReturnValue)
                                ' New Integer? sends Nothing as the log entry's own ID. The second
                                ' argument is 1 for an insert and 2 for an update, and the entry
                                ' is tied to the returned record ID under
                                ' DBChangeLogKey.TaxReturn_Filing. An exception thrown by this
                                ' call is not caught by this method.
                                RENNONOR.DataLayer.ChangeLog.Save(New Integer?,
                                    If(IsNew, 1, 2),
                                    CL.ChangeText,
                                    procResult.ReturnValue,
                                    SafeRows(TaxReturn_AfterData.Data, 0)?.Field(Of String)(TaxReturn.Fields.TAXRETURNFULLNAME),
                                    ChangeLogParentID,
                                    ChangeLogParentName,
                                    Constants.Enums.DBChangeLogKey.TaxReturn_Filing,
                                    Nothing,
                                    Nothing,
                                    Nothing)
                            End If
                        End If
                    End If

                    ' Closing comes after the change-log work, so the connection stays open during
                    ' those extra reads and writes, which are not given this connection.
                    appDBConnection?.CloseConn()
                    appDBConnection.Dispose()

#End Region

                End Try

#End Region

                ' Reached after a success and after a caught database error alike, so callers must
                ' check procResult instead of relying on an exception.
                Return procResult

            Finally
                ' Runs on every exit from Save, including the early return after a failed read and
                ' exceptions that escape to the caller.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

#End Region

    End Class

End Namespace
