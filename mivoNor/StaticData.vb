' Extends the generated DBC_ record classes for reference lists (risk targets, soil types,
' species, structural, survey types and tree statuses) with the members their bases require. These
' are an XML group name, a prefix, and Key and Description mapped onto each table's own columns.
' Each class also gets a UniqueKey and list helpers on its nested Collection. Description setters
' raise a "Description" change notification so bindings to the generic name refresh. Several
' members read global settings from arbDBStatic.Settings, so their results change when those
' settings change. SurveyType reacts to its own MethodologyKey changes once static data has
' finished loading.
Imports mivoNor.DBClasses
Imports System.ServiceModel
Imports System.Runtime.Serialization
Imports System.Xml.Serialization
Imports devDept.Geometry
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Linq
Imports System.Windows.Data

Partial Public Class RiskTarget
    Inherits DBC_RiskTarget
    Implements IUniqueKey, IQStatisRiskItem

    Public Overrides ReadOnly Property XMLGroupName As String = "HazardRiskTarget"
    ''' <summary>
    ''' Forwards to RiskTargetDescription. It notifies under the generic name "Description", because
    ''' bindings may use either name. The Key setter below raises no notification.
    ''' </summary>
    Public Overrides Property Description As String
        Get
            Return RiskTargetDescription
        End Get
        Set(value As String)
            RiskTargetDescription = value
            OnPropertyChanged("Description")
        End Set
    End Property
    Public Overrides ReadOnly Property Prefix As String = "RT"
    Public Overrides Property Key As String
        Get
            Return RiskTargetKey
        End Get
        Set(value As String)
            RiskTargetKey = value
        End Set
    End Property

    ''' <summary>
    ''' The tab separator keeps equal descriptions under different methodologies distinct. For
    ''' example, "TRAQ" + tab + "Low" differs from "THREAT" + tab + "Low".
    ''' </summary>
    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return MethodologyKey + vbTab + Description
        End Get
    End Property
    ''' <summary>
    ''' These private explicit implementations of IQStatisRiskItem forward to the public members, so
    ''' the interface is met without extra public names. Setting Description through the interface
    ''' still goes through the public setter and raises its notification.
    ''' </summary>
    Private Property IQStatisRiskItemMethodologyKey As String Implements IQStatisRiskItem.MethodologyKey
        Get
            Return MethodologyKey
        End Get
        Set(value As String)
            MethodologyKey = value
        End Set
    End Property
    Private Property IQStatisRiskItemScore As Double Implements IQStatisRiskItem.Score
        Get
            Return Score
        End Get
        Set(value As Double)
            Score = value
        End Set
    End Property
    Private Property IQStatisRiskItemDescription As String Implements IQStatisRiskItem.Description
        Get
            Return Description
        End Get
        Set(value As String)
            Description = value
        End Set
    End Property

    Public Class Collection
        Inherits DBC_RiskTarget.Collection
        ''' <summary>
        ''' Depends only on the global ISAMethod setting, not on the items in this collection.
        ''' </summary>
        Public ReadOnly Property ShowScore As Boolean
            Get
                Return arbDBStatic.Settings.ISAMethod
            End Get
        End Property
        ''' <summary>
        ''' OrderBy buffers the whole source before its first item is yielded, so the Remove and
        ''' Insert calls inside the loop do not disturb the ordered sequence. Each item moves to the
        ''' slot matching its rank. For example, with scores A=3, B=1, C=2, B moves to 0, giving
        ''' [B,A,C]. C then moves to 1, giving [B,C,A], and A is already at 2. Equal scores keep
        ''' their current relative order because OrderBy is stable.
        ''' </summary>
        Public Sub Sort()
            Dim index As Integer = 0
            For Each item As RiskTarget In Me.OrderBy(Function(riskTarget As RiskTarget) riskTarget.Score)
                If Not Me.IndexOf(item) = index Then
                    Remove(item)
                    Insert(index, item)
                End If
                index += 1
            Next
        End Sub
        ''' <summary>
        ''' Builds a new collection on every read, holding the same item objects rather than copies.
        ''' The match is an exact, case-sensitive VB string comparison, and a Nothing MethodologyKey
        ''' also compares equal to "".
        ''' </summary>
        Public ReadOnly Property Blank As Collection
            Get
                Dim rtc As New Collection
                For Each rt As RiskTarget In Me
                    If rt.MethodologyKey = "" Then
                        rtc.Add(rt)
                    End If
                Next
                Return rtc
            End Get
        End Property

        ''' <summary>
        ''' "TRAQ" here is the same text as SurveyType.METHOD_TRAQ. Both must match exactly for
        ''' items to appear.
        ''' </summary>
        Public ReadOnly Property Traq As Collection
            Get
                Dim rtc As New Collection
                For Each rt As RiskTarget In Me
                    If rt.MethodologyKey = "TRAQ" Then
                        rtc.Add(rt)
                    End If
                Next
                Return rtc
            End Get
        End Property
        Public ReadOnly Property Threat As Collection
            Get
                Dim rtc As New Collection
                For Each rt As RiskTarget In Me
                    ' Uses the same text as SurveyType.METHOD_THREAT. A key differing only in case
                    ' is not included.
                    If rt.MethodologyKey = "THREAT" Then
                        rtc.Add(rt)
                    End If
                Next
                Return rtc
            End Get
        End Property

    End Class
End Class

Partial Public Class SoilType
    Inherits DBC_SoilType
    Implements IUniqueKey

    Public Overrides ReadOnly Property XMLGroupName As String = "SoilType"
    Public Overrides Property Description As String
        Get
            Return SoilTypeDescription
        End Get
        Set(value As String)
            SoilTypeDescription = value
            OnPropertyChanged("Description")
        End Set
    End Property
    Public Overrides ReadOnly Property Prefix As String = "ST"
    Public Overrides Property Key As String
        Get
            Return SoilTypeKey
        End Get
        Set(value As String)
            SoilTypeKey = value
        End Set
    End Property

    ''' <summary>
    ''' Soil types are unique by description alone, unlike risk targets, which also include the
    ''' methodology.
    ''' </summary>
    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property

    Public Class Collection
        Inherits DBC_SoilType.Collection

    End Class
End Class

Partial Public Class Species
    Inherits DBC_Species
    Implements IUniqueKey

    ''' <summary>
    ''' The numeric values are explicit. UseDefault makes GetSpeciesName fall back to the global
    ''' ExportOption setting.
    ''' </summary>
    Public Enum ExportOptions
        UseDefault = 0
        CommandAndLatin = 1
        CommonOnly = 2
        LatinOnly = 3
    End Enum

    ''' <summary>
    ''' Built once in the shared constructor and returned by every instance. A change to this
    ''' collection therefore affects all species. It holds two string pairs: "Latin" with
    ''' "SpeciesLatin", and "Attributes" with "SpeciesAttributeID".
    ''' </summary>
    Private Shared _SpecificProperties As XmlDataFile.XMLProperty.Collection
    Shared Sub New()
        _SpecificProperties = New XmlDataFile.XMLProperty.Collection
        _SpecificProperties.Add("Latin", "SpeciesLatin")
        _SpecificProperties.Add("Attributes", "SpeciesAttributeID")
    End Sub
    Public Overrides ReadOnly Property SpecificProperties As XmlDataFile.XMLProperty.Collection
        Get
            Return _SpecificProperties
        End Get
    End Property
    Public Overrides ReadOnly Property XMLGroupName As String = "CommonSpecies"
    Public Overrides Property Description As String
        Get
            Return SpeciesEnglish
        End Get
        Set(value As String)
            SpeciesEnglish = value
            OnPropertyChanged("Description")
        End Set
    End Property

    ''' <summary>
    ''' Counts as empty only when both names are null or whitespace. A species with just a Latin
    ''' name is not empty.
    ''' </summary>
    Public Overrides ReadOnly Property IsEmpty As Boolean
        Get
            Return String.IsNullOrWhiteSpace(SpeciesEnglish) AndAlso String.IsNullOrWhiteSpace(SpeciesLatin)
        End Get
    End Property

    ''' <summary>
    ''' Native status is bit 0 of SpeciesAttributeID. Setting True ORs the bit in. Setting False
    ''' subtracts 1 only when the bit is set, so other bits survive: 5 becomes 4, and 4 stays 4. The
    ''' notification is raised even when the value does not change.
    ''' </summary>
    Public Property IsNative As Boolean
        Get
            Return ((SpeciesAttributeID And 1) = 1)
        End Get
        Set(ByVal value As Boolean)
            If value Then
                SpeciesAttributeID = SpeciesAttributeID Or 1
            ElseIf IsNative Then
                SpeciesAttributeID = SpeciesAttributeID - 1
            End If
            OnPropertyChanged("IsNative")
        End Set
    End Property

    ''' <summary>
    ''' Uses the global ExportOption, so every species' display name follows one setting.
    ''' </summary>
    Public ReadOnly Property DisplayName As String
        Get
            Return GetSpeciesName(arbDBStatic.Settings.ExportOption)
        End Get
    End Property

    ''' <summary>
    ''' Each named option prefers one name and falls back to the other when the preferred name is
    ''' empty. With English "Oak" and Latin "Quercus", CommandAndLatin gives "Oak (Quercus)". With
    ''' an empty English name it gives "Quercus". Values outside the enum return "".
    ''' </summary>
    Public Function GetSpeciesName(options As ExportOptions) As String
        Select Case options
            Case ExportOptions.UseDefault
                Return GetSpeciesName(arbDBStatic.Settings.ExportOption)
            Case ExportOptions.CommandAndLatin
                If String.IsNullOrEmpty(SpeciesEnglish) Then
                    Return SpeciesLatin
                ElseIf String.IsNullOrEmpty(SpeciesLatin) Then
                    Return SpeciesEnglish
                Else
                    Return SpeciesEnglish + " (" + SpeciesLatin + ")"
                End If
            Case ExportOptions.CommonOnly
                If String.IsNullOrEmpty(SpeciesEnglish) Then
                    Return SpeciesLatin
                Else
                    Return SpeciesEnglish
                End If
            Case ExportOptions.LatinOnly
                If String.IsNullOrEmpty(SpeciesLatin) Then
                    Return SpeciesEnglish
                Else
                    Return SpeciesLatin
                End If
            Case Else
                Return ""
        End Select
    End Function

    Public Overrides ReadOnly Property Prefix As String = "Sp"
    Public Overrides Property Key As String
        Get
            Return SpeciesKey
        End Get
        Set(value As String)
            SpeciesKey = value
        End Set
    End Property
    ''' <summary>
    ''' Looks the ID up in the shared AgingCodes list. If the lookup finds nothing but an ID is set,
    ''' it returns a new AgingCode carrying only that ID, which is not added to the list. With no ID
    ''' it returns the lookup result as is.
    ''' </summary>
    Public ReadOnly Property AgingCode As AgingCode
        Get
            Dim _AgingCode = ArbStaticData.AgingCodes.ItemByID(AgingCodeID)
            If _AgingCode Is Nothing AndAlso AgingCodeID.HasValue Then _AgingCode = New AgingCode With {.ID = AgingCodeID.Value}
            Return _AgingCode
        End Get
    End Property


    ''' <summary>
    ''' Keyed on the English name only, so two species with the same common name but different Latin
    ''' names share a key.
    ''' </summary>
    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return SpeciesEnglish
        End Get
    End Property

    ''' <summary>
    ''' Applies the same three named rules as GetSpeciesName, but reads ExportOption directly. For
    ''' UseDefault or any other value it returns Nothing instead of deferring. In the combined case,
    ''' when both names are empty this returns SpeciesEnglish, not SpeciesLatin.
    ''' </summary>
    Private ReadOnly Property ExcelSpecies As String
        Get
            Select Case arbDBStatic.Settings.ExportOption
                Case ExportOptions.CommandAndLatin
                    If String.IsNullOrEmpty(SpeciesLatin) Then
                        Return SpeciesEnglish
                    ElseIf String.IsNullOrEmpty(SpeciesEnglish) Then
                        Return SpeciesLatin
                    Else
                        Return SpeciesEnglish + " (" + SpeciesLatin + ")"
                    End If
                Case ExportOptions.CommonOnly
                    If String.IsNullOrEmpty(SpeciesEnglish) Then
                        Return SpeciesLatin
                    Else
                        Return SpeciesEnglish
                    End If
                Case ExportOptions.LatinOnly
                    If String.IsNullOrEmpty(SpeciesLatin) Then
                        Return SpeciesEnglish
                    Else
                        Return SpeciesLatin
                    End If
            End Select
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Driven by the separate ExportOptionCAD setting. Any other value, UseDefault included, falls
    ''' back to ExcelSpecies and so to the general ExportOption.
    ''' </summary>
    Public ReadOnly Property LabelSpecies As String
        Get
            Select Case arbDBStatic.Settings.ExportOptionCAD
                Case ExportOptions.CommandAndLatin
                    If String.IsNullOrEmpty(SpeciesLatin) Then
                        Return SpeciesEnglish
                    ElseIf String.IsNullOrEmpty(SpeciesEnglish) Then
                        Return SpeciesLatin
                    Else
                        Return SpeciesEnglish + " (" + SpeciesLatin + ")"
                    End If
                Case ExportOptions.CommonOnly
                    If String.IsNullOrEmpty(SpeciesEnglish) Then
                        Return SpeciesLatin
                    Else
                        Return SpeciesEnglish
                    End If
                Case ExportOptions.LatinOnly
                    If String.IsNullOrEmpty(SpeciesLatin) Then
                        Return SpeciesEnglish
                    Else
                        Return SpeciesLatin
                    End If
                Case Else
                    Return ExcelSpecies
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Collection.Sort orders by this text, so sort order follows the export setting. When that
    ''' setting is UseDefault the result is Nothing.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return ExcelSpecies
    End Function
    Public Class Collection
        Inherits DBC_Species.Collection

        ''' <summary>
        ''' CollectionViewSource.GetDefaultView returns the same view for the same source. The
        ''' filter installed here therefore also applies to controls bound straight to this
        ''' collection, and View below is that same shared view.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            ItemByKeyReturnsValue = False
            CanResetIDs = True
            With CollectionViewSource.GetDefaultView(Me)
                .Filter = Function(item As Object) As Boolean
                              ' A null or empty search lets every item through.
                              If String.IsNullOrEmpty(SpeciesSearch) Then
                                  Return True
                              Else
                                  Dim Species As Species = item
                                  ' A Nothing name is treated as empty. The
                                  ' match is a case-insensitive substring on either name.
                                  If If(Species.SpeciesEnglish, "").ToLower.Contains(SpeciesSearch.ToLower) Then
                                      Return True
                                  ElseIf If(Species.SpeciesLatin, "").ToLower.Contains(SpeciesSearch.ToLower) Then
                                      Return True
                                  Else
                                      Return False
                                  End If
                              End If

                          End Function
                _View = CollectionViewSource.GetDefaultView(Me)
            End With
        End Sub
        ''' <summary>
        ''' Assigned once in the constructor through its backing field _View.
        ''' </summary>
        Public ReadOnly Property View As ICollectionView

        Private _FieldSearch As String
        ''' <summary>
        ''' The setter calls View.Refresh, which re-runs the filter, so list controls update as the
        ''' search text changes.
        ''' </summary>
        Public Property SpeciesSearch As String
            Get
                Return _FieldSearch
            End Get
            Set(value As String)
                _FieldSearch = value
                OnPropertyChanged("SpeciesSearch")
                View.Refresh()
            End Set
        End Property
        ''' <summary>
        ''' Clearing goes through the SpeciesSearch setter, which refreshes the view and shows every
        ''' species again.
        ''' </summary>
        Public ReadOnly Property ClearSearchCommand As RelayCommand = New RelayCommand(Sub() SpeciesSearch = "")

        ''' <summary>
        ''' Works as find-or-create. It returns Nothing only when both arguments are blank, and
        ''' otherwise never returns Nothing.
        ''' </summary>
        Public Overloads Function ItemByName(name As String, latinName As String) As Species
            ' In VB, Nothing = "" is True, so Nothing arguments count as blank here.
            If name = "" AndAlso latinName = "" Then Return Nothing
            For Each Species As Species In Me
                ' name is matched against both English and Latin. latinName is compared with the
                ' Latin name only when name is blank. A Nothing name is treated as empty.
                If name > "" AndAlso (If(Species.SpeciesEnglish, "").ToLower = name.ToLower OrElse If(Species.SpeciesLatin, "").ToLower = name.ToLower) Then Return Species
                If name = "" AndAlso If(Species.SpeciesLatin, "").ToLower = latinName.ToLower Then Return Species
            Next
            ' Reached only when nothing matched, so a new species with the given names is added
            ' and returned. Because latinName is ignored when name is non-blank, ("Oak", "X")
            ' returns an existing "Oak" even if its Latin name differs.
            Dim newSpecies = New Species With {.SpeciesEnglish = name, .SpeciesLatin = latinName}
            Add(newSpecies)
            Return newSpecies
        End Function
        ''' <summary>
        ''' Sorts a copy by ToString with String.Compare, where a Nothing text sorts first. It then
        ''' moves each item to its target index in target order. Earlier slots are final by then, so
        ''' the last move leaves the collection ordered. For example, [C,A,B] becomes [A,C,B] and
        ''' then [A,B,C].
        ''' </summary>
        Public Sub Sort()
            Dim newlist As List(Of Species) = Me.ToList
            newlist.Sort(Function(x, y)
                             Return String.Compare(x.ToString, y.ToString)
                         End Function)
            For Each Species As Species In newlist
                Me.Move(Me.IndexOf(Species), newlist.IndexOf(Species))
            Next
        End Sub

    End Class

End Class
Partial Public Class Structural : Inherits DBC_Structural : Implements IUniqueKey

    Public Overrides ReadOnly Property XMLGroupName As String = "Structure"
    Public Overrides Property Description As String
        Get
            Return StructuralDescription
        End Get
        Set(value As String)
            StructuralDescription = value
            OnPropertyChanged("Description")
        End Set
    End Property
    Public Overrides ReadOnly Property Prefix As String = "St"
    Public Overrides Property Key As String
        Get
            Return StructuralKey
        End Get
        Set(value As String)
            StructuralKey = value
        End Set
    End Property
    ''' <summary>
    ''' A plain auto property with no change notification, unlike Description.
    ''' </summary>
    Public Property DefaultEtiolated As Boolean

    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property
    Public Class Collection
        Inherits DBC_Structural.Collection

        ''' <summary>
        ''' Matches the description or short name, case-insensitively. Unlike
        ''' Species.Collection.ItemByName, it returns Nothing when nothing matches and never adds an
        ''' item.
        ''' </summary>
        Public Overloads Function ItemByName(name As String) As Structural
            For Each structural As Structural In Me
                If structural.StructuralDescription.ToLower = name.ToLower OrElse structural.StructuralShortName.ToLower = name.ToLower Then Return structural
            Next
            Return Nothing
        End Function

    End Class
End Class


Partial Public Class SurveyType : Inherits DBC_SurveyType : Implements IUniqueKey
    ''' <summary>
    ''' Custom has no string constant. GetMethodology maps any unrecognized key to it.
    ''' </summary>
    Public Enum Methodologies
        Custom
        BS5837
        TRAQ
        THREAT
        WorksInspections
    End Enum
    Public Const METHOD_BS5837 As String = "BS5837"
    Public Const METHOD_TRAQ As String = "TRAQ"
    Public Const METHOD_THREAT As String = "THREAT"
    ''' <summary>
    ''' The stored key text includes the slash, so keys must match this exact spelling.
    ''' </summary>
    Public Const METHOD_WORKS_INSPECTIONS As String = "Works/Inspections"

    Public Overrides ReadOnly Property XMLGroupName As String = "SurveyType"
    Public Property ShortName As String
        Get
            Return SurveyTypeShortName
        End Get
        Set(value As String)
            SurveyTypeShortName = value
        End Set
    End Property
    Public Overrides Property Description As String
        Get
            Return SurveyTypeDescription
        End Get
        Set(value As String)
            SurveyTypeDescription = value
            OnPropertyChanged("Description")
        End Set
    End Property
    Public Overrides ReadOnly Property Prefix As String = "ST"
    Public Overrides Property Key As String
        Get
            Return SurveyTypeKey
        End Get
        Set(value As String)
            SurveyTypeKey = value
        End Set
    End Property
    ''' <summary>
    ''' Another name for MethodologyKey, reading and writing the same value.
    ''' </summary>
    Public Property Area As String
        Get
            Return MethodologyKey
        End Get
        Set(value As String)
            MethodologyKey = value
        End Set
    End Property
    ''' <summary>
    ''' True when the key is empty or equals "full" in any letter case.
    ''' </summary>
    Public ReadOnly Property IsUnknown As Boolean
        Get
            If Key.ToLower = "full" OrElse Key = "" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property
    ''' <summary>
    ''' Reads the argument, not Me. A Nothing survey type defaults to BS5837. Otherwise the survey
    ''' type's MethodologyKey goes through the string overload.
    ''' </summary>
    Public Overloads Function GetMethodology(surveyType As SurveyType) As Methodologies
        If surveyType Is Nothing Then
            Return Methodologies.BS5837
        Else
            Return GetMethodology(surveyType.MethodologyKey)
        End If
    End Function

    ''' <summary>
    ''' The match is exact and case-sensitive. Anything else, including "", Nothing or "traq", gives
    ''' Custom.
    ''' </summary>
    Public Overloads Shared Function GetMethodology(methodology As String) As Methodologies
        Select Case methodology
            Case METHOD_BS5837
                Return Methodologies.BS5837
            Case METHOD_TRAQ
                Return Methodologies.TRAQ
            Case METHOD_THREAT
                Return Methodologies.THREAT
            Case METHOD_WORKS_INSPECTIONS
                Return Methodologies.WorksInspections
            Case Else
                Return Methodologies.Custom
        End Select
    End Function

    ''' <summary>
    ''' Returns a new array on each read. The leading "" stands for no methodology.
    ''' </summary>
    Public ReadOnly Property MethodologyKeys As String()
        Get
            Return {"", METHOD_BS5837, METHOD_TRAQ, METHOD_THREAT, METHOD_WORKS_INSPECTIONS}
        End Get
    End Property
    ''' <summary>
    ''' Ignored until static data has loaded, so keys assigned while loading trigger no validation.
    ''' Afterwards, only MethodologyKey changes run ValidateMethodology.
    ''' </summary>
    Private Sub Me_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles Me.PropertyChanged
        If Not XmlDataFile.StaticDataLoaded Then Exit Sub
        Select Case e.PropertyName
            Case "MethodologyKey"
                ValidateMethodology()
        End Select
    End Sub
    ''' <summary>
    ''' VB Static locals in an instance method are kept per instance. So the THREAT check and
    ''' arbDBStatic.ISATRAQCheck run at most once per survey type. ArbStaticData.ISATRAQCheck(False)
    ''' runs on every TRAQ validation, before the once-only guard. Other keys do nothing.
    ''' </summary>
    Public Sub ValidateMethodology()
        Select Case MethodologyKey
            Case METHOD_THREAT
                Static threatChecked As Boolean
                If threatChecked Then Exit Sub
                threatChecked = True
                arbDBStatic.THREATCheck(Me)
            Case METHOD_TRAQ
                Static isaTraqChecked As Boolean
                ArbStaticData.ISATRAQCheck(False)
                If isaTraqChecked Then Exit Sub
                isaTraqChecked = True
                arbDBStatic.ISATRAQCheck(Me)
        End Select
    End Sub

    ''' <summary>
    ''' These read-only properties each start with an empty collection per instance. Callers can
    ''' fill the collections but cannot replace them.
    ''' </summary>
    Public ReadOnly Property DescriptionDefinition As New RiskAssessmentQuestion.Collection
    Public ReadOnly Property SurveyDefinition As New RiskAssessmentQuestion.Collection

    ''' <summary>
    ''' Rebuilt from the global field list on every read. It keeps links that point to this exact
    ''' instance (reference equality), are displayed, are tree input fields, and have a positive
    ''' UserSortOrder. The SortedDictionary orders them by UserSortOrder, so orders 3 and 1 come
    ''' back as [1, 3]. UserSortOrder must be distinct among the kept links, because
    ''' SortedDictionary.Add throws on a repeated key.
    ''' </summary>
    Public ReadOnly Property Fields As SurveyTypeField.Collection
        Get
            Dim list As New SortedDictionary(Of Integer, SurveyTypeField)
            For Each field As Field In ArbStaticData.Fields
                For Each stf As SurveyTypeField In field.Field_SurveyTypeFields
                    If stf.SurveyType Is Me AndAlso stf.IsDisplayed AndAlso stf.IsTreeInputField AndAlso stf.UserSortOrder > 0 Then
                        list.Add(stf.UserSortOrder, stf)
                    End If
                Next
            Next
            Dim ret As New SurveyTypeField.Collection
            For Each item As SurveyTypeField In list.Values
                ret.Add(item)
                ' Points each field back at the collection being returned, so the latest read of
                ' Fields becomes the InputCollection for its items.
                item.InputCollection = ret
            Next


            Return ret
        End Get
    End Property
    Public Class Collection
        Inherits DBC_SurveyType.Collection
    End Class

End Class
Partial Public Class TreeStatus
    Inherits DBC_TreeStatus
    Implements IUniqueKey

    Public Overrides ReadOnly Property XMLGroupName As String = "TreeStatus"
    Public Overrides Property Description As String
        Get
            Return TreeStatusDescription
        End Get
        Set(value As String)
            TreeStatusDescription = value
            OnPropertyChanged("Description")
        End Set
    End Property
    Public Overrides ReadOnly Property Prefix As String = "TS"
    ''' <summary>
    ''' Tree statuses always report an empty Key, and the setter discards anything assigned.
    ''' </summary>
    Public Overrides Property Key As String
        Get
            Return ""
        End Get
        Set(value As String)
        End Set
    End Property
    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property


    Public Class Collection
        Inherits DBC_TreeStatus.Collection

        ''' <summary>
        ''' The body is empty, but the base parameterless constructor is still called implicitly.
        ''' </summary>
        Public Sub New()
        End Sub

    End Class

End Class

''' <summary>
''' A named Dictionary from FieldKeys to Field.FieldKeyDefinition that adds no members of its own.
''' </summary>
Public Class FieldKeyDictionary : Inherits Dictionary(Of FieldKeys, Field.FieldKeyDefinition)
End Class
