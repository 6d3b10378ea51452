' Describes each survey input column and how visible or mandatory it is for each survey type.
' Every shared FieldKeyDefinition at the bottom adds itself to the AllKeys catalogue as it is
' built. A Field gets its catalogue entry through LookUpFieldKey, which runs when Key or ShortName
' is assigned while FieldKeyID is still Unknown. Requirement levels are stored on SurveyTypeField
' links: 0 is neither visible nor mandatory, 1 is visible, and 2 is visible and mandatory. These
' links sit in the global ArbStaticData.SurveyTypeFields list and in a per-field cache that
' Field_SurveyTypeFields builds on first use. The nested Collection filters fields for search,
' adds missing catalogue fields, forces dependent fields on, and ReLoad copies one survey type's
' levels into the definitions and the visible/mandatory lookups.
Imports System.Text

Public Class Field
	Inherits DBClasses.DBC_Field
	Implements IUniqueKey

	''' <summary>
	''' Catalogue of every known field, keyed by FieldKeys. It is filled by the FieldKeyDefinition
	''' constructors as the shared definitions below initialise. Shared initialisers run in textual
	''' order, so this declaration must stay above those definitions or they would register into
	''' Nothing.
	''' </summary>
	Public Shared AllKeys As New FieldKeyDictionary

	''' <summary>
	''' Links between this field and each survey type. Field_SurveyTypeFields builds the list on
	''' first use and rebuilds it while it is empty and survey types exist.
	''' </summary>
	Private _Field_SurveyTypeFields As SurveyTypeField.Collection
	Private Shared Inspection_TreeNo As SurveyTypeField
	''' <summary>
	''' When True, the SurveyTypes and RequiredOn setters return at once, so comma-separated text
	''' cannot overwrite the levels held on the links.
	''' </summary>
	Public Shared Has2021FieldLayout As Boolean

	Public Sub New()
		MyBase.New()
	End Sub

	Public Overrides ReadOnly Property XMLGroupName As String = "SurveyField"
	Public Overrides ReadOnly Property Prefix As String = "Fld"

	''' <summary>
	''' Shadows the base ShortName and stores the value in FieldShortName. Assigning it can resolve
	''' the catalogue entry of a field that is not yet recognised.
	''' </summary>
	Public Shadows Property ShortName As String
		Get
			Return FieldShortName
		End Get
		Set(value As String)
			' A blank value on a recognised field is replaced by its catalogue key, so a
			' recognised field keeps a short name: with FieldKeyID = SiteName, assigning "" stores
			' "SiteName".
			If value = "" AndAlso FieldKeyID <> 0 AndAlso AllKeys.ContainsKey(FieldKeyID) Then
				value = AllKeys(FieldKeyID).Key
			ElseIf FieldKeyID = FieldKeys.Unknown Then
				FieldShortName = value
				LookUpFieldKey()
			End If
			FieldShortName = value
		End Set
	End Property

	''' <summary>
	''' The getter reads the catalogue description, not the stored FieldDescription, and returns ""
	''' when the ID has no catalogue entry. The setter writes FieldDescription, which the search
	''' filter in Collection reads.
	''' </summary>
	Public Overrides Property Description As String
		Get
			If Not AllKeys.ContainsKey(FieldKeyID) Then
				Return ""
			Else
				Return AllKeys(FieldKeyID).Description
			End If
		End Get
		Set(value As String)
			FieldDescription = value
			OnPropertyChanged()
		End Set
	End Property

	''' <summary>
	''' Only a field whose ID is still Unknown re-runs the lookup here. Once resolved, a later
	''' assignment changes FieldKey but keeps the existing definition and ID.
	''' </summary>
	Public Overrides Property Key As String
		Get
			Return FieldKey
		End Get
		Set(value As String)
			FieldKey = value
			If FieldKeyID = FieldKeys.Unknown Then
				LookUpFieldKey()
			End If
		End Set
	End Property

	''' <summary>
	''' Scans the catalogue and stops at the first entry that matches. The first rule needs FieldKey
	''' or ShortName to equal the key exactly. The second rule accepts FieldKey equal to the
	''' description, or FieldKey with its spaces removed equal to the key, and then rewrites
	''' FieldKey to the key. So "Survey Date" resolves to SurveyDate and FieldKey becomes
	''' "SurveyDate". The backing fields are written directly.
	''' </summary>
	Private Sub LookUpFieldKey()
		'Attempts to look up field key name based on either the Description or the Key value in the XML
		Dim found As Boolean = False
		For Each itm In AllKeys.Values
			If FieldKey = itm.Key OrElse ShortName = itm.Key Then
				_FieldKeyID = itm.ID
				_FieldDefinition = itm
				found = True
				Exit For
			ElseIf Not String.IsNullOrEmpty(FieldKey) AndAlso (FieldKey = itm.Description Or FieldKey.Replace(" ", "") = itm.Key) Then
				_FieldKeyID = itm.ID
				_FieldDefinition = itm
				FieldKey = itm.Key
				found = True
				Exit For
			End If
		Next
		' When nothing matches, the ID stays Unknown and FieldDefinition keeps its previous value.
		' The listed names are the values that AddMissingFields later removes or leaves in place.
		If found = False Then
			Select Case FieldKey
				Case "Form", "Visibility", "IsRestrictedRooting", "Is Restricted Rooting"
					'known exceptions - ignore
			End Select
		End If
	End Sub

	''' <summary>
	''' Unknown until LookUpFieldKey or the FieldDefinition setter resolves it.
	''' Collection.ItemByKey, ReLoad and AddMissingFields all match fields by this ID.
	''' </summary>
	Private _FieldKeyID As FieldKeys = FieldKeys.Unknown
	Public ReadOnly Property FieldKeyID() As FieldKeys
		Get
			Return _FieldKeyID
		End Get
	End Property

	Private _FieldDefinition As FieldKeyDefinition
	''' <summary>
	''' The setter keeps FieldKeyID in step with the definition. It reads value.ID, so assigning
	''' Nothing fails.
	''' </summary>
	Public Property FieldDefinition() As FieldKeyDefinition
		Get
			Return _FieldDefinition
		End Get
		Set(value As FieldKeyDefinition)
			_FieldDefinition = value
			_FieldKeyID = value.ID
		End Set
	End Property

	''' <summary>
	''' Shared event raised by the Required setter after a level changes. A listener subscribes once
	''' and hears about every field.
	''' </summary>
	Public Shared Event FieldsUpdated(sender As Object, e As EventArgs)
	''' <summary>
	''' One catalogue entry: a field's grouping, bound property name, owning object type, texts and
	''' current requirement level.
	''' </summary>
	Public Class FieldKeyDefinition
		Public Sub New(key As FieldKeys, groupArea As String, propertyName As String, objectName As ObjectTypes, description As String, notes As String, appliesToRemovedTrees As Boolean, col As FieldKeyDictionary)
			' Without an explicit label, the description doubles as the label.
			MyClass.New(key, groupArea, propertyName, objectName, description, notes, appliesToRemovedTrees, col, description)
		End Sub
		Public Sub New(key As FieldKeys, groupArea As String, propertyName As String, objectName As ObjectTypes, description As String, notes As String, appliesToRemovedTrees As Boolean, col As FieldKeyDictionary, label As String)
			ID = key
			Me.GroupArea = groupArea
			Me.PropertyName = propertyName
			Me.ObjectName = objectName
			' The key is the enum member name, so key matching throughout this class uses names
			' such as "TreeNo" or "CAVATValue".
			Me.Key = key.ToString
			Me.Description = description
			Me.Notes = notes
			Me.Label = label
			_AppliesToRemovedTrees = appliesToRemovedTrees
			If col.ContainsKey(key) And My.Computer.Name.ToUpper.StartsWith("DEVWKS") Then Stop
			' Registers the definition under its ID. The check just above catches a second
			' definition for the same FieldKeys value before this Add.
			col.Add(ID, Me)
		End Sub
		Public Property Key As String
		Public Property GroupArea As String
		Public Property PropertyName As String
		Public Property ObjectName As ObjectTypes
		Public Property Description As String
		Public Property Notes As String
		Public Property Label As String
		Public Property ID As FieldKeys
		''' <summary>
		''' Starts at 1; only SurveyType, SurveyDate, SurveyedByUser and TreeNo below set it to 2.
		''' </summary>
		Public Property DefaultRequired As Integer = 1
		Public Property IsReadOnly As Boolean = False
		Public ReadOnly Property AppliesToRemovedTrees As Boolean
		''' <summary>
		''' Collection.ReLoad overwrites this with the level for the survey type being loaded.
		''' IsVisible and IsMandatory read only its ID.
		''' </summary>
		Public Property RequiredField As New RequiredField
		Public Property IsUI As Boolean
		Public ReadOnly Property IsVisible As Boolean
			Get
				' IDs 1 and 2 count as visible and 0 does not; only 2 counts as mandatory.
				Return RequiredField.ID >= 1
			End Get
		End Property
		Public ReadOnly Property IsMandatory As Boolean
			Get
				Return RequiredField.ID = 2
			End Get
		End Property
	End Class

	''' <summary>
	''' Default indexed property addressing survey types by their position in
	''' ArbStaticData.SurveyTypesExclFull, the same indexing Collection.SurveyDescription uses. The
	''' getter maps the link's RequiredFieldID to the matching entry in RequiredFields.
	''' </summary>
	Default Public Property Required(index As Integer) As RequiredField
		Get
			Dim rfs As RequiredField.Collection = Me.RequiredFields
			' An index at or past the end of the list returns Nothing rather than failing.
			If Not index < ArbStaticData.SurveyTypesExclFull.Count Then Return Nothing
			Dim st As SurveyType = ArbStaticData.SurveyTypesExclFull(index)
			For Each stf In Field_SurveyTypeFields
				If stf.SurveyType.Key = st.Key Then
					Return rfs.ItemByID(stf.RequiredFieldID)
				End If
			Next
			' When no link exists yet, reading creates and stores one through SurveyTypeField and
			' marks it mandatory (2). A first read therefore changes the data.
			Dim newStf As SurveyTypeField = SurveyTypeField(st)
			newStf.RequiredFieldID = 2
			Return rfs.ItemByID(newStf.RequiredFieldID)
		End Get
		Set(ByVal value As RequiredField)
			' Assigning Nothing is ignored, so a level cannot be cleared this way.
			If value Is Nothing Then Return
			Dim st As SurveyType = ArbStaticData.SurveyTypesExclFull(index)
			' The setter searches the global link list by survey key and field key, not the
			' per-field cache, and updates only the first match before notifying.
			For Each stf In ArbStaticData.SurveyTypeFields
				If stf.SurveyType.Key = st.Key AndAlso stf.Field.Key = Me.Key Then
					stf.RequiredFieldID = value.ID
					OnPropertyChanged()
					RaiseEvent FieldsUpdated(Me, New EventArgs)
					Exit Property
				End If
			Next
			' Without a link, SurveyTypeField creates one and adds it to both lists before the
			' level is set.
			Dim newStf As SurveyTypeField = SurveyTypeField(st)
			newStf.RequiredFieldID = value.ID
			OnPropertyChanged()
			RaiseEvent FieldsUpdated(Me, New EventArgs)
		End Set
	End Property

	''' <summary>
	''' Returns this field's link for a survey type, matched on SurveyType.Key, and creates and
	''' registers it in both the global and per-field lists when missing. A Nothing survey gets a
	''' new link that is stored nowhere.
	''' </summary>
	Public Function SurveyTypeField(survey As SurveyType) As SurveyTypeField
		If survey Is Nothing Then Return New SurveyTypeField
		' A survey type with no key first goes through XmlDataFile.SaveStaticKey. It then gets a
		' suffix built from its description.
		If String.IsNullOrEmpty(survey.SurveyTypeKey) Then
			XmlDataFile.SaveStaticKey(survey, ArbStaticData.SurveyTypes)
			Try
				If Not String.IsNullOrEmpty(survey.SurveyTypeDescription) Then
					Dim saveKey As String
					' A description of several words gives its initials: "Tree Condition Survey"
					' gives "TCS". Two spaces in a row make an empty word, Substring throws, and
					' the Catch leaves the key as it was.
					If survey.SurveyTypeDescription.Contains(" ") Then
						For Each item As String In survey.SurveyTypeDescription.Split(" "c)
							saveKey &= item.Substring(0, 1)
						Next
					ElseIf survey.SurveyTypeDescription.Length <= 10 Then
						saveKey = survey.SurveyTypeDescription
					Else
						' One long word is cut to ten characters: "Arboricultural" gives
						' "Arboricult".
						saveKey = survey.SurveyTypeDescription.Substring(0, 10)
					End If
					' The "_suffix" is appended only if no survey type already has the combined
					' key, so two survey types never get the same derived key.
					If ArbStaticData.SurveyTypes.ItemByKey(survey.SurveyTypeKey & "_" & saveKey) Is Nothing Then survey.SurveyTypeKey &= "_" & saveKey
				End If
			Catch ex As Exception
			End Try
		End If
		For Each stf As SurveyTypeField In Me.Field_SurveyTypeFields
			If stf.SurveyType Is Nothing AndAlso EH.IsAccordPC Then Stop
			If survey Is Nothing AndAlso EH.IsAccordPC Then Stop
			If stf.SurveyType.Key = survey.Key Then
				Return stf
			End If
		Next
		Dim newStf As New SurveyTypeField With {
			.SurveyType = survey,
			.Field = Me
		}
		ArbStaticData.SurveyTypeFields.Add(newStf)
		Field_SurveyTypeFields.Add(newStf)
		Return newStf
	End Function

	''' <summary>
	''' Works out a level for a survey type without creating links, unlike Required and
	''' SurveyTypeField. Inside this class the bare SurveyType, SurveyDate, SurveyedByUser and
	''' TreeNo names refer to the shared definitions, so these four lines compare FieldKey with
	''' their key names.
	''' </summary>
	Public Function RequiredFor(forSurveyType As SurveyType) As RequiredField
		Dim thisKey As String = FieldKey
		If thisKey = SurveyType.Key Then Return New RequiredField With {.ID = 2} 'survey type is mandatory for everything
		If thisKey = SurveyDate.Key Then Return New RequiredField With {.ID = 2} 'survey date is mandatory
		If thisKey = SurveyedByUser.Key Then Return New RequiredField With {.ID = 2} 'survey by is mandatory
		If thisKey = TreeNo.Key Then Return New RequiredField With {.ID = 2} 'tree no is mandatory

		' With no survey type or an unknown one, the result merges all active, non-deleted, known
		' survey types. It is 1 if any of them gives a level of 1 or more, else 0. This branch
		' returns 1 or 0 only, even when a type has the field mandatory.
		If forSurveyType Is Nothing OrElse forSurveyType.IsUnknown Then
			Dim isVisible As Boolean = False
			For Each sT As SurveyType In ArbStaticData.SurveyTypes
				If sT Is Nothing OrElse sT.IsUnknown OrElse sT.IsDeleted OrElse sT.IsActivated = False Then Continue For
				' The recursion goes only one level deep, because sT is known and not Nothing.
				Dim isReq As RequiredField = RequiredFor(sT)
				If isReq.ID >= 1 Then
					isVisible = True
					Exit For
				End If
			Next
			If isVisible Then Return New RequiredField With {.ID = 1}
			Return New RequiredField With {.ID = 0}
		End If

		' Links are matched here by object identity, not by key. A SurveyType instance that is not
		' the one stored on the link falls through to level 0.
		For Each stf As SurveyTypeField In Field_SurveyTypeFields
			If stf.SurveyType Is forSurveyType Then Return stf.RequiredField
		Next
		Return New RequiredField With {.ID = 0}
	End Function


	Public ReadOnly Property Field_SurveyTypeFields As SurveyTypeField.Collection
		Get
			' The cache is rebuilt when it is missing, or when it is empty while survey types
			' exist, so a field read before any survey types were loaded builds its links later.
			If _Field_SurveyTypeFields Is Nothing OrElse (_Field_SurveyTypeFields.Count = 0 AndAlso ArbStaticData.SurveyTypes.Count > 0) Then
				_Field_SurveyTypeFields = New SurveyTypeField.Collection
				' Collects existing global links whose field key equals this field's Key or its
				' ShortName.
				For Each fstf As SurveyTypeField In ArbStaticData.SurveyTypeFields
					If fstf.Field.Key = Key Then
						_Field_SurveyTypeFields.Add(fstf)
					ElseIf fstf.Field.Key = ShortName Then
						_Field_SurveyTypeFields.Add(fstf)
					End If
				Next

				For Each survey As SurveyType In ArbStaticData.SurveyTypes
					Dim found As Boolean = False
					For Each existing In _Field_SurveyTypeFields
						' A link collected only through the ShortName match does not count here,
						' because this test needs Field.Key to equal Key. A new link is then
						' created for that survey type as well.
						If existing.SurveyType.Key = survey.SurveyTypeKey And existing.Field.Key = Key Then
							found = True
							Exit For
						End If
					Next
					If Not found Then
						' Missing links are created at level 0 and added to both lists, so after a
						' rebuild each survey type has a link keyed on this field's Key.
						Dim stf As New SurveyTypeField() With {
					.SurveyType = survey, .FieldID = ID, .Field = Me, .RequiredFieldID = 0}
						ArbStaticData.SurveyTypeFields.Add(stf)
						_Field_SurveyTypeFields.Add(stf)
					End If
				Next
			End If
			Return _Field_SurveyTypeFields
		End Get
	End Property

	''' <summary>
	''' Comma-separated keys of survey types where the field is at least visible: with levels A=2,
	''' B=0, C=1 the getter returns "A,C".
	''' </summary>
	Public Property SurveyTypes As String
		Get
			Dim ret As New StringBuilder
			For Each stf As SurveyTypeField In Field_SurveyTypeFields
				If stf.RequiredFieldID > 0 Then ret.Append(stf.SurveyType.SurveyTypeKey & ",")
			Next
			Return ret.ToString.TrimEnd(","c)
		End Get
		Set(value As String)
			If Has2021FieldLayout Then Return
			' Commas become semicolons, and both the list and each key are wrapped in semicolons
			' and lower-cased. "tcs" therefore matches "TCS" but not "TCS2".
			value = value.Replace(",", ";")
			For Each stf As SurveyTypeField In Field_SurveyTypeFields
				If (";" & value & ";").ToLower.Contains((";" & stf.SurveyType.SurveyTypeKey & ";").ToLower) Then
					' Listed survey types rise from 0 to 1 and a 2 is kept. Unlisted ones drop to
					' 0, which also clears a mandatory level.
					If stf.RequiredFieldID < 1 Then stf.RequiredFieldID = 1
				Else
					If stf.RequiredFieldID >= 1 Then stf.RequiredFieldID = 0
				End If
			Next
		End Set
	End Property
	''' <summary>
	''' Fields whose catalogue entry is read-only take their level objects from the read-only set.
	''' Required and the Required setter resolve IDs through whichever set this returns.
	''' </summary>
	Public ReadOnly Property RequiredFields As RequiredField.Collection
		Get
			If IsReadOnly Then Return ArbStaticData.RequiredFieldsRO
			Return ArbStaticData.RequiredFields
		End Get
	End Property

	''' <summary>
	''' Lists only survey types where the field is mandatory (level 2).
	''' </summary>
	Public Property RequiredOn As String
		Get
			Dim ret As New StringBuilder
			For Each stf As SurveyTypeField In Field_SurveyTypeFields
				If stf.RequiredFieldID > 1 Then ret.Append(stf.SurveyType.SurveyTypeKey & ",")
			Next
			Return ret.ToString.TrimEnd(","c)
		End Get
		Set(value As String)
			If Has2021FieldLayout Then Return
			value = value.Replace(",", ";")
			For Each stf As SurveyTypeField In Field_SurveyTypeFields
				If (";" & value & ";").ToLower.Contains((";" & stf.SurveyType.SurveyTypeKey & ";").ToLower) Then
					' Listed survey types go to 2 whatever their level, and an unlisted 2 drops to
					' 1; 0 stays 0. A type listed here but missing from SurveyTypes ends at 2 if
					' this setter runs last, and at 0 if SurveyTypes runs last.
					If stf.RequiredFieldID < 2 Then stf.RequiredFieldID = 2
				Else
					If stf.RequiredFieldID = 2 Then stf.RequiredFieldID = 1
				End If
			Next
		End Set
	End Property
	Private _Colour As Windows.Media.Color = Windows.Media.Colors.Transparent
	Public Property Colour As Windows.Media.Color
		Get
			Return _Colour
		End Get
		Set(value As Windows.Media.Color)
			_Colour = value
		End Set
	End Property
	''' <summary>
	''' Transparent, the default, and white both count as no colour.
	''' </summary>
	Public ReadOnly Property IsColourSet As Boolean
		Get
			Return Not Colour = Windows.Media.Colors.Transparent AndAlso Not Colour = Windows.Media.Colors.White
		End Get
	End Property
	''' <summary>
	''' Unlike Description, this getter and the Notes and IsReadOnly getters index AllKeys without
	''' checking ContainsKey first.
	''' </summary>
	Public ReadOnly Property FieldGroup As String
		Get
			Return AllKeys(FieldKeyID).GroupArea
		End Get
	End Property

	Public ReadOnly Property Notes As String
		Get
			Return AllKeys(FieldKeyID).Notes
		End Get
	End Property

	Public ReadOnly Property IsReadOnly As Boolean
		Get
			Return AllKeys(FieldKeyID).IsReadOnly
		End Get
	End Property
	''' <summary>
	''' Uses the catalogue description, so every unrecognised field has "" as its unique key.
	''' </summary>
	Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
		Get
			Return Description
		End Get
	End Property

	Public Overrides Function ToString() As String
		Return ID.ToString & " " & Key
	End Function
	''' <summary>
	''' Field list with a search filter, catalogue repair, dependency rules, and per-survey-type
	''' visible/mandatory lookups.
	''' </summary>
	Public Class Collection
		Inherits DBClasses.DBC_Field.Collection

		Public Sub New()
			ItemByKeyReturnsValue = False
			CanResetIDs = True
			Dim dv As ComponentModel.ICollectionView
			' The filter is attached to the default view of this collection. That view is also
			' kept in View, so FieldSearch can refresh it.
			dv = Windows.Data.CollectionViewSource.GetDefaultView(Me)
			' Short name and description are matched ignoring case, hyphens and spaces; notes
			' ignore case only. "crown-break" matches "CrownBreakHeight". An empty search shows
			' every item. Each item needs a non-null short name.
			dv.Filter = Function(item As Object)
							If String.IsNullOrEmpty(FieldSearch) Then Return True
							Dim f As Field = item
							If CleanSearch(f.FieldShortName).Contains(CleanSearch(FieldSearch)) Then Return True
							If CleanSearch(If(f.FieldDescription, "")).Contains(CleanSearch(FieldSearch)) Then Return True
							' Notes are searched only when the field has a catalogue entry,
							' because the Notes getter indexes AllKeys.
							If AllKeys.ContainsKey(f.FieldKeyID) AndAlso f.Notes.ToLower.Contains(FieldSearch.ToLower) Then Return True
							Return False
						End Function
			_View = Windows.Data.CollectionViewSource.GetDefaultView(Me)
		End Sub

		''' <summary>
		''' Numbers fields in tree-input order. Each tree input gives the next number to the first
		''' of its required names whose field is still at 0, then moves to the next input. For
		''' example, inputs {TreeNo, Species} and {TreeNo, Heights} give TreeNo 1 and Heights 2, and
		''' Species stays 0. It works on ArbStaticData.Fields, not on this instance.
		''' </summary>
		Public Sub Initialise(treeInputs As List(Of TreeInput))
			'initialise all fields to have zero sort
			For Each itm In ArbStaticData.Fields
				itm.FieldSort = 0
			Next

			'sort fields based on the tree input visibility order
			'for required fields in the tree input - set the sort value in the field
			Dim current As Integer
			For Each itm In treeInputs
				For Each fld In itm.RequiredNames
					' Each name must be a FieldKeys member name with a field present, since
					' ItemByKey parses the name and the result is used without a Nothing check.
					Dim f = ArbStaticData.Fields.ItemByKey(fld)
					If f.FieldSort = 0 Then
						current += 1
						f.FieldSort = current
						Exit For
					End If
				Next
			Next
		End Sub

		''' <summary>
		''' Lower-cases and removes hyphens and spaces, so "Crown-Break" and "crownbreak" compare
		''' equal.
		''' </summary>
		Private Function CleanSearch(text As String) As String
			Return text.ToLower.Replace("-", "").Replace(" ", "")
		End Function

		''' <summary>
		''' Text of the survey type at a position in SurveyTypesExclFull, the same position that
		''' Field.Required takes.
		''' </summary>
		Default Public ReadOnly Property SurveyDescription(index As Integer) As String
			Get
				Return ArbStaticData.SurveyTypesExclFull(index).ToString
			End Get
		End Property
		Public ReadOnly Property SurveyCount As Integer
			Get
				Return ArbStaticData.SurveyTypesExclFull.Count
			End Get
		End Property

		''' <summary>
		''' Reads a missing key as False, so a lookup taken before ReLoad reports every field hidden
		''' and optional.
		''' </summary>
		Public Class FieldLookUp
			Public Fields As New Dictionary(Of FieldKeys, Boolean)
			Default Public ReadOnly Property Item(fieldName As FieldKeys) As Boolean
				Get
					If Not Fields.ContainsKey(fieldName) Then Return False
					Return Fields(fieldName)
				End Get
			End Property
		End Class

		Public ReadOnly Property VisibleFields As New FieldLookUp
		Public ReadOnly Property MandatoryFields As New FieldLookUp
		''' <summary>
		''' Set to the current time by ReLoad, so bindings can notice each reload.
		''' </summary>
		Public Property RequiredDictionaryTime As Date
		''' <summary>
		''' Filled once by Sorted and not cleared anywhere in this class.
		''' </summary>
		Private _sorted As Collection
		''' <summary>
		''' For each catalogue entry, the first field with that ID supplies RequiredFor(surveyType)
		''' to the definition. Entries with no matching field keep their previous RequiredField.
		''' Passing Nothing gives the merged 1/0 levels described in RequiredFor.
		''' </summary>
		Public Sub ReLoad(surveyType As SurveyType)
			For Each keyItem In AllKeys.Values
				For Each itm In Me
					If itm.FieldKeyID = keyItem.ID Then
						keyItem.RequiredField = itm.RequiredFor(surveyType)
						Exit For
					End If
				Next
			Next

			'rebuild visible field lookup
			VisibleFields.Fields.Clear()
			MandatoryFields.Fields.Clear()

			For Each itm In AllKeys.Values
				VisibleFields.Fields.Add(itm.ID, itm.IsVisible)
				MandatoryFields.Fields.Add(itm.ID, itm.IsMandatory)
			Next

			RequiredDictionaryTime = Now
			OnPropertyChanged("RequiredDictionary")
			OnPropertyChanged("RequiredDictionaryTime")
			OnPropertyChanged("RequiredFields")
			OnPropertyChanged("MandatoryFields")

			' The catalogue is passed on last, once every definition holds the new levels.
			Global.mivoNor.Required.LoadDictionary(AllKeys)
		End Sub
		''' <summary>
		''' Brings the collection in line with the catalogue. It returns True only when a field was
		''' added; removals and repairs of existing fields do not set the flag.
		''' </summary>
		Public Function AddMissingFields() As Boolean
			Dim hasMadeChanges As Boolean
			'remove all unknowns and "Form" from
			For n As Integer = Me.Count - 1 To 0 Step -1
				Dim itm As Field = Item(n)
				If itm.FieldKeyID = FieldKeys.Unknown Then
					Select Case itm.FieldKey
						Case "Form"
							Me.Remove(itm)
						Case "Visibility"
							Me.Remove(itm)
					End Select
				End If
			Next

			For Each k In Field.AllKeys.Values
				Dim found As Boolean = False
				For Each existing In Me
					' And binds tighter than OrElse, so a field matches on FieldKey alone, or on
					' ShortName together with the same ID.
					If existing.FieldKey = k.Key OrElse existing.ShortName = k.Key And existing.FieldKeyID = k.ID Then
						' An unresolved field that matches is given the definition, which also
						' sets its ID.
						If existing.FieldKeyID = FieldKeys.Unknown Then existing.FieldDefinition = k
						If EH.IsAccordPC AndAlso Not existing.FieldKeyID = k.ID Then
							Stop
							existing.FieldDefinition = k
						End If
						If existing.ShortName = "" Then existing.ShortName = k.Key
						' FieldSort becomes the enum value. This overwrites any numbering from
						' Initialise, so whichever of the two runs last decides the order.
						existing.FieldSort = k.ID
						found = True
						Exit For
					End If
				Next
				If Not found Then
					' FieldDefinition is assigned first in the initialiser, so the ShortName
					' setter sees a known ID and stores the key as given.
					Dim newF As New Field With {.FieldDefinition = k, .FieldKey = k.Key, .ShortName = k.Key, .FieldDescription = k.Description, .FieldSort = k.ID}
					Me.Add(newF)
					hasMadeChanges = True
				End If
			Next
			Return hasMadeChanges
		End Function

		''' <summary>
		''' Runs once per survey type and returns True if any level was changed. A blank
		''' SurveyTypeKey is filled from ShortName, then Description. Every ItemByKey call here is
		''' used without a Nothing check, so the looked-up fields must exist; AddMissingFields adds
		''' catalogue fields that were missing. SurveyTypeField may also create links as a side
		''' effect.
		''' </summary>
		Public Function ValidateDependentFields() As Boolean
			Dim hasMadeChanges As Boolean
			For Each survey As SurveyType In ArbStaticData.SurveyTypes
				If survey.SurveyTypeKey = "" Then survey.SurveyTypeKey = survey.ShortName
				If survey.SurveyTypeKey = "" Then survey.SurveyTypeKey = survey.Description
				' If neither JobNo nor SiteName is required for this survey type, SiteName is made
				' mandatory, so each survey type has at least one of the two.
				If Me.ItemByKey(Field.JobNo.Key).SurveyTypeField(survey).IsRequired Then 'acceptable, field can be turned off by user
				ElseIf Me.ItemByKey(Field.SiteName.Key).SurveyTypeField(survey).IsRequired Then
				Else
					Me.ItemByKey(Field.SiteName.Key).SurveyTypeField(survey).RequiredField = ArbStaticData.RequiredFields.Mandatory
					hasMadeChanges = True
				End If


				'CAVAT dependencies
				'If CAVAT is visible, all other fields are on
				If Me.ItemByKey(FieldKeys.CAVATValue).SurveyTypeField(survey).IsDisplayed Then
					If ValidateDependentFields(FieldKeys.Trunks, survey) Then hasMadeChanges = True
					If ValidateDependentFields(FieldKeys.CrownMissing, survey) Then hasMadeChanges = True
					If ValidateDependentFields(FieldKeys.CrownDieback, survey) Then hasMadeChanges = True
					If ValidateDependentFields(FieldKeys.SafeRemainingLifeExpectancy, survey) Then hasMadeChanges = True
				End If


				'TRAQ/ISA Dependencies
				If survey.MethodologyKey = "TRAQ" Or survey.MethodologyKey = "THREAT" Then
					If ValidateDependentFields(FieldKeys.SurveyData, survey) Then hasMadeChanges = True
					If ValidateDependentFields(FieldKeys.RiskSize, survey) Then hasMadeChanges = True
					If ValidateDependentFields(FieldKeys.RiskTarget, survey) Then hasMadeChanges = True
					If ValidateDependentFields(FieldKeys.FailurePotential, survey) Then hasMadeChanges = True
					If ValidateDependentFields(FieldKeys.ISARiskScore, survey) Then hasMadeChanges = True
				End If
			Next
			Return hasMadeChanges
		End Function
		''' <summary>
		''' Leaves a displayed field as it is, whatever its level, and returns False. Otherwise it
		''' sets the Visible level and returns True.
		''' </summary>
		Private Function ValidateDependentFields(key As FieldKeys, itm As SurveyType) As Boolean
			If Me.ItemByKey(key).SurveyTypeField(itm).IsDisplayed Then Return False
			Me.ItemByKey(key).SurveyTypeField(itm).RequiredField = ArbStaticData.RequiredFields.Visible
			Return True
		End Function

		''' <summary>
		''' True when the first field with this ID is at least visible for some survey type, because
		''' its SurveyTypes text is then non-empty. False when no field has the ID.
		''' </summary>
		Public ReadOnly Property IsRequired(key As FieldKeys) As Boolean
			Get
				For Each itm In Me
					If itm.FieldKeyID = key Then
						If itm.SurveyTypes > "" Then Return True
						Exit For
					End If
				Next
				Return False
			End Get
		End Property

		''' <summary>
		''' Parses the name into FieldKeys, so it must be an exact member name or Enum.Parse throws.
		''' Fields whose ID is still Unknown are never returned unless the name itself is "Unknown".
		''' </summary>
		Public Shadows Function ItemByKey(key As String) As Field
			Dim lkup As FieldKeys
			lkup = [Enum].Parse(GetType(FieldKeys), key)
			For Each itm As Field In Me
				If itm.FieldKeyID = lkup Then Return itm
			Next
			Return Nothing
		End Function

		Public Shadows Function ItemByKey(key As FieldKeys) As Field
			For Each itm As Field In Me
				If itm.FieldKeyID = key Then Return itm
			Next
			Return Nothing
		End Function

		''' <summary>
		''' Holds the fields in the order of AllKeys.Values, one per catalogue entry that has a
		''' field. Fields added after the first read do not appear.
		''' </summary>
		Public ReadOnly Property Sorted As Collection
			Get
				If _sorted Is Nothing Then
					_sorted = New Collection
					For Each k In AllKeys.Values
						Dim itm = ItemByKey(k.ID)
						If itm IsNot Nothing Then _sorted.Add(itm)
					Next
				End If
				Return _sorted
			End Get
		End Property

		Public ReadOnly Property View As ComponentModel.ICollectionView
		Private _FieldSearch As String
		''' <summary>
		''' Each assignment refreshes the view, which re-runs the filter over every item.
		''' </summary>
		Public Property FieldSearch As String
			Get
				Return _FieldSearch
			End Get
			Set(value As String)
				_FieldSearch = value
				OnPropertyChanged("FieldSearch")
				View.Refresh()
			End Set
		End Property
		''' <summary>
		''' Clears the search through the property, so the view refreshes and shows every item
		''' again.
		''' </summary>
		Public ReadOnly Property ClearSearchCommand As New RelayCommand(Sub() FieldSearch = "")
	End Class

#Region "Field Keys"
	''' <summary>
	''' Object that a field's value belongs to; each definition below records one.
	''' </summary>
	Public Enum ObjectTypes As Integer
		Survey
		Site
		Tree
		TreeSurvey
		TreeTrunk
		TreeHeight
		TreeWork
	End Enum

	''' <summary>
	''' Catalogue definitions start here; each New adds itself to AllKeys. SurveyType, SurveyDate,
	''' SurveyedByUser and TreeNo have DefaultRequired 2, and RequiredFor also returns 2 for these
	''' four.
	''' </summary>
	Public Shared SurveyType As New FieldKeyDefinition(FieldKeys.SurveyType, "Survey", "SurveyType", ObjectTypes.Survey, "Survey Type", "Type of survey being carried out", True, AllKeys) With {.DefaultRequired = 2}
	Public Shared SiteName As New FieldKeyDefinition(FieldKeys.SiteName, "Site", "SiteName", ObjectTypes.Site, "Site Name", "Name of site", True, AllKeys)
	Public Shared Address1 As New FieldKeyDefinition(FieldKeys.Address1, "Site", "Address1", ObjectTypes.Site, "Address 1", "Text input; address line 1 of site", True, AllKeys)
	Public Shared Address2 As New FieldKeyDefinition(FieldKeys.Address2, "Site", "Address2", ObjectTypes.Site, "Address 2", "Text input; address line 2 of site", True, AllKeys)
	Public Shared Address3 As New FieldKeyDefinition(FieldKeys.Address3, "Site", "Address3", ObjectTypes.Site, "Address 3", "Text input; address line 3 of site", True, AllKeys)
	Public Shared Address4 As New FieldKeyDefinition(FieldKeys.Address4, "Site", "Address4", ObjectTypes.Site, "Address 4", "Text input; address line 4 of site", True, AllKeys)
	Public Shared PostCode As New FieldKeyDefinition(FieldKeys.PostCode, "Site", "PostCode", ObjectTypes.Site, "Post Code", "Text input; post code of site", True, AllKeys)
	Public Shared SiteRiskRating As New FieldKeyDefinition(FieldKeys.SiteRiskRating, "Site", "RiskRating", ObjectTypes.Site, "Area Risk", "Dropdown; overall risk rating for site. A tree's risk rating is assumed to be the area risk unless explictly set. The risk rating optionally derives next inspection frequency (dropdown - Setup/Risk Ratings)", True, AllKeys)
	Public Shared ResponsibleTeam As New FieldKeyDefinition(FieldKeys.ResponsibleTeam, "Site", "ResponsibleTeam", ObjectTypes.Site, "Responsible Team", "Dropdown; team responsible for this site", True, AllKeys)
	''' <summary>
	''' The last argument is a label with a line break; where it is left out, the label is the
	''' description.
	''' </summary>
	Public Shared Organisation As New FieldKeyDefinition(FieldKeys.Organisation, "Site", "Organisation", ObjectTypes.Site, "Organisation/Client", "Dropdown; organisation or client that own the site", True, AllKeys, "Organisation" & vbCrLf & "/Client")
	Public Shared SoilType As New FieldKeyDefinition(FieldKeys.SoilType, "Site", "SoilType", ObjectTypes.Site, "Soil Type", "Dropdown; type of soil on site", True, AllKeys)
	Public Shared IsConservationArea As New FieldKeyDefinition(FieldKeys.IsConservationArea, "Site", "IsConservationArea", ObjectTypes.Site, "Is Conservation Area", "Tickbox to indicate if the site within a conservation area", True, AllKeys)
	Public Shared SiteLocation As New FieldKeyDefinition(FieldKeys.SiteLocation, "Site", "Location", ObjectTypes.Site, "Site location", "Text input description of site location", True, AllKeys)
	Public Shared SiteLocationNotes As New FieldKeyDefinition(FieldKeys.SiteLocationNotes, "Site", "LocationNotes", ObjectTypes.Site, "Site notes", "Text input notes regarding the site location or other information", True, AllKeys)
	Public Shared GridReference As New FieldKeyDefinition(FieldKeys.GridReference, "Site", "GridReference", ObjectTypes.Site, "Grid reference", "Grid reference of site (not currently available)", True, AllKeys)
	Public Shared TPOs As New FieldKeyDefinition(FieldKeys.TPOs, "Site", "TPOs", ObjectTypes.Site, "TPOs", "Details of TPOs on the site including ref, title and type for each TPO", True, AllKeys, "TPOs for this site")
	Public Shared ConservationAreas As New FieldKeyDefinition(FieldKeys.ConservationAreas, "Site", "ConservationAreas", ObjectTypes.Site, "Conservation Areas", "Details of conservation areas on the site, including title and notes for each area", True, AllKeys, "Conservation areas for this site")
	Public Shared SurveyDate As New FieldKeyDefinition(FieldKeys.SurveyDate, "Survey", "SurveyDate", ObjectTypes.Survey, "Survey Date", "Date of survey (mandatory and automatically populated)", True, AllKeys) With {.DefaultRequired = 2}
	Public Shared SurveyDateTo As New FieldKeyDefinition(FieldKeys.SurveyDateTo, "Survey", "SurveyDateTo", ObjectTypes.Survey, "Survey Date To", "Final Date of survey", True, AllKeys)
	Public Shared SurveyedByUser As New FieldKeyDefinition(FieldKeys.SurveyedByUser, "Survey", "Surveyor", ObjectTypes.Survey, "Surveyor", "Dropdown surveyor completing the survey - automatically populated based on user", True, AllKeys) With {.DefaultRequired = 2}
	Public Shared Weather As New FieldKeyDefinition(FieldKeys.Weather, "Survey", "Weather", ObjectTypes.Survey, "Weather", "Dropdown; weather at time of survey", True, AllKeys)
	Public Shared LeafType As New FieldKeyDefinition(FieldKeys.LeafType, "Survey", "LeafType", ObjectTypes.Survey, "Leaf Type", "Dropdown; type of leaf at time of survey", True, AllKeys)
	Public Shared JobNo As New FieldKeyDefinition(FieldKeys.JobNo, "Survey", "JobNo", ObjectTypes.Survey, "Job No", "Text input; job number for survey", True, AllKeys)
	Public Shared InstructionDate As New FieldKeyDefinition(FieldKeys.InstructionDate, "Survey", "InstructionDate", ObjectTypes.Survey, "Instruction date", "Date of instruction for survey", True, AllKeys)
	Public Shared TreeNo As New FieldKeyDefinition(FieldKeys.TreeNo, "Tree ID", "TreeNoSummary", ObjectTypes.Tree, "Tree No", "Numeric input; unique tree number for tree/group within this survey", True, AllKeys) With {.DefaultRequired = 2, .IsUI = True}
	Public Shared TreeNo2 As New FieldKeyDefinition(FieldKeys.TreeNo2, "Tree ID", "TreeNo2", ObjectTypes.Tree, "Tree No to", "Numeric input; Range of trees with similar properties", False, AllKeys)
	''' <summary>
	''' IsReadOnly makes Field.RequiredFields return the read-only level set for this field.
	''' </summary>
	Public Shared TreeCount As New FieldKeyDefinition(FieldKeys.TreeCount, "Statistics", "NumberOfTrees", ObjectTypes.Tree, "Number of trees in this entry", "Readonly label count of trees - can be used in Excel to simplify total tables", False, AllKeys) With {.IsReadOnly = True}
	Public Shared TPO As New FieldKeyDefinition(FieldKeys.TPO, "TPO", "TPO", ObjectTypes.Tree, "TPO", "Either dropdown of TPOs on this site or text input; TPO number for this tree", False, AllKeys)
	Public Shared TPODate As New FieldKeyDefinition(FieldKeys.TPODate, "TPO", "TPODate", ObjectTypes.Tree, "TPO Date", "Date of TPO", False, AllKeys)
	Public Shared TPOApplications As New FieldKeyDefinition(FieldKeys.TPOApplications, "TPO", "TPOApplications", ObjectTypes.Tree, "TPO Applications", "TPO applications for this tree", False, AllKeys) With {.IsUI = True}
	Public Shared TagNo As New FieldKeyDefinition(FieldKeys.TagNo, "Tree ID", "TagNo", ObjectTypes.Tree, "Tag No", "Text input; tag number", False, AllKeys) With {.IsUI = True}
	Public Shared TreeReference As New FieldKeyDefinition(FieldKeys.TreeReference, "Tree ID", "TreeReference", ObjectTypes.Tree, "Tree ID", "Text input; GIS tree reference to link with GIS system", True, AllKeys) With {.IsUI = True}
	Public Shared TreeGuid As New FieldKeyDefinition(FieldKeys.TreeGUID, "Tree ID", "TreeGUID", ObjectTypes.Tree, "Tree GUID", "Globally unique ID (GUID) for the tree", True, AllKeys) With {.IsUI = True}
	Public Shared TreeRiskRating As New FieldKeyDefinition(FieldKeys.TreeRiskRating, "Risk", "RiskRating", ObjectTypes.Tree, "Tree Risk Rating", "Dropdown; risk rating for the tree. A tree's risk rating is assumed to be the area risk unless explictly set. The risk rating optionally derives next inspection frequency (dropdown - Setup/Risk Ratings)", False, AllKeys, "Risk") With {.IsUI = True}
	Public Shared Target As New FieldKeyDefinition(FieldKeys.Target, "Risk", "Target", ObjectTypes.Tree, "Target", "Dropdown with free text input; target area for tree, i.e. items/areas that could be damaged by the failure of this tree", False, AllKeys, "Target") With {.IsUI = True}
	Public Shared TreeRiskZone As New FieldKeyDefinition(FieldKeys.TreeRiskZone, "Risk", "TreeRiskZone", ObjectTypes.Tree, "Tree Risk Zone", "Dropdown; risk zone for tree (Setup/Risk Rating)", False, AllKeys, "Risk Zone") With {.IsUI = True}
	Public Shared Location As New FieldKeyDefinition(FieldKeys.Location, "Location", "Location", ObjectTypes.Tree, "Road", "Road or area of tree (not currently available)", False, AllKeys)
	Public Shared Species As New FieldKeyDefinition(FieldKeys.Species, "Species", "SpeciesSummary", ObjectTypes.Tree, "Species", "Selectable species of tree; multiple species can be specified for groups.", False, AllKeys) With {.IsUI = True}
	Public Shared TreeData As New FieldKeyDefinition(FieldKeys.TreeData, "Location", "TreeDataInput", ObjectTypes.Tree, "Tree Data", "Tree Data", False, AllKeys) With {.IsUI = True}
	Public Shared UltimateHeight As New FieldKeyDefinition(FieldKeys.UltimateHeight, "Statistics", "UltimateHeight", ObjectTypes.Tree, "Ultimate height for this species", "Readonly ultimate height of tree based on species, not visible at input", False, AllKeys) With {.IsReadOnly = True}
	Public Shared ProbableAge As New FieldKeyDefinition(FieldKeys.ProbableAge, "Statistics", "ProbableAge", ObjectTypes.Tree, "ProbableAge", "Readonly probable age of tree, not visible at input", False, AllKeys) With {.IsReadOnly = True}
	Public Shared NumberOfBroadleaves As New FieldKeyDefinition(FieldKeys.NumberOfBroadleaves, "Statistics", "NumberOfBroadleaves", ObjectTypes.Tree, "Number of Broadleaves", "Readonly count of trees - can be used in Excel to simplify total tables, not visible at input", False, AllKeys) With {.IsReadOnly = True}
	Public Shared NumberOfConifers As New FieldKeyDefinition(FieldKeys.NumberOfConifers, "Statistics", "NumberOfConifers", ObjectTypes.Tree, "Number of Conifers", "Readonly count of trees - can be used in Excel to simplify total tables, not visible at input", False, AllKeys) With {.IsReadOnly = True}
	Public Shared RadialCrownSpread As New FieldKeyDefinition(FieldKeys.RadialCrownSpread, "Size", "RadialCrownSpread", ObjectTypes.TreeSurvey, "Radial Crown Spread", "Cardinal point numeric input for dadial crown spread", False, AllKeys, "Radial Crown" & vbCrLf & "Spread (m)") With {.IsUI = True}
	Public Shared CrownBreakHeight As New FieldKeyDefinition(FieldKeys.CrownBreakHeight, "Size", "CrownBreakSummary", ObjectTypes.TreeSurvey, "Crown Break Height", "Numeric input for height of crown break", False, AllKeys, "Crown Break") With {.IsUI = True}
	Public Shared CrownBreakDirection As New FieldKeyDefinition(FieldKeys.CrownBreakDirection, "Size", "CrownBreakDirection", ObjectTypes.TreeSurvey, "Crown Break Direction", "Dropdown; cardinal point direction of crown break", False, AllKeys)
	Public Shared CrownClearance As New FieldKeyDefinition(FieldKeys.CrownClearance, "Size", "CrownClearance", ObjectTypes.TreeSurvey, "Crown Clearance", "Numeric input crown clearance height in metres", False, AllKeys, "Crown" & vbCrLf & "Clearance (m)") With {.IsUI = True}
	Public Shared Age As New FieldKeyDefinition(FieldKeys.Age, "Analysis", "Age", ObjectTypes.TreeSurvey, "Age Class", "Dropdown; age of tree", False, AllKeys) With {.IsUI = True}
	Public Shared AgeCategory As New FieldKeyDefinition(FieldKeys.AgeCategory, "Analysis", "AgeCategory", ObjectTypes.TreeSurvey, "Age Category", "Dropdown to indicate if tree is older or younger than related building", False, AllKeys) With {.IsUI = True}
	Public Shared Ownership As New FieldKeyDefinition(FieldKeys.Ownership, "Analysis", "Ownership", ObjectTypes.Tree, "Ownership", "Dropdown; who owns the tree", False, AllKeys) With {.IsUI = True}
	Public Shared LiveCrownRatio As New FieldKeyDefinition(FieldKeys.LiveCrownRatio, "Analysis", "LiveCrownRatio", ObjectTypes.TreeSurvey, "Live Crown Ratio", "Dropdown; the ratio of live to dead within the crown", False, AllKeys, "Live Crown" & vbCrLf & "Ratio") With {.IsUI = True}
	Public Shared DistanceToBuilding As New FieldKeyDefinition(FieldKeys.DistanceToBuilding, "Analysis", "DistanceToBuilding", ObjectTypes.TreeSurvey, "Distance To Building", "Numeric input distance in metres of tree to nearest or relevant point on building, can be used in subsidence or mortgage work", False, AllKeys, "Distance to" & vbCrLf & "Building (m)") With {.IsUI = True}
	Public Shared DistanceToTarget As New FieldKeyDefinition(FieldKeys.DistanceToTarget, "Analysis", "DistanceToTarget", ObjectTypes.TreeSurvey, "Distance To Building - target", "Description of nearest or relevant point of building, can be used in subsidence or mortgage work", False, AllKeys, "Distance to" & vbCrLf & "Building (m)") With {.IsUI = True}
	Public Shared Physiology As New FieldKeyDefinition(FieldKeys.Physiology, "Analysis", "Physiology", ObjectTypes.TreeSurvey, "Physiology", "Dropdown; physiology", False, AllKeys) With {.IsUI = True}
	Public Shared PhysiologyStem As New FieldKeyDefinition(FieldKeys.PhysiologyStem, "Analysis", "PhysiologyStem", ObjectTypes.TreeSurvey, "Physiology Stem", "Dropdown; physiology of Stem", False, AllKeys) With {.IsUI = True}
	Public Shared PhysiologyBasal As New FieldKeyDefinition(FieldKeys.PhysiologyBasal, "Analysis", "PhysiologyBasal", ObjectTypes.TreeSurvey, "Physiology Basal", "Dropdown; physiology of Basal area", False, AllKeys) With {.IsUI = True}
	Public Shared Category As New FieldKeyDefinition(FieldKeys.Category, "Analysis", "CategorySummary", ObjectTypes.TreeSurvey, "Category", "Dropdown; BS5837 category of tree", False, AllKeys) With {.IsUI = True}
	Public Shared SubCategory As New FieldKeyDefinition(FieldKeys.SubCategory, "Analysis", "SubCategory", ObjectTypes.TreeSurvey, "Sub Category", "Dropdown; BS5837 sub-category of tree", False, AllKeys)
	Public Shared JustifiableRemoval As New FieldKeyDefinition(FieldKeys.JustifiableRemoval, "Analysis", "JustifiableRemoval", ObjectTypes.TreeSurvey, "Justifiable Removal", "Can the tree be justifiably removed", False, AllKeys)
	Public Shared Structural As New FieldKeyDefinition(FieldKeys.Structural, "Analysis", "Structural", ObjectTypes.TreeSurvey, "Structure", "Structure", False, AllKeys) With {.IsUI = True}
	Public Shared Potential As New FieldKeyDefinition(FieldKeys.Potential, "Analysis", "Potential", ObjectTypes.TreeSurvey, "Potential", "Potential", False, AllKeys) With {.IsUI = True}
	Public Shared Conservation As New FieldKeyDefinition(FieldKeys.Conservation, "Analysis", "Conservation", ObjectTypes.TreeSurvey, "Conservation", "Conservation", False, AllKeys) With {.IsUI = True}
	Public Shared Historical As New FieldKeyDefinition(FieldKeys.Historical, "Analysis", "Historical", ObjectTypes.TreeSurvey, "Historical", "Historical", False, AllKeys) With {.IsUI = True}
	Public Shared Commemorative As New FieldKeyDefinition(FieldKeys.Commemorative, "Analysis", "Commemorative", ObjectTypes.TreeSurvey, "Commemorative", "Commemorative", False, AllKeys) With {.IsUI = True}
	Public Shared CulturalValue As New FieldKeyDefinition(FieldKeys.CulturalValue, "Analysis", "CulturalValue", ObjectTypes.TreeSurvey, "CulturalValue", "CulturalValue", False, AllKeys) With {.IsUI = True}
	Public Shared Offsite As New FieldKeyDefinition(FieldKeys.Offsite, "Location", "Offsite", ObjectTypes.TreeSurvey, "Off-site", "Is the tree located beyond the site boundaries", False, AllKeys) With {.IsUI = True}
	Public Shared KeyArboriculturalFeatures As New FieldKeyDefinition(FieldKeys.KeyArboriculturalFeatures, "Analysis", "KeyArboriculturalFeatures", ObjectTypes.TreeSurvey, "Key Arboricultural Features", "Is the tree a key arboricultural feature", False, AllKeys)
	Public Shared GroundCover As New FieldKeyDefinition(FieldKeys.GroundCover, "Analysis", "GroundCover", ObjectTypes.TreeSurvey, "Ground Cover", "Ground Cover", False, AllKeys) With {.IsUI = True}
	Public Shared CrownMissing As New FieldKeyDefinition(FieldKeys.CrownMissing, "Analysis", "CrownMissing", ObjectTypes.TreeSurvey, "Crown Missing", "Crown Missing", False, AllKeys) With {.IsUI = True}
	Public Shared CrownDieback As New FieldKeyDefinition(FieldKeys.CrownDieback, "Analysis", "CrownDieback", ObjectTypes.TreeSurvey, "Crown Dieback", "Crown Dieback", False, AllKeys) With {.IsUI = True}
	Public Shared CrownLightExposure As New FieldKeyDefinition(FieldKeys.CrownLightExposure, "Analysis", "CrownLightExposure", ObjectTypes.TreeSurvey, "Light Exposure", "Light Exposure", False, AllKeys) With {.IsUI = True}
	Public Shared SafeRemainingLifeExpectancy As New FieldKeyDefinition(FieldKeys.SafeRemainingLifeExpectancy, "Analysis", "SafeRemainingLifeExpectancy", ObjectTypes.TreeSurvey, "Life Expectancy", "Life Expectancy", False, AllKeys) With {.IsUI = True}
	Public Shared Monolith As New FieldKeyDefinition(FieldKeys.Monolith, "Location", "Monolith", ObjectTypes.TreeSurvey, "Monolith", "Is a monolith", False, AllKeys)
	Public Shared NoCrown As New FieldKeyDefinition(FieldKeys.NoCrown, "Location", "NoCrown", ObjectTypes.TreeSurvey, "No crown", "No crown", False, AllKeys)
	Public Shared CanopyIncursionPercentage As New FieldKeyDefinition(FieldKeys.CanopyIncursionPercentage, "Location", "CanopyIncursionPercentageID", ObjectTypes.TreeSurvey, "Canopy Incursion %", "Canopy Incursion Percentage", False, AllKeys)
	Public Shared CanopyIncursions As New FieldKeyDefinition(FieldKeys.CanopyIncursions, "Location", "CanopyIncursions", ObjectTypes.TreeSurvey, "Canopy Incursions", "Canopy Incursions", False, AllKeys)
	Public Shared RPAIncursionPercentage As New FieldKeyDefinition(FieldKeys.RPAIncursionPercentage, "Location", "RPAIncursionPercentageID", ObjectTypes.TreeSurvey, "RPA Incursion %", "RPA Incursion Percentage", False, AllKeys)
	Public Shared RPAIncursions As New FieldKeyDefinition(FieldKeys.RPAIncursions, "Location", "RPAIncursions", ObjectTypes.TreeSurvey, "RPA Incursions", "RPA Incursions", False, AllKeys)
	Public Shared WaterDemand As New FieldKeyDefinition(FieldKeys.WaterDemand, "Location", "WaterDemand", ObjectTypes.Tree, "WaterDemand", "WaterDemand", False, AllKeys)
	''' <summary>
	''' Its key is also in the name list in LookUpFieldKey. A field with this exact key or short
	''' name is resolved by the first rule before that list is reached.
	''' </summary>
	Public Shared IsRestrictedRooting As New FieldKeyDefinition(FieldKeys.IsRestrictedRooting, "Location", "IsRestrictedRooting", ObjectTypes.TreeSurvey, "Is Restricted Rooting", "Is rooting restricted", False, AllKeys) With {.IsUI = True}
	Public Shared BatRoostPotential As New FieldKeyDefinition(FieldKeys.BatRoostPotential, "Analysis", "BatRoost", ObjectTypes.TreeSurvey, "Bat Roost Potential", "Bat Roost Potential", False, AllKeys, "Bat Roost" & vbCrLf & "Potential") With {.IsUI = True}
	Public Shared SoilCondition As New FieldKeyDefinition(FieldKeys.SoilCondition, "Analysis", "SoilCondition", ObjectTypes.TreeSurvey, "Soil Condition", "Soil Condition", False, AllKeys) With {.IsUI = True}
	Public Shared Quality As New FieldKeyDefinition(FieldKeys.Quality, "Analysis", "Quality", ObjectTypes.TreeSurvey, "Quality", "Quality", False, AllKeys) With {.IsUI = True}
	Public Shared LandscapeValue As New FieldKeyDefinition(FieldKeys.LandscapeValue, "Analysis", "LandscapeValue", ObjectTypes.TreeSurvey, "Landscape Value", "Landscape Value", False, AllKeys) With {.IsUI = True}
	''' <summary>
	''' SurveyData, RiskSize, RiskTarget, FailurePotential and ISARiskScore are the fields forced
	''' visible for TRAQ and THREAT survey types.
	''' </summary>
	Public Shared SurveyData As New FieldKeyDefinition(FieldKeys.SurveyData, "Risk", "SurveyDataInput", ObjectTypes.TreeSurvey, "Survey Data", "Survey Data", False, AllKeys) With {.IsUI = True}
	Public Shared RiskComments As New FieldKeyDefinition(FieldKeys.RiskComments, "Analysis", "RiskComments", ObjectTypes.TreeSurvey, "Risk Comments", "Risk Comments", False, AllKeys, "Risk") With {.IsUI = True}
	''' <summary>
	''' The notes hold several lines of category text, and the label comes from
	''' TreeSurvey.RiskFailureLabelDefault, not from the description.
	''' </summary>
	Public Shared FailurePotential As New FieldKeyDefinition(FieldKeys.FailurePotential, "Risk", "RiskFailure", ObjectTypes.TreeSurvey, "Failure", "Likelihood of failure (Imminent, Probable, Possible, Improbable)" & vbCrLf &
		"Imminent" & vbCrLf &
		"Failure has started or is most likely to occur in the near future, even if there is no significant wind or increased load.  The imminent category overrides the time frame stated in the scope of work." & vbCrLf & vbCrLf &
		"Probable" & vbCrLf &
		"Failure may be expected under normal weather conditions within the specified time frame." & vbCrLf & vbCrLf &
		"Possible" & vbCrLf &
		"Failure may be expected in extreme weather conditions, but it is unlikely during normal weather conditions within the specified timeframe." & vbCrLf & vbCrLf &
		"Improbable" & vbCrLf &
		"The tree or tree part is not likely to fail during normal weather conditions and may not fail in extreme weather conditions within the specified time frame.", False, AllKeys, TreeSurvey.RiskFailureLabelDefault) With {.IsUI = True}
	Public Shared RiskSize As New FieldKeyDefinition(FieldKeys.RiskSize, "Risk", "RiskSize", ObjectTypes.TreeSurvey, "Impact", "Likelihood of impacting a target (Very low, Low, Medium, High)" & vbCrLf &
		"High" & vbCrLf &
		"The failed tree or tree part is likely to impact the target." & vbCrLf &
		"This is the case when there is a constant target, with no protection factors, and the direction of fall is toward the target." & vbCrLf & vbCrLf &
		"Medium" & vbCrLf &
		"The failed tree or tree part could impact the target, but is not expected to do so." & vbCrLf &
		"This is the case for people in a frequently used area when the direction of fall may or may not be towards the target.  An example of a medium likelihood of impacting people would be passengers in a car travelling on an arterial street (frequent occupancy) next to the assessed tree with a large, dead branch over the street." & vbCrLf & vbCrLf &
		"Low" & vbCrLf &
		"There is a slight chance that the failed tree or tree part will impact the target." & vbCrLf &
		"This is the case for people in an occasionally used area with no protection factors and no predictable direction of fall; a frequently used area that is partially protected; or a constant target that is well protected from the assessed tree.  Examples are vehicles on an occasionally used service road next to the assessed tree, or a frequently used street that has a large tree providing protection between vehicles on the street and the assessed tree." & vbCrLf & vbCrLf &
		"Very Low" & vbCrLf &
		"The chance of the failed tree or tree part impacting the specified target is remote." & vbCrLf &
		"Likelihood of impact could be rated very low", False, AllKeys, TreeSurvey.RiskSizeLabelDefault) With {.IsUI = True}
	Public Shared RiskTarget As New FieldKeyDefinition(FieldKeys.RiskTarget, "Risk", "RiskTarget", ObjectTypes.TreeSurvey, "Consequence", "Consequences of failure (Negligible, Minor, Significant, Severe)" & vbCrLf &
		"Severe" & vbCrLf &
		"Those that could involve serious personal injury or death, high-value property damage, or major disruption of important activities." & vbCrLf &
		"Injury to one or more people that may result in hospitalisation or death" & vbCrLf &
		"Destruction of a vehicle of extremely high value" & vbCrLf &
		"Major damage to or destruction of a house" & vbCrLf &
		"Serious disruption of high-voltage distribution circuits or transmission power lines" & vbCrLf & vbCrLf &
		"Significant" & vbCrLf &
		"Those that involve substantial personal injury, moderate-to-high value property damage, or considerable disruption of activities." & vbCrLf &
		"Injury to a person requiring medical care" & vbCrLf &
		"Serious damage to a vehicle" & vbCrLf &
		"High-monetary damage to a structure" & vbCrLf &
		"Disruption of distribution primary voltage power lines" & vbCrLf &
		"Disruption of arterial traffic that causes an extended blockage and/or rerouting of traffic" & vbCrLf & vbCrLf &
		"Minor" & vbCrLf &
		"Those that involve minor personal injury, low-to-moderate-value property damage, or small disruption of activities." & vbCrLf &
		"Minor injury to a person, typically not requiring professional medical care" & vbCrLf &
		"Damage to a landscape deck" & vbCrLf &
		"Moderate monetary damage to a structure or vehicle" & vbCrLf &
		"Short-term disruption of power on secondary lines, street lights, and individual services" & vbCrLf &
		"Temporary disruption of traffic on a secondary road" & vbCrLf & vbCrLf &
		"Negligible" & vbCrLf &
		"Those that do not result in personal injury, involve low-value property damage, or disruptions that can be replaced or repaired." & vbCrLf &
		"Striking a person, causing no more than a bruise or a scratch" & vbCrLf &
		"Damage to a lawn or landscape bed" & vbCrLf &
		"Minor damage to a structure requiring inexpensive repair" & vbCrLf &
		"Disruption of power to landscape lighting" & vbCrLf &
		"Disruption of traffic on a neighbourhood street", False, AllKeys, TreeSurvey.RiskTargetLabelDefault) With {.IsUI = True}
	Public Shared ISARiskScore As New FieldKeyDefinition(FieldKeys.ISARiskScore, "Risk", "RiskTotalScore", ObjectTypes.TreeSurvey, "ISA Risk Score", "ISA Risk score", False, AllKeys, "ISA Score") With {.IsUI = True}
	Public Shared ReInspectionDate As New FieldKeyDefinition(FieldKeys.ReInspectionDate, "Analysis", "ReInspectionDate", ObjectTypes.TreeSurvey, "Re-Inspection Date", "Re-Inspection Date", False, AllKeys, "Re-Inspect") With {.IsUI = True}
	Public Shared ReInspectionComments As New FieldKeyDefinition(FieldKeys.ReInspectionComments, "Analysis", "InspectionComments", ObjectTypes.TreeSurvey, "Re-Inspection Comments", "Re-Inspection Comments", False, AllKeys, "Inspection") With {.IsUI = True}
	''' <summary>
	''' Trunks is one of the fields forced visible whenever CAVATValue is displayed.
	''' </summary>
	Public Shared Trunks As New FieldKeyDefinition(FieldKeys.Trunks, "Size", "TrunkSummary", ObjectTypes.TreeSurvey, "Trunks", "Trunks", False, AllKeys, "Trunk(s) Ø") With {.IsUI = True}
	Public Shared RPA As New FieldKeyDefinition(FieldKeys.RPA, "Size", "RPASummary", ObjectTypes.Tree, "RPA", "RPA", False, AllKeys) With {.IsReadOnly = True}
	Public Shared GroupRPADistance As New FieldKeyDefinition(FieldKeys.GroupRPADistance, "Size", "GroupRPADistance", ObjectTypes.Tree, "RPA distance for groups", "RPA distance for groups", False, AllKeys, "RPA distance" & vbCrLf & "for groups") With {.IsUI = True}
	Public Shared IsOverIvy As New FieldKeyDefinition(FieldKeys.IsOverIvy, "Size", "IsOverIvy", ObjectTypes.TreeTrunk, "Is Over Ivy", "Trunk diameter was measured over ivy", False, AllKeys)
	Public Shared IsEstimated As New FieldKeyDefinition(FieldKeys.IsEstimated, "Size", "IsEstimated", ObjectTypes.TreeTrunk, "Is Estimated", "Trunk diameter was estimated", False, AllKeys)
	Public Shared NoOfStems As New FieldKeyDefinition(FieldKeys.NoOfStems, "Size", "NoOfStems", ObjectTypes.TreeTrunk, "No Of Stems", "No Of Stems", False, AllKeys)
	Public Shared DBHHeight As New FieldKeyDefinition(FieldKeys.DBHHeight, "Size", "DbHHeight", ObjectTypes.TreeTrunk, "DBH Height", "DBH Height", False, AllKeys)
	Public Shared Compass As New FieldKeyDefinition(FieldKeys.Compass, "Size", "Direction", ObjectTypes.TreeTrunk, "Compass", "Direction of specific trunk stem", False, AllKeys)
	Public Shared Heights As New FieldKeyDefinition(FieldKeys.Heights, "Size", "HeightSummary", ObjectTypes.TreeSurvey, "Heights", "Heights", False, AllKeys, "Height(s) (m)") With {.IsUI = True}
	Public Shared HeightsToLive As New FieldKeyDefinition(FieldKeys.HeightsToLive, "Size", "HeightToLive", ObjectTypes.TreeHeight, "Heights to Live", "Heights to Live", False, AllKeys)
	Public Shared Comment As New FieldKeyDefinition(FieldKeys.Comment, "Comments", "Comments", ObjectTypes.TreeSurvey, "Comments", "Comments", False, AllKeys) With {.IsUI = True}
	Public Shared PestAndDiseases As New FieldKeyDefinition(FieldKeys.PestAndDisease, "Comments", "PestAndDiseases", ObjectTypes.TreeSurvey, "Pest and Diseases", "Pest and Diseases", False, AllKeys) With {.IsUI = True}
	Public Shared Locations As New FieldKeyDefinition(FieldKeys.Locations, "Location", "Locations", ObjectTypes.Tree, "Location co-ordinate", "Lat/Lon location of tree", False, AllKeys, "Location") With {.IsUI = True}
	''' <summary>
	''' LocationsFromTo, History and Locations share the property name "Locations". Matching in this
	''' class goes by key and ID, which differ for each.
	''' </summary>
	Public Shared LocationsFromTo As New FieldKeyDefinition(FieldKeys.LocationsFromTo, "Location", "Locations", ObjectTypes.Tree, "Location/distance from...", "Distance from location(s) of tree", False, AllKeys, "Location")
	Public Shared WorkPriority As New FieldKeyDefinition(FieldKeys.WorkPriority, "Works", "WorkPriority", ObjectTypes.TreeWork, "Work Priority", "Work Priority", False, AllKeys)
	Public Shared WorkRequiredByDate As New FieldKeyDefinition(FieldKeys.WorkRequiredByDate, "Works", "WorkRequiredByDate", ObjectTypes.TreeWork, "Work Required By Date", "Work Required By Date", False, AllKeys)
	Public Shared RecommendedStart As New FieldKeyDefinition(FieldKeys.RecommendedStart, "Works", "WorkRecommendedStart", ObjectTypes.TreeWork, "Recommended Start", "Recommended Start", False, AllKeys)
	Public Shared AgreedStartDate As New FieldKeyDefinition(FieldKeys.AgreedStartDate, "Works", "AgreedStartDate", ObjectTypes.TreeWork, "Agreed Start Date", "Agreed Start Date", False, AllKeys)
	Public Shared ActualStartDate As New FieldKeyDefinition(FieldKeys.ActualStartDate, "Works", "ActualStartDate", ObjectTypes.TreeWork, "Actual Start Date", "Actual Start Date", False, AllKeys)
	Public Shared WorkCompletedDate As New FieldKeyDefinition(FieldKeys.WorkCompletedDate, "Works", "WorkCompletedDate", ObjectTypes.TreeWork, "Work Completed Date", "Work Completed Date", False, AllKeys)
	Public Shared Contractor As New FieldKeyDefinition(FieldKeys.Contractor, "Works", "Contractor", ObjectTypes.TreeWork, "Contractor", "Contractor for works (Setup/Organisations)", False, AllKeys)
	Public Shared Work As New FieldKeyDefinition(FieldKeys.Work, "Works", "WorksSummaryOutstanding", ObjectTypes.Tree, "Works", "Works", False, AllKeys) With {.IsUI = True}
	Public Shared EstimatedTimeHours As New FieldKeyDefinition(FieldKeys.EstimatedTimeHours, "Works", "WorksTotalEstimate", ObjectTypes.Tree, "Estimated Time Hours", "Estimated Time Hours", False, AllKeys)
	Public Shared EstimatedCosts As New FieldKeyDefinition(FieldKeys.EstimatedCosts, "Works", "EstimatedCost", ObjectTypes.TreeWork, "Estimated Cost", "Estimated cost of work", False, AllKeys)
	Public Shared ActualTimeHours As New FieldKeyDefinition(FieldKeys.ActualTimeHours, "Works", "ActualTimeHours", ObjectTypes.TreeWork, "Actual Time Hours", "Actual Time Hours", False, AllKeys)
	Public Shared IsFixedTimeCharge As New FieldKeyDefinition(FieldKeys.IsFixedTimeCharge, "Works", "IsFixedTimeCharge", ObjectTypes.TreeWork, "Is Fixed Time Charge", "Is Fixed Time Charge", False, AllKeys)
	Public Shared FixedTimeCharge As New FieldKeyDefinition(FieldKeys.FixedTimeCharge, "Works", "FixedTimeCharge", ObjectTypes.TreeWork, "Fixed Time Charge", "Fixed Time Charge", False, AllKeys)
	Public Shared ExpensesNotes As New FieldKeyDefinition(FieldKeys.ExpensesNotes, "Works", "ExpensesNotes", ObjectTypes.TreeWork, "Expenses Notes", "Expenses Notes", False, AllKeys)
	Public Shared EstimatedExpenseCosts As New FieldKeyDefinition(FieldKeys.EstimatedExpenseCosts, "Works", "EstimatedExpenseCosts", ObjectTypes.TreeWork, "Estimated Expense Costs", "Estimated Expense Costs", False, AllKeys)
	Public Shared ActualExpenseCosts As New FieldKeyDefinition(FieldKeys.ActualExpenseCosts, "Works", "ActualExpenseCosts", ObjectTypes.TreeWork, "Actual Expense Costs", "Actual Expense Costs", False, AllKeys)
	Public Shared ExpenseCharge As New FieldKeyDefinition(FieldKeys.ExpenseCharge, "Works", "ExpenseCharge", ObjectTypes.TreeWork, "Expense Charge", "Expense Charge", False, AllKeys)
	Public Shared WorksComments As New FieldKeyDefinition(FieldKeys.WorksComments, "Works", "WorksComments", ObjectTypes.TreeWork, "Works Comments", "Works Comments", False, AllKeys)
	Public Shared CompletionComments As New FieldKeyDefinition(FieldKeys.CompletionComments, "Works", "CompletionComments", ObjectTypes.TreeWork, "Completion Comments", "Completion Comments", False, AllKeys)
	Public Shared WorkPurpose As New FieldKeyDefinition(FieldKeys.WorkPurpose, "Works", "WorkPurpose", ObjectTypes.TreeWork, "Work Purpose", "Work Purpose", False, AllKeys)
	Public Shared WorkRepeatOption As New FieldKeyDefinition(FieldKeys.WorkRepeatOption, "Works", "WorkRepeatOption", ObjectTypes.TreeWork, "Work Repeat Option", "Work Repeat Option", False, AllKeys)
	Public Shared LastSurveyDate As New FieldKeyDefinition(FieldKeys.LastSurveyDate, "Analysis", "LastSurveyDate", ObjectTypes.Tree, "Last Survey Date", "Last Survey Date", False, AllKeys) With {.IsReadOnly = True}
	Public Shared TreePlanted As New FieldKeyDefinition(FieldKeys.TreePlanted, "Tree ID", "TreePlantedDate", ObjectTypes.Tree, "Tree Planted", "Tree Planted", True, AllKeys) With {.IsUI = True}
	Public Shared TreeStatus As New FieldKeyDefinition(FieldKeys.TreeStatus, "Tree ID", "TreeStatus", ObjectTypes.Tree, "Tree Status", "Tree Status", True, AllKeys) With {.IsUI = True}
	''' <summary>
	''' Read-only, yet its display level drives the CAVAT dependency rule in
	''' ValidateDependentFields.
	''' </summary>
	Public Shared CAVATValue As New FieldKeyDefinition(FieldKeys.CAVATValue, "Statistics", "CAVATValue", ObjectTypes.TreeSurvey, "CAVAT Value", "CAVAT Value", False, AllKeys) With {.IsReadOnly = True, .IsUI = True}
	Public Shared TreeVolume As New FieldKeyDefinition(FieldKeys.TreeVolume, "Statistics", "TreeVolume", ObjectTypes.Tree, "Tree Volume", "Tree Volume", False, AllKeys) With {.IsReadOnly = True, .IsUI = True}
	Public Shared History As New FieldKeyDefinition(FieldKeys.History, "Location", "Locations", ObjectTypes.Tree, "Location history", "Earlier locations of the tree", False, AllKeys, "Location") With {.IsUI = True}
	Public Shared Attributes As New FieldKeyDefinition(FieldKeys.Attribute, "Attributes", "TreeAttributes", ObjectTypes.Tree, "Attributes", "Attributes", False, AllKeys) With {.IsUI = True}
	Public Shared Photos As New FieldKeyDefinition(FieldKeys.Photos, "Photos", "Photos", ObjectTypes.TreeSurvey, "Photos", "Photos", False, AllKeys) With {.IsUI = True}

#End Region

End Class
