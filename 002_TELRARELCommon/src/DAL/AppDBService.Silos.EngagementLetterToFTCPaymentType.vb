Namespace DAL
    Partial Public Class AppDBService

#Region " Table References (Alphabetical Order) "

        ''' <summary>
        ''' Every accessor in this region uses the same pattern. The backing field stays Nothing
        ''' until its getter is first read. It then holds one API instance built from
        ''' DBConnection.AppDbCredentials as they are at that moment. So the credentials must be in
        ''' place before the first read of any accessor. A change made after an accessor is built
        ''' does not reach that accessor.
        ''' </summary>
        Public ReadOnly Property EngagementLetter_Sent() As Silos.EngagementLetter_Sent.API
            Get
                ' Construction runs only while the field is Nothing. Every later read on the same
                ' AppDBService returns the same instance, so any state it holds is shared by all
                ' callers of this service object. If the constructor throws, the field stays
                ' Nothing, and the next read tries again with whatever credentials are current
                ' then.
                If _engagementLetter_Sent Is Nothing Then _engagementLetter_Sent = New Silos.EngagementLetter_Sent.API(DBConnection.AppDbCredentials)
                ' The flag is set after construction, not before. If New throws, this line is
                ' never reached, so the flag never reports True for an accessor that failed to
                ' build. It is rewritten on every read, not just the first. That is harmless
                ' because this file only ever sets it to True.
                _engagementLetter_Sent_IsInstantiated = True
                ' A getter never returns Nothing. It either returns a constructed instance or lets
                ' the constructor's exception propagate.
                Return _engagementLetter_Sent
            End Get
        End Property

        ''' <summary>
        ''' The _IsInstantiated properties only read a flag. Checking one never creates its accessor
        ''' or reads the credentials, so callers can poll them to see which accessors have been
        ''' created without side effects.
        ''' </summary>
        Public ReadOnly Property EngagementLetter_SimpleList_IsInstantiated() As Boolean
            Get
                ' On a new AppDBService this returns False. It turns True only after a read of
                ' EngagementLetter_SimpleList whose constructor completes, and no getter in this
                ' region sets it back to False, so once True it stays True for that object.
                Return _engagementLetter_SimpleList_IsInstantiated
            End Get
        End Property
        ''' <summary>
        ''' The property type, the field's type and the type given to New all name
        ''' Silos.EngagementLetter_SimpleList.API. Adding or renaming an entry means changing those
        ''' three together, along with the flag field and its _IsInstantiated getter. The pair must
        ''' also go in its case-insensitive alphabetical place. Here "sent" precedes "simplelist"
        ''' because 'e' compares before 'i'.
        ''' </summary>
        Public ReadOnly Property EngagementLetter_SimpleList() As Silos.EngagementLetter_SimpleList.API
            Get
                ' Each accessor owns its own field and flag. Reading EngagementLetter_SimpleList
                ' does not create EngagementLetter_Sent or any other sibling, so a True flag here
                ' says nothing about the others.
                If _engagementLetter_SimpleList Is Nothing Then _engagementLetter_SimpleList = New Silos.EngagementLetter_SimpleList.API(DBConnection.AppDbCredentials)
                ' Worked trace for three reads in a row: the first finds the field Nothing, builds
                ' one API and sets the flag. The second and third skip construction and only
                ' rewrite True. That makes one constructor call in total, and all three reads
                ' return the same reference.
                _engagementLetter_SimpleList_IsInstantiated = True
                ' Callers may keep the returned reference. No getter in this region assigns the
                ' field again once it holds an instance, so a stored reference and a fresh read
                ' refer to the same object.
                Return _engagementLetter_SimpleList
            End Get
        End Property

        ''' <summary>
        ''' The TermsSent pair follows SimpleList because "simplelist" and "termssent" differ at
        ''' their first letters, 's' before 't'.
        ''' </summary>
        Public ReadOnly Property EngagementLetter_TermsSent_IsInstantiated() As Boolean
            Get
                Return _engagementLetter_TermsSent_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property EngagementLetter_TermsSent() As Silos.EngagementLetter_TermsSent.API
            Get
                ' DBConnection.AppDbCredentials is evaluated only on the read that finds the field
                ' Nothing. Later reads touch neither the credentials nor the constructor, so their
                ' whole cost is one Nothing test, one flag write and the return.
                If _engagementLetter_TermsSent Is Nothing Then _engagementLetter_TermsSent = New Silos.EngagementLetter_TermsSent.API(DBConnection.AppDbCredentials)
                _engagementLetter_TermsSent_IsInstantiated = True
                Return _engagementLetter_TermsSent
            End Get
        End Property

        ''' <summary>
        ''' EngagementLetterStatus sorts after the EngagementLetter_ entries. With case ignored, '_'
        ''' compares before 's'.
        ''' </summary>
        Public ReadOnly Property EngagementLetterStatus_IsInstantiated() As Boolean
            Get
                ' A True result means the Silos.EngagementLetterStatus.API constructor completed
                ' once on this service. It says nothing about any later call made on that
                ' instance, which succeeds or fails on its own.
                Return _engagementLetterStatus_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property EngagementLetterStatus() As Silos.EngagementLetterStatus.API
            Get
                ' The If tests the field, not the flag, so the field alone decides whether
                ' construction runs. The flag only mirrors that outcome for readers of
                ' EngagementLetterStatus_IsInstantiated.
                If _engagementLetterStatus Is Nothing Then _engagementLetterStatus = New Silos.EngagementLetterStatus.API(DBConnection.AppDbCredentials)
                _engagementLetterStatus_IsInstantiated = True
                Return _engagementLetterStatus
            End Get
        End Property

        ''' <summary>
        ''' ErrorLog sorts after EngagementLetterStatus because "en" and "er" first differ at 'n'
        ''' versus 'r'.
        ''' </summary>
        Public ReadOnly Property ErrorLog_IsInstantiated() As Boolean
            Get
                Return _errorLog_IsInstantiated
            End Get
        End Property
        ''' <summary>
        ''' ErrorLog and each ErrorLog_ variant below are separate instances with separate flags.
        ''' Reading ErrorLog_Retry, for example, leaves ErrorLog_IsInstantiated False.
        ''' </summary>
        Public ReadOnly Property ErrorLog() As Silos.ErrorLog.API
            Get
                ' The getter takes no parameters, so every caller on this service shares the one
                ' ErrorLog API. This property offers no way to get a second instance built from
                ' other credentials.
                If _errorLog Is Nothing Then _errorLog = New Silos.ErrorLog.API(DBConnection.AppDbCredentials)
                _errorLog_IsInstantiated = True
                Return _errorLog
            End Get
        End Property

        ''' <summary>
        ''' ErrorLog_Overnight comes after plain ErrorLog because a name that is a prefix of another
        ''' sorts first. It comes before ErrorLog_Retry because 'o' compares before 'r'.
        ''' </summary>
        Public ReadOnly Property ErrorLog_Overnight_IsInstantiated() As Boolean
            Get
                Return _errorLog_Overnight_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property ErrorLog_Overnight() As Silos.ErrorLog_Overnight.API
            Get
                ' Worked example: a run that reads only ErrorLog_Overnight turns this flag True.
                ' ErrorLog_IsInstantiated, ErrorLog_Retry_IsInstantiated and both SQLTimeout flags
                ' stay False.
                If _errorLog_Overnight Is Nothing Then _errorLog_Overnight = New Silos.ErrorLog_Overnight.API(DBConnection.AppDbCredentials)
                _errorLog_Overnight_IsInstantiated = True
                Return _errorLog_Overnight
            End Get
        End Property

        ''' <summary>
        ''' ErrorLog_Retry precedes the SQLTimeout pair because 'r' compares before 's'.
        ''' </summary>
        Public ReadOnly Property ErrorLog_Retry_IsInstantiated() As Boolean
            Get
                Return _errorLog_Retry_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property ErrorLog_Retry() As Silos.ErrorLog_Retry.API
            Get
                ' Each field name is the property name with its first letter lowered and an
                ' underscore in front, so ErrorLog_Retry becomes _errorLog_Retry, and the flag
                ' adds _IsInstantiated. Every entry in the region keeps this rule, including
                ' _fBARAccountType and _fTCPaymentType.
                If _errorLog_Retry Is Nothing Then _errorLog_Retry = New Silos.ErrorLog_Retry.API(DBConnection.AppDbCredentials)
                _errorLog_Retry_IsInstantiated = True
                Return _errorLog_Retry
            End Get
        End Property

        ''' <summary>
        ''' The two SQLTimeout entries share the text "sqltimeout" and split at 'a' versus 'l', so
        ''' AlertText comes first.
        ''' </summary>
        Public ReadOnly Property ErrorLog_SQLTimeoutAlertText_IsInstantiated() As Boolean
            Get
                Return _errorLog_SQLTimeoutAlertText_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property ErrorLog_SQLTimeoutAlertText() As Silos.ErrorLog_SQLTimeoutAlertText.API
            Get
                ' ErrorLog_SQLTimeoutAlertText and ErrorLog_SQLTimeoutList each get their own API
                ' instance even though their names overlap. Reading one leaves the other's field
                ' Nothing.
                If _errorLog_SQLTimeoutAlertText Is Nothing Then _errorLog_SQLTimeoutAlertText = New Silos.ErrorLog_SQLTimeoutAlertText.API(DBConnection.AppDbCredentials)
                _errorLog_SQLTimeoutAlertText_IsInstantiated = True
                Return _errorLog_SQLTimeoutAlertText
            End Get
        End Property

        Public ReadOnly Property ErrorLog_SQLTimeoutList_IsInstantiated() As Boolean
            Get
                Return _errorLog_SQLTimeoutList_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property ErrorLog_SQLTimeoutList() As Silos.ErrorLog_SQLTimeoutList.API
            Get
                ' ErrorLog_SQLTimeoutList ends the ErrorLog group. A new ErrorLog_ entry belongs
                ' inside that group at its alphabetical place, not after ErrorType.
                If _errorLog_SQLTimeoutList Is Nothing Then _errorLog_SQLTimeoutList = New Silos.ErrorLog_SQLTimeoutList.API(DBConnection.AppDbCredentials)
                _errorLog_SQLTimeoutList_IsInstantiated = True
                Return _errorLog_SQLTimeoutList
            End Get
        End Property

        ''' <summary>
        ''' ErrorType follows every ErrorLog name because "errorl" and "errort" differ at 'l' versus
        ''' 't'.
        ''' </summary>
        Public ReadOnly Property ErrorType_IsInstantiated() As Boolean
            Get
                Return _errorType_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property ErrorType() As Silos.ErrorType.API
            Get
                ' Reading ErrorType creates neither ErrorLog nor any ErrorLog_ accessor, even
                ' though the names share the "Error" prefix. Each entry depends only on its own
                ' field.
                If _errorType Is Nothing Then _errorType = New Silos.ErrorType.API(DBConnection.AppDbCredentials)
                _errorType_IsInstantiated = True
                Return _errorType
            End Get
        End Property

        ''' <summary>
        ''' EventLog follows ErrorType because "er" and "ev" differ at the second letter.
        ''' </summary>
        Public ReadOnly Property EventLog_IsInstantiated() As Boolean
            Get
                Return _eventLog_IsInstantiated
            End Get
        End Property
        ''' <summary>
        ''' The EventLog_ entries that follow are each built on demand in their own right. Reading
        ''' EventLog creates only EventLog, not any of the list, notes or export accessors.
        ''' </summary>
        Public ReadOnly Property EventLog() As Silos.EventLog.API
            Get
                If _eventLog Is Nothing Then _eventLog = New Silos.EventLog.API(DBConnection.AppDbCredentials)
                _eventLog_IsInstantiated = True
                Return _eventLog
            End Get
        End Property

        ''' <summary>
        ''' AutoComplete is the first EventLog_ entry because 'a' is the lowest letter among the
        ''' suffixes that follow.
        ''' </summary>
        Public ReadOnly Property EventLog_AutoComplete_IsInstantiated() As Boolean
            Get
                Return _eventLog_AutoComplete_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property EventLog_AutoComplete() As Silos.EventLog_AutoComplete.API
            Get
                ' Worked example: reading EventLog_AutoComplete twice and EventLog once runs two
                ' constructions in total, one per field, and sets exactly two flags to True.
                If _eventLog_AutoComplete Is Nothing Then _eventLog_AutoComplete = New Silos.EventLog_AutoComplete.API(DBConnection.AppDbCredentials)
                _eventLog_AutoComplete_IsInstantiated = True
                Return _eventLog_AutoComplete
            End Get
        End Property

        ''' <summary>
        ''' The CCH entries are ordered by the letter after "cch". "cchc" precedes "ccht" because
        ''' 'c' compares before 't'.
        ''' </summary>
        Public ReadOnly Property EventLog_CCHClientExport_IsInstantiated() As Boolean
            Get
                Return _eventLog_CCHClientExport_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property EventLog_CCHClientExport() As Silos.EventLog_CCHClientExport.API
            Get
                If _eventLog_CCHClientExport Is Nothing Then _eventLog_CCHClientExport = New Silos.EventLog_CCHClientExport.API(DBConnection.AppDbCredentials)
                _eventLog_CCHClientExport_IsInstantiated = True
                Return _eventLog_CCHClientExport
            End Get
        End Property

        ''' <summary>
        ''' CCHTaxReturnExport and CCHTaxReturnImport split at 'e' versus 'i', so Export comes
        ''' first.
        ''' </summary>
        Public ReadOnly Property EventLog_CCHTaxReturnExport_IsInstantiated() As Boolean
            Get
                Return _eventLog_CCHTaxReturnExport_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property EventLog_CCHTaxReturnExport() As Silos.EventLog_CCHTaxReturnExport.API
            Get
                ' Export and Import are separate silos with separate fields. A caller that needs
                ' both reads two properties and gets two unrelated instances.
                If _eventLog_CCHTaxReturnExport Is Nothing Then _eventLog_CCHTaxReturnExport = New Silos.EventLog_CCHTaxReturnExport.API(DBConnection.AppDbCredentials)
                _eventLog_CCHTaxReturnExport_IsInstantiated = True
                Return _eventLog_CCHTaxReturnExport
            End Get
        End Property

        Public ReadOnly Property EventLog_CCHTaxReturnImport_IsInstantiated() As Boolean
            Get
                Return _eventLog_CCHTaxReturnImport_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property EventLog_CCHTaxReturnImport() As Silos.EventLog_CCHTaxReturnImport.API
            Get
                If _eventLog_CCHTaxReturnImport Is Nothing Then _eventLog_CCHTaxReturnImport = New Silos.EventLog_CCHTaxReturnImport.API(DBConnection.AppDbCredentials)
                _eventLog_CCHTaxReturnImport_IsInstantiated = True
                Return _eventLog_CCHTaxReturnImport
            End Get
        End Property

        ''' <summary>
        ''' All four CCH entries sit before EventLog_Complete because "cch" and "com" differ at 'c'
        ''' versus 'o'.
        ''' </summary>
        Public ReadOnly Property EventLog_Complete_IsInstantiated() As Boolean
            Get
                Return _eventLog_Complete_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property EventLog_Complete() As Silos.EventLog_Complete.API
            Get
                If _eventLog_Complete Is Nothing Then _eventLog_Complete = New Silos.EventLog_Complete.API(DBConnection.AppDbCredentials)
                _eventLog_Complete_IsInstantiated = True
                Return _eventLog_Complete
            End Get
        End Property

        ''' <summary>
        ''' DeploymentList, InProgressList and List then follow in the order 'd', 'i', 'l'.
        ''' </summary>
        Public ReadOnly Property EventLog_DeploymentList_IsInstantiated() As Boolean
            Get
                Return _eventLog_DeploymentList_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property EventLog_DeploymentList() As Silos.EventLog_DeploymentList.API
            Get
                If _eventLog_DeploymentList Is Nothing Then _eventLog_DeploymentList = New Silos.EventLog_DeploymentList.API(DBConnection.AppDbCredentials)
                _eventLog_DeploymentList_IsInstantiated = True
                Return _eventLog_DeploymentList
            End Get
        End Property

        Public ReadOnly Property EventLog_InProgressList_IsInstantiated() As Boolean
            Get
                Return _eventLog_InProgressList_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property EventLog_InProgressList() As Silos.EventLog_InProgressList.API
            Get
                If _eventLog_InProgressList Is Nothing Then _eventLog_InProgressList = New Silos.EventLog_InProgressList.API(DBConnection.AppDbCredentials)
                _eventLog_InProgressList_IsInstantiated = True
                Return _eventLog_InProgressList
            End Get
        End Property

        ''' <summary>
        ''' EventLog_List comes after EventLog_InProgressList ('i' before 'l') and before
        ''' EventLog_Notes ('l' before 'n'). EventLog_Overnight then closes the group with 'o'.
        ''' </summary>
        Public ReadOnly Property EventLog_List_IsInstantiated() As Boolean
            Get
                Return _eventLog_List_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property EventLog_List() As Silos.EventLog_List.API
            Get
                ' EventLog_List and EventLog_InProgressList are distinct accessors. A True
                ' EventLog_List_IsInstantiated does not mean the in-progress list was ever built.
                If _eventLog_List Is Nothing Then _eventLog_List = New Silos.EventLog_List.API(DBConnection.AppDbCredentials)
                _eventLog_List_IsInstantiated = True
                Return _eventLog_List
            End Get
        End Property

        Public ReadOnly Property EventLog_Notes_IsInstantiated() As Boolean
            Get
                Return _eventLog_Notes_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property EventLog_Notes() As Silos.EventLog_Notes.API
            Get
                If _eventLog_Notes Is Nothing Then _eventLog_Notes = New Silos.EventLog_Notes.API(DBConnection.AppDbCredentials)
                _eventLog_Notes_IsInstantiated = True
                Return _eventLog_Notes
            End Get
        End Property

        Public ReadOnly Property EventLog_Overnight_IsInstantiated() As Boolean
            Get
                ' EventLog_Overnight and ErrorLog_Overnight are unrelated entries in different
                ' groups, each with its own field and flag.
                Return _eventLog_Overnight_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property EventLog_Overnight() As Silos.EventLog_Overnight.API
            Get
                If _eventLog_Overnight Is Nothing Then _eventLog_Overnight = New Silos.EventLog_Overnight.API(DBConnection.AppDbCredentials)
                _eventLog_Overnight_IsInstantiated = True
                Return _eventLog_Overnight
            End Get
        End Property

        ''' <summary>
        ''' EventStatus follows all EventLog entries because "eventl" and "events" differ at 'l'
        ''' versus 's'.
        ''' </summary>
        Public ReadOnly Property EventStatus_IsInstantiated() As Boolean
            Get
                Return _eventStatus_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property EventStatus() As Silos.EventStatus.API
            Get
                If _eventStatus Is Nothing Then _eventStatus = New Silos.EventStatus.API(DBConnection.AppDbCredentials)
                _eventStatus_IsInstantiated = True
                Return _eventStatus
            End Get
        End Property
        ''' <summary>
        ''' The ExchangeRate family is split into separate accessors: Commit, Import, InvalidImport,
        ''' ValidImport, and the Import_ Delete, DeleteInvalid and Validate entries. Each is created
        ''' only when its own getter is read. After a run that reads only ExchangeRate_Import and
        ''' ExchangeRate_Commit, those two flags are True and the rest of the family stays False.
        ''' </summary>
        Public ReadOnly Property ExchangeRate_IsInstantiated() As Boolean
            Get
                Return _exchangeRate_IsInstantiated
            End Get
        End Property
        ''' <summary>
        ''' ExchangeRate sorts after EventStatus because "ev" and "ex" differ at the second letter.
        ''' </summary>
        Public ReadOnly Property ExchangeRate() As Silos.ExchangeRate.API
            Get
                ' Plain ExchangeRate precedes ExchangeRate_Commit because a name that is a prefix
                ' of another sorts ahead of it.
                If _exchangeRate Is Nothing Then _exchangeRate = New Silos.ExchangeRate.API(DBConnection.AppDbCredentials)
                _exchangeRate_IsInstantiated = True
                Return _exchangeRate
            End Get
        End Property

        ''' <summary>
        ''' ExchangeRate_Commit sorts before ExchangeRateDate because, with case ignored, '_'
        ''' compares before 'd'. New entries must keep this case-insensitive order, with underscore
        ''' ahead of letters.
        ''' </summary>
        Public ReadOnly Property ExchangeRate_Commit_IsInstantiated() As Boolean
            Get
                Return _exchangeRate_Commit_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property ExchangeRate_Commit() As Silos.ExchangeRate_Commit.API
            Get
                If _exchangeRate_Commit Is Nothing Then _exchangeRate_Commit = New Silos.ExchangeRate_Commit.API(DBConnection.AppDbCredentials)
                _exchangeRate_Commit_IsInstantiated = True
                Return _exchangeRate_Commit
            End Get
        End Property

        ''' <summary>
        ''' Commit, Import, InvalidImport and ValidImport follow in that order. 'c' precedes 'i'.
        ''' "import" precedes "invalidimport" at 'm' versus 'n'. Then 'v' comes last.
        ''' </summary>
        Public ReadOnly Property ExchangeRate_Import_IsInstantiated() As Boolean
            Get
                Return _exchangeRate_Import_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property ExchangeRate_Import() As Silos.ExchangeRate_Import.API
            Get
                ' ExchangeRate_Import and ExchangeRate_InvalidImport each hold their own instance.
                ' Building one does not build the other, despite the shared "Import" text.
                If _exchangeRate_Import Is Nothing Then _exchangeRate_Import = New Silos.ExchangeRate_Import.API(DBConnection.AppDbCredentials)
                _exchangeRate_Import_IsInstantiated = True
                Return _exchangeRate_Import
            End Get
        End Property

        Public ReadOnly Property ExchangeRate_InvalidImport_IsInstantiated() As Boolean
            Get
                Return _exchangeRate_InvalidImport_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property ExchangeRate_InvalidImport() As Silos.ExchangeRate_InvalidImport.API
            Get
                If _exchangeRate_InvalidImport Is Nothing Then _exchangeRate_InvalidImport = New Silos.ExchangeRate_InvalidImport.API(DBConnection.AppDbCredentials)
                _exchangeRate_InvalidImport_IsInstantiated = True
                Return _exchangeRate_InvalidImport
            End Get
        End Property

        Public ReadOnly Property ExchangeRate_ValidImport_IsInstantiated() As Boolean
            Get
                Return _exchangeRate_ValidImport_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property ExchangeRate_ValidImport() As Silos.ExchangeRate_ValidImport.API
            Get
                ' Worked example: after reads of ExchangeRate_ValidImport and
                ' ExchangeRate_InvalidImport, both of their flags are True and two constructors
                ' have run. ExchangeRate_Import_IsInstantiated is still False.
                If _exchangeRate_ValidImport Is Nothing Then _exchangeRate_ValidImport = New Silos.ExchangeRate_ValidImport.API(DBConnection.AppDbCredentials)
                _exchangeRate_ValidImport_IsInstantiated = True
                Return _exchangeRate_ValidImport
            End Get
        End Property

        ''' <summary>
        ''' ExchangeRateDate shares a prefix with ExchangeRate but none of its state.
        ''' ExchangeRateDate_Import and ExchangeRate_Import have distinct fields and flags, and
        ''' creating one does not create the other.
        ''' </summary>
        Public ReadOnly Property ExchangeRateDate_IsInstantiated() As Boolean
            Get
                ' The ExchangeRateDate group repeats the ExchangeRate layout: plain, Commit,
                ' Import, InvalidImport and ValidImport, in the same relative order and for the
                ' same letter comparisons.
                Return _exchangeRateDate_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property ExchangeRateDate() As Silos.ExchangeRateDate.API
            Get
                If _exchangeRateDate Is Nothing Then _exchangeRateDate = New Silos.ExchangeRateDate.API(DBConnection.AppDbCredentials)
                _exchangeRateDate_IsInstantiated = True
                Return _exchangeRateDate
            End Get
        End Property

        Public ReadOnly Property ExchangeRateDate_Commit_IsInstantiated() As Boolean
            Get
                Return _exchangeRateDate_Commit_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property ExchangeRateDate_Commit() As Silos.ExchangeRateDate_Commit.API
            Get
                ' This accessor builds Silos.ExchangeRateDate_Commit.API, not
                ' Silos.ExchangeRate_Commit.API. When copying an entry between the two groups,
                ' each of the three type names and both field names must be changed.
                If _exchangeRateDate_Commit Is Nothing Then _exchangeRateDate_Commit = New Silos.ExchangeRateDate_Commit.API(DBConnection.AppDbCredentials)
                _exchangeRateDate_Commit_IsInstantiated = True
                Return _exchangeRateDate_Commit
            End Get
        End Property

        Public ReadOnly Property ExchangeRateDate_Import_IsInstantiated() As Boolean
            Get
                Return _exchangeRateDate_Import_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property ExchangeRateDate_Import() As Silos.ExchangeRateDate_Import.API
            Get
                If _exchangeRateDate_Import Is Nothing Then _exchangeRateDate_Import = New Silos.ExchangeRateDate_Import.API(DBConnection.AppDbCredentials)
                _exchangeRateDate_Import_IsInstantiated = True
                Return _exchangeRateDate_Import
            End Get
        End Property

        Public ReadOnly Property ExchangeRateDate_InvalidImport_IsInstantiated() As Boolean
            Get
                Return _exchangeRateDate_InvalidImport_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property ExchangeRateDate_InvalidImport() As Silos.ExchangeRateDate_InvalidImport.API
            Get
                ' Worked example: suppose the first read of ExchangeRateDate_InvalidImport throws
                ' and a second read succeeds. The constructor has then run twice, the field holds
                ' the instance from the second run, and the flag is True.
                If _exchangeRateDate_InvalidImport Is Nothing Then _exchangeRateDate_InvalidImport = New Silos.ExchangeRateDate_InvalidImport.API(DBConnection.AppDbCredentials)
                _exchangeRateDate_InvalidImport_IsInstantiated = True
                Return _exchangeRateDate_InvalidImport
            End Get
        End Property

        Public ReadOnly Property ExchangeRateDate_ValidImport_IsInstantiated() As Boolean
            Get
                Return _exchangeRateDate_ValidImport_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property ExchangeRateDate_ValidImport() As Silos.ExchangeRateDate_ValidImport.API
            Get
                If _exchangeRateDate_ValidImport Is Nothing Then _exchangeRateDate_ValidImport = New Silos.ExchangeRateDate_ValidImport.API(DBConnection.AppDbCredentials)
                _exchangeRateDate_ValidImport_IsInstantiated = True
                Return _exchangeRateDate_ValidImport
            End Get
        End Property

        ''' <summary>
        ''' The ExchangeRateDateImport_ entries come after ExchangeRateDate_ValidImport. At the
        ''' first differing character, '_' compares before 'i', so every ExchangeRateDate_ name
        ''' sorts ahead of them.
        ''' </summary>
        Public ReadOnly Property ExchangeRateDateImport_Delete_IsInstantiated() As Boolean
            Get
                ' Delete precedes DeleteInvalid because the shorter name is a prefix of the longer
                ' one. Validate comes last with 'v'.
                Return _exchangeRateDateImport_Delete_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property ExchangeRateDateImport_Delete() As Silos.ExchangeRateDateImport_Delete.API
            Get
                ' ExchangeRateDateImport_Delete is separate from ExchangeRateImport_Delete further
                ' down. The two names differ only by "Date", and the entries share no field or
                ' flag.
                If _exchangeRateDateImport_Delete Is Nothing Then _exchangeRateDateImport_Delete = New Silos.ExchangeRateDateImport_Delete.API(DBConnection.AppDbCredentials)
                _exchangeRateDateImport_Delete_IsInstantiated = True
                Return _exchangeRateDateImport_Delete
            End Get
        End Property

        Public ReadOnly Property ExchangeRateDateImport_DeleteInvalid_IsInstantiated() As Boolean
            Get
                Return _exchangeRateDateImport_DeleteInvalid_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property ExchangeRateDateImport_DeleteInvalid() As Silos.ExchangeRateDateImport_DeleteInvalid.API
            Get
                If _exchangeRateDateImport_DeleteInvalid Is Nothing Then _exchangeRateDateImport_DeleteInvalid = New Silos.ExchangeRateDateImport_DeleteInvalid.API(DBConnection.AppDbCredentials)
                _exchangeRateDateImport_DeleteInvalid_IsInstantiated = True
                Return _exchangeRateDateImport_DeleteInvalid
            End Get
        End Property

        Public ReadOnly Property ExchangeRateDateImport_Validate_IsInstantiated() As Boolean
            Get
                Return _exchangeRateDateImport_Validate_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property ExchangeRateDateImport_Validate() As Silos.ExchangeRateDateImport_Validate.API
            Get
                ' Each ExchangeRateDateImport_ entry builds its own instance, so Delete,
                ' DeleteInvalid and Validate can be read in any order. Nothing in these getters
                ' requires one to exist before another.
                If _exchangeRateDateImport_Validate Is Nothing Then _exchangeRateDateImport_Validate = New Silos.ExchangeRateDateImport_Validate.API(DBConnection.AppDbCredentials)
                _exchangeRateDateImport_Validate_IsInstantiated = True
                Return _exchangeRateDateImport_Validate
            End Get
        End Property

        ''' <summary>
        ''' The ExchangeRateImport_ entries sort after all ExchangeRateDate names. At the first
        ''' difference, 'd' compares before 'i'.
        ''' </summary>
        Public ReadOnly Property ExchangeRateImport_Delete_IsInstantiated() As Boolean
            Get
                ' The ExchangeRateImport_ entries keep the same internal order as the
                ' ExchangeRateDateImport_ ones: Delete, DeleteInvalid, then Validate.
                Return _exchangeRateImport_Delete_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property ExchangeRateImport_Delete() As Silos.ExchangeRateImport_Delete.API
            Get
                If _exchangeRateImport_Delete Is Nothing Then _exchangeRateImport_Delete = New Silos.ExchangeRateImport_Delete.API(DBConnection.AppDbCredentials)
                _exchangeRateImport_Delete_IsInstantiated = True
                Return _exchangeRateImport_Delete
            End Get
        End Property

        Public ReadOnly Property ExchangeRateImport_DeleteInvalid_IsInstantiated() As Boolean
            Get
                Return _exchangeRateImport_DeleteInvalid_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property ExchangeRateImport_DeleteInvalid() As Silos.ExchangeRateImport_DeleteInvalid.API
            Get
                ' Worked example: a caller that reads only ExchangeRateImport_DeleteInvalid
                ' triggers exactly one construction. Of the three ExchangeRateImport_ flags, only
                ' ExchangeRateImport_DeleteInvalid_IsInstantiated turns True.
                If _exchangeRateImport_DeleteInvalid Is Nothing Then _exchangeRateImport_DeleteInvalid = New Silos.ExchangeRateImport_DeleteInvalid.API(DBConnection.AppDbCredentials)
                _exchangeRateImport_DeleteInvalid_IsInstantiated = True
                Return _exchangeRateImport_DeleteInvalid
            End Get
        End Property

        Public ReadOnly Property ExchangeRateImport_Validate_IsInstantiated() As Boolean
            Get
                Return _exchangeRateImport_Validate_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property ExchangeRateImport_Validate() As Silos.ExchangeRateImport_Validate.API
            Get
                If _exchangeRateImport_Validate Is Nothing Then _exchangeRateImport_Validate = New Silos.ExchangeRateImport_Validate.API(DBConnection.AppDbCredentials)
                _exchangeRateImport_Validate_IsInstantiated = True
                Return _exchangeRateImport_Validate
            End Get
        End Property

        ''' <summary>
        ''' ExchangeRateSource closes the ExchangeRate entries because "exchangeratei" and
        ''' "exchangerates" differ at 'i' versus 's'.
        ''' </summary>
        Public ReadOnly Property ExchangeRateSource_IsInstantiated() As Boolean
            Get
                Return _exchangeRateSource_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property ExchangeRateSource() As Silos.ExchangeRateSource.API
            Get
                If _exchangeRateSource Is Nothing Then _exchangeRateSource = New Silos.ExchangeRateSource.API(DBConnection.AppDbCredentials)
                _exchangeRateSource_IsInstantiated = True
                Return _exchangeRateSource
            End Get
        End Property

        ''' <summary>
        ''' ExpenseCategory follows every ExchangeRate name because "exc" and "exp" differ at 'c'
        ''' versus 'p'.
        ''' </summary>
        Public ReadOnly Property ExpenseCategory_IsInstantiated() As Boolean
            Get
                Return _expenseCategory_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property ExpenseCategory() As Silos.ExpenseCategory.API
            Get
                If _expenseCategory Is Nothing Then _expenseCategory = New Silos.ExpenseCategory.API(DBConnection.AppDbCredentials)
                _expenseCategory_IsInstantiated = True
                Return _expenseCategory
            End Get
        End Property

        ''' <summary>
        ''' ExpenseType follows ExpenseCategory at 'c' versus 't'. ExpenseType_ByTaxProperty then
        ''' follows plain ExpenseType because the shorter name is its prefix.
        ''' </summary>
        Public ReadOnly Property ExpenseType_IsInstantiated() As Boolean
            Get
                Return _expenseType_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property ExpenseType() As Silos.ExpenseType.API
            Get
                If _expenseType Is Nothing Then _expenseType = New Silos.ExpenseType.API(DBConnection.AppDbCredentials)
                _expenseType_IsInstantiated = True
                Return _expenseType
            End Get
        End Property

        Public ReadOnly Property ExpenseType_ByTaxProperty_IsInstantiated() As Boolean
            Get
                Return _expenseType_ByTaxProperty_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property ExpenseType_ByTaxProperty() As Silos.ExpenseType_ByTaxProperty.API
            Get
                ' ExpenseType and ExpenseType_ByTaxProperty are built from separate Silos types.
                ' Reading the ByTaxProperty variant leaves ExpenseType_IsInstantiated False.
                If _expenseType_ByTaxProperty Is Nothing Then _expenseType_ByTaxProperty = New Silos.ExpenseType_ByTaxProperty.API(DBConnection.AppDbCredentials)
                _expenseType_ByTaxProperty_IsInstantiated = True
                Return _expenseType_ByTaxProperty
            End Get
        End Property

        ''' <summary>
        ''' The Extension entries come after the Expense ones because "exp" and "ext" differ at 'p'
        ''' versus 't'. Within them, Status precedes Type at 's' versus 't'.
        ''' </summary>
        Public ReadOnly Property ExtensionStatus_IsInstantiated() As Boolean
            Get
                Return _extensionStatus_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property ExtensionStatus() As Silos.ExtensionStatus.API
            Get
                If _extensionStatus Is Nothing Then _extensionStatus = New Silos.ExtensionStatus.API(DBConnection.AppDbCredentials)
                _extensionStatus_IsInstantiated = True
                Return _extensionStatus
            End Get
        End Property

        Public ReadOnly Property ExtensionType_IsInstantiated() As Boolean
            Get
                Return _extensionType_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property ExtensionType() As Silos.ExtensionType.API
            Get
                If _extensionType Is Nothing Then _extensionType = New Silos.ExtensionType.API(DBConnection.AppDbCredentials)
                _extensionType_IsInstantiated = True
                Return _extensionType
            End Get
        End Property

        Public ReadOnly Property ExtensionType_ExtensionDate_IsInstantiated() As Boolean
            Get
                Return _extensionType_ExtensionDate_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property ExtensionType_ExtensionDate() As Silos.ExtensionType_ExtensionDate.API
            Get
                ' ExtensionType_ExtensionDate has its own field, so reading it neither needs nor
                ' creates the plain ExtensionType instance.
                If _extensionType_ExtensionDate Is Nothing Then _extensionType_ExtensionDate = New Silos.ExtensionType_ExtensionDate.API(DBConnection.AppDbCredentials)
                _extensionType_ExtensionDate_IsInstantiated = True
                Return _extensionType_ExtensionDate
            End Get
        End Property

        ''' <summary>
        ''' FBARAccountType begins the F entries and follows every name that starts with E.
        ''' </summary>
        Public ReadOnly Property FBARAccountType_IsInstantiated() As Boolean
            Get
                Return _fBARAccountType_IsInstantiated
            End Get
        End Property
        ''' <summary>
        ''' FBARAccountType sorts ahead of FileRef. With case ignored, the second letters 'b' and
        ''' 'i' decide the order.
        ''' </summary>
        Public ReadOnly Property FBARAccountType() As Silos.FBARAccountType.API
            Get
                If _fBARAccountType Is Nothing Then _fBARAccountType = New Silos.FBARAccountType.API(DBConnection.AppDbCredentials)
                _fBARAccountType_IsInstantiated = True
                Return _fBARAccountType
            End Get
        End Property

        Public ReadOnly Property FileRef_IsInstantiated() As Boolean
            Get
                Return _fileRef_IsInstantiated
            End Get
        End Property
        ''' <summary>
        ''' FileRef, FileRef_FileStorageList and FileRef_OrphanList are three independent instances.
        ''' Reading either list accessor does not create FileRef.
        ''' </summary>
        Public ReadOnly Property FileRef() As Silos.FileRef.API
            Get
                If _fileRef Is Nothing Then _fileRef = New Silos.FileRef.API(DBConnection.AppDbCredentials)
                _fileRef_IsInstantiated = True
                Return _fileRef
            End Get
        End Property

        ''' <summary>
        ''' FileStorageList precedes OrphanList at 'f' versus 'o', and both follow plain FileRef.
        ''' </summary>
        Public ReadOnly Property FileRef_FileStorageList_IsInstantiated() As Boolean
            Get
                Return _fileRef_FileStorageList_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property FileRef_FileStorageList() As Silos.FileRef_FileStorageList.API
            Get
                If _fileRef_FileStorageList Is Nothing Then _fileRef_FileStorageList = New Silos.FileRef_FileStorageList.API(DBConnection.AppDbCredentials)
                _fileRef_FileStorageList_IsInstantiated = True
                Return _fileRef_FileStorageList
            End Get
        End Property

        Public ReadOnly Property FileRef_OrphanList_IsInstantiated() As Boolean
            Get
                Return _fileRef_OrphanList_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property FileRef_OrphanList() As Silos.FileRef_OrphanList.API
            Get
                ' Worked example: reading FileRef_OrphanList and then FileRef gives two
                ' constructions and two True flags. FileRef_FileStorageList_IsInstantiated stays
                ' False.
                If _fileRef_OrphanList Is Nothing Then _fileRef_OrphanList = New Silos.FileRef_OrphanList.API(DBConnection.AppDbCredentials)
                _fileRef_OrphanList_IsInstantiated = True
                Return _fileRef_OrphanList
            End Get
        End Property

        Public ReadOnly Property FileSubType_IsInstantiated() As Boolean
            Get
                Return _fileSubType_IsInstantiated
            End Get
        End Property
        ''' <summary>
        ''' FileSubType sorts before FilingMethod. "files" and "filin" first differ at 'e' versus
        ''' 'i'.
        ''' </summary>
        Public ReadOnly Property FileSubType() As Silos.FileSubType.API
            Get
                If _fileSubType Is Nothing Then _fileSubType = New Silos.FileSubType.API(DBConnection.AppDbCredentials)
                _fileSubType_IsInstantiated = True
                Return _fileSubType
            End Get
        End Property

        ''' <summary>
        ''' FilingMethod and FilingStatus share the text "filing" and split at 'm' versus 's'.
        ''' </summary>
        Public ReadOnly Property FilingMethod_IsInstantiated() As Boolean
            Get
                Return _filingMethod_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property FilingMethod() As Silos.FilingMethod.API
            Get
                If _filingMethod Is Nothing Then _filingMethod = New Silos.FilingMethod.API(DBConnection.AppDbCredentials)
                _filingMethod_IsInstantiated = True
                Return _filingMethod
            End Get
        End Property

        Public ReadOnly Property FilingStatus_IsInstantiated() As Boolean
            Get
                Return _filingStatus_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property FilingStatus() As Silos.FilingStatus.API
            Get
                If _filingStatus Is Nothing Then _filingStatus = New Silos.FilingStatus.API(DBConnection.AppDbCredentials)
                _filingStatus_IsInstantiated = True
                Return _filingStatus
            End Get
        End Property

        ''' <summary>
        ''' ForeignTaxStatus follows FilingStatus because "fil" and "for" differ at 'i' versus 'o'.
        ''' </summary>
        Public ReadOnly Property ForeignTaxStatus_IsInstantiated() As Boolean
            Get
                Return _foreignTaxStatus_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property ForeignTaxStatus() As Silos.ForeignTaxStatus.API
            Get
                If _foreignTaxStatus Is Nothing Then _foreignTaxStatus = New Silos.ForeignTaxStatus.API(DBConnection.AppDbCredentials)
                _foreignTaxStatus_IsInstantiated = True
                Return _foreignTaxStatus
            End Get
        End Property

        Public ReadOnly Property Form1099AnswerType_IsInstantiated() As Boolean
            Get
                Return _form1099AnswerType_IsInstantiated
            End Get
        End Property
        ''' <summary>
        ''' Form1099AnswerType sorts after ForeignTaxStatus. "forei" and "form1" first differ at 'e'
        ''' versus 'm'.
        ''' </summary>
        Public ReadOnly Property Form1099AnswerType() As Silos.Form1099AnswerType.API
            Get
                If _form1099AnswerType Is Nothing Then _form1099AnswerType = New Silos.Form1099AnswerType.API(DBConnection.AppDbCredentials)
                _form1099AnswerType_IsInstantiated = True
                Return _form1099AnswerType
            End Get
        End Property

        ''' <summary>
        ''' Form5471FiledType follows Form1099AnswerType. After "form" the comparison is character
        ''' by character, not numeric, and '1' compares before '5'.
        ''' </summary>
        Public ReadOnly Property Form5471FiledType_IsInstantiated() As Boolean
            Get
                Return _form5471FiledType_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property Form5471FiledType() As Silos.Form5471FiledType.API
            Get
                If _form5471FiledType Is Nothing Then _form5471FiledType = New Silos.Form5471FiledType.API(DBConnection.AppDbCredentials)
                _form5471FiledType_IsInstantiated = True
                Return _form5471FiledType
            End Get
        End Property

        ''' <summary>
        ''' Fragment follows the Form entries because "fo" and "fr" differ at 'o' versus 'r'.
        ''' </summary>
        Public ReadOnly Property Fragment_IsInstantiated() As Boolean
            Get
                Return _fragment_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property Fragment() As Silos.Fragment.API
            Get
                If _fragment Is Nothing Then _fragment = New Silos.Fragment.API(DBConnection.AppDbCredentials)
                _fragment_IsInstantiated = True
                Return _fragment
            End Get
        End Property

        ''' <summary>
        ''' FTCPaymentType sorts after Fragment only when case is ignored: 'r' before 't'. A
        ''' case-sensitive sort would put the uppercase T first.
        ''' </summary>
        Public ReadOnly Property FTCPaymentType_IsInstantiated() As Boolean
            Get
                Return _fTCPaymentType_IsInstantiated
            End Get
        End Property
        Public ReadOnly Property FTCPaymentType() As Silos.FTCPaymentType.API
            Get
                ' The field keeps the uppercase TC of the property name, as _fTCPaymentType.
                ' Visual Basic matches identifiers without regard to case, but a case-sensitive
                ' text search for _ftcPaymentType would not find it.
                If _fTCPaymentType Is Nothing Then _fTCPaymentType = New Silos.FTCPaymentType.API(DBConnection.AppDbCredentials)
                _fTCPaymentType_IsInstantiated = True
                Return _fTCPaymentType
            End Get
        End Property

        ''' <summary>
        ''' This reads the flag only and has no effect on whether the accessor exists.
        ''' </summary>
        Public ReadOnly Property GiftCorpType_IsInstantiated() As Boolean
            Get
                ' GiftCorpType_IsInstantiated sorts after FTCPaymentType because 'f' compares
                ' before 'g'.
                Return _giftCorpType_IsInstantiated
            End Get
        End Property
#End Region

    End Class
End Namespace
