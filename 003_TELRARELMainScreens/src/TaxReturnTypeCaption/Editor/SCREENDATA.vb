' Holds the cache entries a caption editor screen relies on, and checks whether they are still
' usable before that data is reused. SCREENDATA is process-wide state with one mandatory main
' entry, checked against TaxReturnTypeCaption_All, and three optional combo box entries, checked
' against QuestionInfoStatus. IsValid drops any entry that has gone from the data layer or
' expired, so after a False result at least one entry is Nothing. SpawnParameters carries optional
' starting values for the screen, and each value setter raises HasSpawnCallValue once a
' non-Nothing value arrives.
Imports System.ComponentModel
Imports RalnoRo.WinForms.Interfaces
Imports TELRAREL.Common.DAL.Framework
Imports RalnoRo.UICommon.Enumerations
Imports TELRAREL.Common.Helpers.RENNONOR.DataLayer


Namespace TaxReturnTypeCaption.Editor

	''' <summary>
	''' Module members are shared, so every caller in the process sees and clears the same four
	''' entries.
	''' </summary>
	Module SCREENDATA
		''' <summary>
		''' The main entry is mandatory: IsValid returns False whenever it is Nothing.
		''' </summary>
		Public Property CacheItem As CacheItem
		''' <summary>
		''' The three combo box entries are optional, and IsValid treats Nothing here as valid
		''' rather than as a failure.
		''' </summary>
		Public Property CCHExportQuestionInfoStatusIDComboBox_CACHEITEM As CacheItem
		Public Property CCHImportQuestionInfoStatusIDComboBox_CACHEITEM As CacheItem
		Public Property CopyQuestionInfoStatusIDComboBox_CACHEITEM As CacheItem

		''' <summary>
		''' Checks the main entry first, then each combo entry in declaration order, and returns
		''' False at the first stale one without examining the rest. A later stale entry therefore
		''' stays set until a following call reaches it.
		''' </summary>
		Public Function IsValid() As Boolean
			If CacheItem Is Nothing Then
				Return False
			Else
				' An entry is stale if its ID is no longer in the data layer's cache or its expiry
				' is at or before now, so an expiry exactly equal to DateTime.Now already counts
				' as expired. Or evaluates both sides, so CacheExists runs even when the time has
				' already passed.
				If Not RENNONOR.DataLayer.TaxReturnTypeCaption_All.CacheExists(CacheItem.CacheItemID) Or
				CacheItem.ExpiryDateTime <= DateTime.Now Then
					' After the reference is cleared, the next IsValid call returns False at the
					' Nothing check instead of repeating the lookup.
					CacheItem = Nothing
					Return False
				End If
			End If

			' Uses the same staleness rule as the main entry, but checks against the
			' QuestionInfoStatus cache, which the two combo entries below also use.
			If Not CCHExportQuestionInfoStatusIDComboBox_CACHEITEM Is Nothing Then
				If Not RENNONOR.DataLayer.QuestionInfoStatus.CacheExists(CCHExportQuestionInfoStatusIDComboBox_CACHEITEM.CacheItemID) Or
				CCHExportQuestionInfoStatusIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
					CCHExportQuestionInfoStatusIDComboBox_CACHEITEM = Nothing
					Return False
				End If
			End If

			If Not CCHImportQuestionInfoStatusIDComboBox_CACHEITEM Is Nothing Then
				If Not RENNONOR.DataLayer.QuestionInfoStatus.CacheExists(CCHImportQuestionInfoStatusIDComboBox_CACHEITEM.CacheItemID) Or
				CCHImportQuestionInfoStatusIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
					CCHImportQuestionInfoStatusIDComboBox_CACHEITEM = Nothing
					Return False
				End If
			End If

			If Not CopyQuestionInfoStatusIDComboBox_CACHEITEM Is Nothing Then
				If Not RENNONOR.DataLayer.QuestionInfoStatus.CacheExists(CopyQuestionInfoStatusIDComboBox_CACHEITEM.CacheItemID) Or
				CopyQuestionInfoStatusIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
					CopyQuestionInfoStatusIDComboBox_CACHEITEM = Nothing
					Return False
				End If
			End If

			' Reached only when the main entry is present and fresh and every combo entry that is
			' set is fresh.
			Return True

		End Function
	End Module

	Public Class SpawnParameters
		Implements ISpawnParameters


		''' <summary>
		''' Sticky flag: setters only ever set it True, so assigning Nothing afterwards does not
		''' reset it. For example, CaptionID = 5 then CaptionID = Nothing still leaves it True.
		''' </summary>
		Private _HasSpawnCallValue As Boolean = False

		Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
			Get
				Return _HasSpawnCallValue
			End Get
			Set(value As Boolean)
				_HasSpawnCallValue = value
			End Set
		End Property

		''' <summary>
		''' No setter in this class changes this flag, so it stays False unless assigned directly.
		''' </summary>
		Private _HasVisibleFilterSpawnCallValue As Boolean = False

		Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
			Get
				Return _HasVisibleFilterSpawnCallValue
			End Get
			Set(value As Boolean)
				_HasVisibleFilterSpawnCallValue = value
			End Set
		End Property

		Private _Caption As String = Nothing

		Public Property Caption As String
			Get
				Return _Caption
			End Get
			Set(value As String)
				_Caption = value
				' Nothing leaves the flag untouched, but an empty string is not Nothing and does
				' set it.
				If Not value Is Nothing Then 
					HasSpawnCallValue = True
				End If
			End Set
		End Property

		Private _CaptionID As Nullable(Of Integer) = Nothing

		Public Property CaptionID As Nullable(Of Integer)
			Get
				Return _CaptionID
			End Get
			Set(value As Nullable(Of Integer))
				_CaptionID = value
				' For Nullable(Of Integer), Is Nothing is true only when there is no value, so any
				' integer, including 0, sets the flag.
				If Not value Is Nothing Then 
					HasSpawnCallValue = True
				End If
			End Set
		End Property

		Private _CCHExportQuestionInfoStatusID As Nullable(Of Integer) = Nothing

		Public Property CCHExportQuestionInfoStatusID As Nullable(Of Integer)
			Get
				Return _CCHExportQuestionInfoStatusID
			End Get
			Set(value As Nullable(Of Integer))
				_CCHExportQuestionInfoStatusID = value
				If Not value Is Nothing Then 
					HasSpawnCallValue = True
				End If
			End Set
		End Property

		Private _CCHImportQuestionInfoStatusID As Nullable(Of Integer) = Nothing

		Public Property CCHImportQuestionInfoStatusID As Nullable(Of Integer)
			Get
				Return _CCHImportQuestionInfoStatusID
			End Get
			Set(value As Nullable(Of Integer))
				_CCHImportQuestionInfoStatusID = value
				If Not value Is Nothing Then 
					HasSpawnCallValue = True
				End If
			End Set
		End Property

		Private _ColumnName As String = Nothing

		Public Property ColumnName As String
			Get
				Return _ColumnName
			End Get
			Set(value As String)
				_ColumnName = value
				If Not value Is Nothing Then 
					HasSpawnCallValue = True
				End If
			End Set
		End Property

		Private _CopyQuestionInfoStatusID As Nullable(Of Integer) = Nothing

		Public Property CopyQuestionInfoStatusID As Nullable(Of Integer)
			Get
				Return _CopyQuestionInfoStatusID
			End Get
			Set(value As Nullable(Of Integer))
				_CopyQuestionInfoStatusID = value
				If Not value Is Nothing Then 
					HasSpawnCallValue = True
				End If
			End Set
		End Property

		Private _InternalNotes As String = Nothing

		Public Property InternalNotes As String
			Get
				Return _InternalNotes
			End Get
			Set(value As String)
				_InternalNotes = value
				If Not value Is Nothing Then 
					HasSpawnCallValue = True
				End If
			End Set
		End Property

		Private _MasterCaption As String = Nothing

		Public Property MasterCaption As String
			Get
				Return _MasterCaption
			End Get
			Set(value As String)
				_MasterCaption = value
				If Not value Is Nothing Then 
					HasSpawnCallValue = True
				End If
			End Set
		End Property

		Private _ScreenFullCaption As String = Nothing

		Public Property ScreenFullCaption As String
			Get
				Return _ScreenFullCaption
			End Get
			Set(value As String)
				_ScreenFullCaption = value
				If Not value Is Nothing Then 
					HasSpawnCallValue = True
				End If
			End Set
		End Property

		Private _TaxReturnTypeCaptionID As Nullable(Of Integer) = Nothing

		Public Property TaxReturnTypeCaptionID As Nullable(Of Integer)
			Get
				Return _TaxReturnTypeCaptionID
			End Get
			Set(value As Nullable(Of Integer))
				_TaxReturnTypeCaptionID = value
				If Not value Is Nothing Then 
					HasSpawnCallValue = True
				End If
			End Set
		End Property

		Private _TaxReturnTypeFullName As String = Nothing

		Public Property TaxReturnTypeFullName As String
			Get
				Return _TaxReturnTypeFullName
			End Get
			Set(value As String)
				_TaxReturnTypeFullName = value
				If Not value Is Nothing Then 
					HasSpawnCallValue = True
				End If
			End Set
		End Property

		Private _TaxReturnTypeID As Nullable(Of Integer) = Nothing

		Public Property TaxReturnTypeID As Nullable(Of Integer)
			Get
				Return _TaxReturnTypeID
			End Get
			Set(value As Nullable(Of Integer))
				_TaxReturnTypeID = value
				If Not value Is Nothing Then 
					HasSpawnCallValue = True
				End If
			End Set
		End Property


	End Class
End Namespace
