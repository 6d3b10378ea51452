''' <summary>
''' Wraps database record classes for settings, attributes, bat roost potential, categories, tree
''' risk zones, comments and comment types, mapping the inherited Description and Key onto each
''' record's own description or short-name field and key field and giving a short Prefix. Comment
''' stores which survey types and comment types it applies to as semicolon-separated strings, read
''' and edited one entry at a time through indexed properties that look entries up by position in
''' aEStatic.ArbStaticData lists. Comment.Collection caches filtered lists per comment type and area
''' and drops the cache whenever the collection changes. CommentType.Collection groups types by area
''' and copies additions and removals made in those groups back into itself.
''' </summary>
Public Class ArbEvolveSetting
    Inherits DBClasses.DBC_ArbEvolveSetting
    Implements IUniqueKey

    Public Overrides ReadOnly Property XMLGroupName As String = "Settings"
    ''' <summary>
    ''' Description reads and writes SettingKey, the same field as Key, so renaming a setting also
    ''' changes its Key and UniqueKey.
    ''' </summary>
    Public Overrides Property Description() As String
        Get
            Return SettingKey
        End Get

        Set(ByVal value As String)
            SettingKey = value
            OnPropertyChanged("Description")
        End Set
    End Property

    Public Overrides ReadOnly Property Prefix() As String
        Get
            Return "AT"
        End Get
    End Property
    ''' <summary>
    ''' Setting Key raises no change notification here, unlike setting Description, although both
    ''' write SettingKey.
    ''' </summary>
    Public Overrides Property Key() As String
        Get
            Return SettingKey
        End Get
        Set(ByVal value As String)
            SettingKey = value
        End Set
    End Property


    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property
    Public Property LayerName As String
    ''' <summary>
    ''' Display raises a change notification on every set, even when the value is unchanged;
    ''' LayerName is a plain auto-property and raises none.
    ''' </summary>
    Public Property Display As Boolean
        Get
            Return _Display
        End Get
        Set(value As Boolean)
            _Display = value
            OnPropertyChanged("Display")
        End Set
    End Property
    Private _Display As Boolean
    Public Class Collection
        Inherits DBClasses.DBC_ArbEvolveSetting.Collection

    End Class
End Class

Public Class Attribute
    Inherits DBClasses.DBC_Attribute
    Implements IUniqueKey

    Public Overrides ReadOnly Property XMLGroupName As String = "Attribute"
    ''' <summary>
    ''' Description maps to AttributeDescription, separate from AttributeKey, so UniqueKey follows
    ''' the description text rather than the key.
    ''' </summary>
    Public Overrides Property Description() As String
        Get
            Return AttributeDescription
        End Get

        Set(ByVal value As String)
            AttributeDescription = value
            OnPropertyChanged("Description")
        End Set
    End Property

    Public Overrides ReadOnly Property Prefix() As String
        Get
            Return "AT"
        End Get
    End Property
    Public Overrides Property Key() As String
        Get
            Return AttributeKey
        End Get
        Set(ByVal value As String)
            AttributeKey = value
        End Set
    End Property


    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property
    Public Property LayerName As String
    Public Property Display As Boolean
        Get
            Return _Display
        End Get
        Set(value As Boolean)
            _Display = value
            OnPropertyChanged("Display")
        End Set
    End Property
    Private _Display As Boolean
    Public Class Collection
        Inherits DBClasses.DBC_Attribute.Collection

    End Class
End Class

Public Class BatRoostPotential
    Inherits DBClasses.DBC_BatRoostPotential
    Implements IUniqueKey

    Public Overrides ReadOnly Property XMLGroupName As String = "BatRoost"
    ''' <summary>
    ''' Description maps to BatRoostPotentialDescription; ItemByName also accepts
    ''' BatRoostPotentialShortName.
    ''' </summary>
    Public Overrides Property Description() As String
        Get
            Return BatRoostPotentialDescription
        End Get

        Set(ByVal value As String)
            BatRoostPotentialDescription = value
            OnPropertyChanged("Description")
        End Set
    End Property

    Public Overrides ReadOnly Property Prefix() As String
        Get
            Return "Bat"
        End Get
    End Property
    Public Overrides Property Key() As String
        Get
            Return BatRoostPotentialKey
        End Get
        Set(ByVal value As String)
            BatRoostPotentialKey = value
        End Set
    End Property

    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property
    Public Class Collection
        Inherits DBClasses.DBC_BatRoostPotential.Collection
        ''' <summary>
        ''' Compares case-insensitively against either the description or the short name and returns
        ''' the first match in collection order, or Nothing if none matches; e.g. "high" finds an
        ''' item described "High". A Nothing name throws on ToLower.
        ''' </summary>
        Public Function ItemByName(ByVal name As String) As BatRoostPotential
            For Each a In Me
                If a.BatRoostPotentialDescription.ToLower = name.ToLower OrElse a.BatRoostPotentialShortName.ToLower = name.ToLower Then Return a
            Next
            Return Nothing
        End Function
    End Class
End Class

Public Class Category
    Inherits DBClasses.DBC_Category
    Implements IUniqueKey

    Public Overrides ReadOnly Property XMLGroupName As String = "Category"
    ''' <summary>
    ''' Description maps to CategoryDescription, which is also what UniqueKey returns.
    ''' </summary>
    Public Overrides Property Description() As String
        Get
            Return CategoryDescription
        End Get

        Set(ByVal value As String)
            CategoryDescription = value
            OnPropertyChanged("Description")
        End Set
    End Property

    Public Overrides ReadOnly Property Prefix() As String
        Get
            Return "Ca"
        End Get
    End Property
    Public Overrides Property Key() As String
        Get
            Return CategoryKey
        End Get
        Set(ByVal value As String)
            CategoryKey = value
        End Set
    End Property


    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property
    Public Class Collection
        Inherits DBClasses.DBC_Category.Collection

    End Class
End Class

Public Class SubCategory
    Inherits DBClasses.DBC_SubCategory
    Implements IUniqueKey

    Public Overrides ReadOnly Property XMLGroupName As String = "SubCategory"
    ''' <summary>
    ''' Description maps to SubCategoryDescription; Key stays SubCategoryKey.
    ''' </summary>
    Public Overrides Property Description() As String
        Get
            Return SubCategoryDescription
        End Get

        Set(ByVal value As String)
            SubCategoryDescription = value
            OnPropertyChanged("Description")
        End Set
    End Property

    Public Overrides ReadOnly Property Prefix() As String
        Get
            Return "sc"
        End Get
    End Property
    Public Overrides Property Key() As String
        Get
            Return SubCategoryKey
        End Get
        Set(ByVal value As String)
            SubCategoryKey = value
        End Set
    End Property


    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property
    Public Class Collection
        Inherits DBClasses.DBC_SubCategory.Collection

    End Class
End Class

Public Class TreeRiskZone
    Inherits DBClasses.DBC_TreeRiskZone
    Implements IUniqueKey
    Public Overrides ReadOnly Property XMLGroupName As String = "TreeRiskZone"
    ''' <summary>
    ''' Description maps to TreeRiskZoneShortName, so UniqueKey is the short name rather than a
    ''' longer description.
    ''' </summary>
    Public Overrides Property Description() As String
        Get
            Return TreeRiskZoneShortName
        End Get

        Set(ByVal value As String)
            TreeRiskZoneShortName = value
            OnPropertyChanged("Description")
        End Set
    End Property
    ''' <summary>
    ''' Prefix reads this shared field on each call, so assigning XML_PREFIX changes the prefix of
    ''' every TreeRiskZone instance at once.
    ''' </summary>
    Public Shared XML_PREFIX As String = "Trz"
    Public Overrides ReadOnly Property Prefix() As String
        Get
            Return XML_PREFIX
        End Get
    End Property
    Public Overrides Property Key() As String
        Get
            Return TreeRiskZoneKey
        End Get
        Set(ByVal value As String)
            TreeRiskZoneKey = value
        End Set
    End Property

    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property
    Public Class Collection
        Inherits DBClasses.DBC_TreeRiskZone.Collection

    End Class
End Class

Public Class Comment
    Inherits DBClasses.DBC_Comment

    Public Overrides ReadOnly Property XMLGroupName As String = "Comments"

    Public Overrides Property Description() As String
        Get
            Return CommentDescription
        End Get
        Set(ByVal value As String)
            CommentDescription = value
            OnPropertyChanged("Description")
        End Set
    End Property
    Public Overrides ReadOnly Property Prefix() As String
        Get
            Return "C"
        End Get
    End Property
    Public Overrides Property Key() As String
        Get
            Return CommentKey
        End Get
        Set(ByVal value As String)
            CommentKey = value
        End Set
    End Property
    ''' <summary>
    ''' Finds the first entry of CommentTypeArea.KeyComments whose key equals this comment's Key
    ''' ignoring case; an empty Key gives Nothing without searching. Setting Nothing clears Key to
    ''' "", otherwise Key takes the given entry's key.
    ''' </summary>
    Public Property KeyComment As CommentTypeArea.KeyComment
        Get
            If Key = "" Then Return Nothing
            For Each kc In CommentTypeArea.KeyComments
                If kc.Key.ToUpper = Key.ToUpper Then Return kc
            Next
            Return Nothing
        End Get
        Set(value As CommentTypeArea.KeyComment)
            If value Is Nothing Then Key = "" Else Key = value.Key
        End Set
    End Property

    ''' <summary>
    ''' Type is another name for the CommentTypes string, a semicolon-separated list of comment type
    ''' descriptions used by AppliesToCommentType and ListCommentTypes.
    ''' </summary>
    Public Property Type As String
        Get
            Return CommentTypes
        End Get
        Set(value As String)
            CommentTypes = value
        End Set
    End Property
    ''' <summary>
    ''' True when any segment of CommentTypes is exactly "A", "B", "C" or "U"; the match is
    ''' case-sensitive, so "General;B" gives True but "b" gives False.
    ''' </summary>
    Public ReadOnly Property IsCategorySpecific As Boolean
        Get
            For Each s In Me.CommentTypes.Split(";")
                Select Case s
                    Case "A", "B", "C", "U"
                        Return True
                End Select
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' An empty SurveyTypes list means the comment applies to every survey type, and a negative
    ''' index also reports True. index is a position in SurveyTypesExclFull. Both sides are wrapped
    ''' in semicolons so only whole entries match; e.g. "t1;T2" becomes ";t1;t2;", which contains
    ''' ";t2;" but not ";t;".
    ''' </summary>
    Default Public Property AppliesToSurveyType(index As Integer) As Boolean
        Get
            If SurveyTypes = "" Then Return True
            If index < 0 Then Return True
            Dim o As SurveyType = aEStatic.ArbStaticData.SurveyTypesExclFull(index)
            Return (";" & Me.SurveyTypes & ";").ToLower.Contains(";" & o.Key.ToLower & ";")
        End Get
        Set(value As Boolean)
            ' Leaving early when the state already matches avoids appending duplicate keys and
            ' raising needless notifications; it also means setting True on an empty list does
            ' nothing, since empty already reads as all.
            If Me.AppliesToSurveyType(index) = value Then Exit Property
            Dim o As SurveyType = aEStatic.ArbStaticData.SurveyTypesExclFull(index)
            If value Then
                ' Appends the lower-cased key; TrimStart drops the leading separator that would
                ' appear if the list started empty.
                Me.SurveyTypes = (Me.SurveyTypes & ";" & o.Key.ToLower).TrimStart(";")
            ElseIf Me.SurveyTypes = "" Then
                For Each a In aEStatic.ArbStaticData.SurveyTypesExclFull
                    If a.Key.ToLower <> o.Key.ToLower Then
                        Me.SurveyTypes &= a.Key.ToLower & ";"
                    End If
                Next
            Else
                ' Wraps the list in semicolons, replaces the whole entry with one separator and
                ' trims both ends; e.g. "a;B;c" minus b gives ";a;c;" and then "a;c". The whole
                ' list is lower-cased in the process.
                Me.SurveyTypes = (";" & Me.SurveyTypes & ";").ToLower.Replace(";" & o.Key.ToLower & ";", ";").TrimStart(";").TrimEnd(";")
            End If
            OnPropertyChanged("AppliesToSurveyType")
        End Set
    End Property
    Public Property AppliesToCommentType(index As Integer) As Boolean
        Get
            ' Same rules as AppliesToSurveyType, but entries are CommentType.Description values
            ' and index is a position in ArbStaticData.CommentTypes.
            If String.IsNullOrEmpty(Me.Type) Then Return True
            If index < 0 Then Return True
            Dim o As CommentType = aEStatic.ArbStaticData.CommentTypes.Item(index)
            Return (";" & Me.Type & ";").ToLower.Contains(";" & o.Description.ToLower & ";")
        End Get
        Set(value As Boolean)
            If Me.AppliesToCommentType(index) = value Then Exit Property
            Dim o As CommentType = aEStatic.ArbStaticData.CommentTypes.Item(index)
            If value Then
                Me.Type = (Me.Type & ";" & o.Description.ToLower).TrimStart(";")
            ElseIf Me.Type = "" Then
                For Each a In aEStatic.ArbStaticData.CommentTypes
                    If a.Description.ToLower <> o.Description.ToLower And a.AreaType = Me.CommentArea Then
                        Me.Type &= ";" & a.Description.ToLower
                    End If
                Next
            Else
                Me.Type = (";" & Me.Type & ";").ToLower.Replace(";" & o.Description.ToLower & ";", ";").TrimStart(";").TrimEnd(";")
            End If
            OnPropertyChanged("AppliesToCommentType")
        End Set
    End Property
    ''' <summary>
    ''' Lazily built cache behind ListCommentTypes; CT_Changed sets it back to Nothing so it is
    ''' rebuilt on the next read.
    ''' </summary>
    Private _ListCommentTypes As CommentType.Collection
    Public ReadOnly Property ListCommentTypes As CommentType.Collection
        Get
            ' The result follows the order of ArbStaticData.CommentTypes, not the stored string;
            ' Exit For adds each static type at most once even if its description appears twice in
            ' CommentTypes. Matching ignores case.
            If _ListCommentTypes Is Nothing Then
                _ListCommentTypes = New CommentType.Collection
                For Each t In aEStatic.ArbStaticData.CommentTypes
                    For Each ct In CommentTypes.Split(";")
                        If t.CommentTypeDescription.ToLower = ct.ToLower Then
                            _ListCommentTypes.Add(t)
                            Exit For
                        End If
                    Next
                Next
            End If
            Return _ListCommentTypes
        End Get
    End Property
    ''' <summary>
    ''' Listens to this comment's own notifications: a "CommentTypes" change drops the cached list
    ''' and announces ListCommentTypes so bound views read the rebuilt list.
    ''' </summary>
    Private Sub CT_Changed(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles Me.PropertyChanged
        If e.PropertyName = "CommentTypes" Then
            _ListCommentTypes = Nothing
            OnPropertyChanged("ListCommentTypes")
        End If
    End Sub
    ''' <summary>
    ''' New comments start in the General area.
    ''' </summary>
    Private _CommentArea As CommentAreas = CommentAreas.General
    Public Property CommentArea As CommentAreas
        Get
            Return _CommentArea
        End Get
        Set(value As CommentAreas)
            If _CommentArea = value Then Exit Property
            _CommentArea = value
            OnPropertyChanged("CommentArea")
        End Set
    End Property
    ''' <summary>
    ''' The string form of CommentArea; "" or "General" select General, anything else goes through
    ''' Enum.Parse, which is case-sensitive here and throws ArgumentException for an unknown name.
    ''' The setter raises no notification.
    ''' </summary>
    Public Property Area() As String
        Get
            Return _CommentArea.ToString
        End Get
        Set(ByVal value As String)
            If value = "" OrElse value = "General" Then
                _CommentArea = CommentAreas.General
            Else
                _CommentArea = System.Enum.Parse(GetType(CommentAreas), value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Exact area match, used by Collection.CommentsByType to filter comments.
    ''' </summary>
    Function AppliesToCommentArea(area As CommentAreas) As Boolean
        Return CommentArea = area
    End Function

    Enum CommentAreas
        General
        Risk
        Inspection
        Works
    End Enum
    Public Class Collection
        Inherits DBClasses.DBC_Comment.Collection
        ''' <summary>
        ''' Case-insensitive key match returning the first comment found, or Nothing; a Nothing key
        ''' throws on ToUpper.
        ''' </summary>
        Public Function CommentByKey(key As String) As Comment
            For Each c In Me
                If c.CommentKey.ToUpper = key.ToUpper Then Return c
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Return all the commments of a given type (and area)
        ''' records a list of each type and area, so if called again then the same list is returned
        ''' </summary>
        Public Function CommentsByType(type As CommentType, area As CommentAreas) As Comment.Collection
            ' Cache entries match the type by reference (Is), so a different CommentType instance
            ' with the same description gets its own entry; Nothing is a valid type and means no
            ' type filter.
            For Each cc As ByType In CommentsByTypes
                If cc.Type Is type AndAlso cc.Area = area Then
                    Return cc.Comments
                End If
            Next
            'OK, not listed already
            Dim l As New Comment.Collection
            ' A comment is kept when its area matches and either no type is given, the type is
            ' "All", the comment lists no types, or its list contains the type's description as a
            ' whole semicolon-delimited entry, ignoring case.
            For Each c As Comment In Me
                If c.AppliesToCommentArea(area) Then
                    If type IsNot Nothing AndAlso type.CommentTypeDescription <> "All" AndAlso Not String.IsNullOrEmpty(c.CommentTypes) Then
                        If Not (";" & c.CommentTypes.ToLower & ";").Contains(";" & type.Description.ToLower & ";") Then
                            Continue For
                        End If
                    End If
                    l.Add(c)
                End If
            Next
            'Check list again as may have been added while reading the comments
            For Each cc As ByType In CommentsByTypes
                If cc.Type Is type AndAlso cc.Area = area Then
                    Return cc.Comments
                End If
            Next
            ' The stored list is the same object handed back, so callers that modify it also
            ' modify what later calls return.
            CommentsByTypes.Add(New ByType With {.Type = type, .Area = area, .Comments = l})
            Return l
        End Function
        Private _CommentsByTypes As New List(Of ByType)
        ''' <summary>
        ''' Any add, remove or reset on the collection discards every cached list; edits to a
        ''' comment's own properties do not, so cached results can go stale until the collection
        ''' itself changes.
        ''' </summary>
        Private Sub Collection_CollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs) Handles MyBase.CollectionChanged
            _CommentsByTypes = New List(Of ByType)
        End Sub

        Private Property CommentsByTypes() As List(Of ByType)
            Get
                Return _CommentsByTypes
            End Get
            Set(value As List(Of ByType))
                _CommentsByTypes = value
            End Set
        End Property
        ''' <summary>
        ''' One cache entry: the comment type and area used as the lookup key and the filtered
        ''' comments for them.
        ''' </summary>
        Private Class ByType
            Public Property Type() As CommentType
            Public Property Area As CommentAreas
            Public Property Comments As Comment.Collection
        End Class
    End Class

#Region "Constructors"
    Public Sub New()
    End Sub

#End Region
End Class

Public Class CommentType
    Inherits DBClasses.DBC_CommentType
    Implements IUniqueKey
    Public Overrides ReadOnly Property XMLGroupName As String = "CommentTypes"
    ''' <summary>
    ''' Description maps to CommentTypeDescription, which is what Comment stores in its CommentTypes
    ''' list and what Collection.Contains compares.
    ''' </summary>
    Public Overrides Property Description() As String
        Get
            Return CommentTypeDescription
        End Get
        Set(ByVal value As String)
            CommentTypeDescription = value
            OnPropertyChanged("Description")
        End Set
    End Property
    ''' <summary>
    ''' Per-instance backing value for Prefix, initialised to "CT".
    ''' </summary>
    Private _Prefix As String = "CT"
    Public Overrides ReadOnly Property Prefix() As String
        Get
            Return _Prefix
        End Get
    End Property
    Public Overrides Property Key() As String
        Get
            Return CommentTypeKey
        End Get
        Set(ByVal value As String)
            CommentTypeKey = value
        End Set
    End Property
    ''' <summary>
    ''' The command that handles the selection in the schema
    ''' </summary>
    Public Property SelectCommand As RelayCommand = New RelayCommand(AddressOf OnSelect)
    ''' <summary>
    ''' The action that manages the click
    ''' </summary>
    Private Sub OnSelect()
        RaiseEvent Selected(Me, New EventArgs)
    End Sub
    ''' <summary>
    ''' Raised when the associated item is selected from the schema 
    ''' </summary>
    Public Event Selected(sender As Object, e As EventArgs)
    ''' <summary>
    ''' Uses the short name when it is non-empty, otherwise the full description; Display is derived
    ''' from this text.
    ''' </summary>
    Public Overloads Overrides Function ToString() As String
        If CommentTypeShortName > "" Then Return CommentTypeShortName
        Return CommentTypeDescription
    End Function
    ''' <summary>
    ''' Joins Area and Description with a tab, so the same description under two areas gives two
    ''' distinct keys.
    ''' </summary>
    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Area & vbTab & Description
        End Get
    End Property

    ''' <summary>
    ''' Drops a leading "TRAQ " (five characters) from the display text; e.g. "TRAQ Target" shows as
    ''' "Target", and other text is unchanged.
    ''' </summary>
    Public ReadOnly Property Display As String
        Get
            If ToString().StartsWith("TRAQ ") Then
                Return ToString().Substring(5)
            Else
                Return ToString()
            End If
        End Get
    End Property

    Private _IsSelected As Boolean

    ''' <summary>
    ''' Selection flag raising a change notification on every set.
    ''' </summary>
    Public Property IsSelected As Boolean
        Get
            Return _IsSelected
        End Get
        Set(value As Boolean)
            _IsSelected = value
            OnPropertyChanged("IsSelected")
        End Set
    End Property
    ''' <summary>
    ''' Maps the stored CommentArea string to the enum with a case-sensitive exact match; empty or
    ''' unrecognised text reads as General. The setter writes the matching name back.
    ''' </summary>
    Public Property AreaType As Comment.CommentAreas
        Get
            Select Case CommentArea
                Case "Risk"
                    Return Comment.CommentAreas.Risk
                Case "Inspection"
                    Return Comment.CommentAreas.Inspection
                Case "Works"
                    Return Comment.CommentAreas.Works
                Case Else
                    Return Comment.CommentAreas.General
            End Select
        End Get
        Set(value As Comment.CommentAreas)
            Select Case value
                Case Comment.CommentAreas.General
                    CommentArea = "General"
                Case Comment.CommentAreas.Inspection
                    CommentArea = "Inspection"
                Case Comment.CommentAreas.Works
                    CommentArea = "Works"
                Case Comment.CommentAreas.Risk
                    CommentArea = "Risk"
            End Select
        End Set
    End Property
    ''' <summary>
    ''' Area reads and writes the CommentArea string directly and notifies "Area" only, not
    ''' AreaType.
    ''' </summary>
    Public Property Area() As String
        Get
            Return Me.CommentArea
        End Get
        Set(ByVal value As String)
            CommentArea = value
            OnPropertyChanged("Area")
        End Set
    End Property
    Public Class Collection
        Inherits DBClasses.DBC_CommentType.Collection
        ''' <summary>
        ''' Case-insensitive lookup by description; the Areas handler calls MyBase.Contains to reach
        ''' the item-based check instead of this string overload.
        ''' </summary>
        Public Function Contains(value As String) As Boolean
            For Each o In Me
                If o.CommentTypeDescription.ToLower = value.ToLower Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' Builds new groups on every read, keyed by lower-cased area so "Risk" and "risk" share
        ''' one group named after the first spelling met. Types keep this collection's order within
        ''' each group.
        ''' </summary>
        Public ReadOnly Property Areas As CommentTypeArea()
            Get
                Dim d As New Dictionary(Of String, CommentTypeArea)
                For Each o As CommentType In Me
                    If Not d.ContainsKey(o.CommentArea.ToLower) Then
                        d.Add(o.CommentArea.ToLower, New CommentTypeArea(o.CommentArea))
                    End If
                    d(o.CommentArea.ToLower).CommentTypes.Add(o)
                Next
                For Each v In d.Values
                    ' Items added to or removed from a group's CommentTypes are copied into this
                    ' collection, skipping ones already present or absent. Changes made here later
                    ' are not pushed into groups returned earlier.
                    AddHandler v.CommentTypes.CollectionChanged, Sub(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
                                                                     If e.NewItems IsNot Nothing Then
                                                                         For Each item As CommentType In e.NewItems
                                                                             If Not MyBase.Contains(item) Then
                                                                                 Me.Add(item)
                                                                             End If
                                                                         Next
                                                                     End If
                                                                     If e.OldItems IsNot Nothing Then
                                                                         For Each item As CommentType In e.OldItems
                                                                             If MyBase.Contains(item) Then
                                                                                 Me.Remove(item)
                                                                             End If
                                                                         Next
                                                                     End If
                                                                 End Sub
                Next
                Return d.Values.ToArray
            End Get
        End Property
        ''' <summary>
        ''' Returns a new, unlinked collection on each call, filtered through AreaType so
        ''' unrecognised area text counts as General; adding to the result does not change this
        ''' collection.
        ''' </summary>
        Default Public ReadOnly Property ByArea(area As Comment.CommentAreas) As CommentType.Collection
            Get
                Dim l As New CommentType.Collection
                For Each o In Me
                    If o.AreaType = area Then
                        l.Add(o)
                    End If
                Next
                Return l
            End Get
        End Property

        Public Sub New()
        End Sub
    End Class
End Class
