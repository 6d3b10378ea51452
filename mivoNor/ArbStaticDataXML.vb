''' <summary>
''' Wraps lookup records for XML storage. Each class fixes its XML group name and key prefix, maps
''' the inherited Description and Key onto its own fields or blanks them, and supplies an IUniqueKey
''' string. TreeSubType works out its shape from CADMetaData, a semicolon-separated list of commands
''' with comma-separated arguments, and parses that list again on every property read.
''' LayerTranslation turns a comma-separated RGB string into colours. Whenever a layer description
''' changes, it asks the shared LayerTranslations collection to flag case-insensitive duplicates.
''' The three check classes have no description or key of their own: they link to other lookup items
''' through ReferenceValue fields and build their unique key from the linked IDs.
''' </summary>
Public Class TreeSubType
    Inherits DBClasses.DBC_TreeSubType
    Implements IUniqueKey

    Overrides ReadOnly Property XMLGroupName As String = "TreeSubType"
    Public Overrides Property Description As String
        Get
            Return TreeSubTypeDescription
        End Get
        Set(value As String)
            TreeSubTypeDescription = value
        End Set
    End Property
    Public Overrides Property Key As String
        Get
            Return TreeSubTypeKey
        End Get
        Set(value As String)
            TreeSubTypeKey = value
        End Set
    End Property
    Public Overrides ReadOnly Property Prefix As String = "TST"

    Public Property AppliesToTypes As String()
    ''' <summary>
    ''' The first segment that exactly equals Open or Closed, ignoring case, decides the result.
    ''' With neither present the shape counts as closed, so "Line,0,0,1,1" is closed and
    ''' "Open;Closed" is open.
    ''' </summary>
    Public ReadOnly Property IsClosedShape As Boolean
        Get
            For Each cmd In CADMetaData.Split(";")
                If cmd.ToLower = "Open".ToLower Then Return False
                If cmd.ToLower = "Closed".ToLower Then Return True
            Next
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Uses the same first-match rule as IsClosedShape but defaults to False: "PolyCurve" gives
    ''' True, "PolyLine;PolyCurve" gives False, and no marker gives False.
    ''' </summary>
    Public ReadOnly Property IsCurve As Boolean
        Get
            For Each cmd In CADMetaData.Split(";")
                If cmd.ToLower = "PolyLine".ToLower Then Return False
                If cmd.ToLower = "PolyCurve".ToLower Then Return True
            Next
            Return False
        End Get
    End Property
    ''' <summary>
    ''' True when any segment starts with Line, L, Point or P followed by a comma, ignoring case.
    ''' The comma keeps a segment such as "PolyLine" from matching the "P" prefix.
    ''' </summary>
    Public ReadOnly Property HasPoints As Boolean
        Get
            For Each cmd In CADMetaData.Split(";")
                If cmd.ToLower.StartsWith("Line,".ToLower) Then Return True
                If cmd.ToLower.StartsWith("L,".ToLower) Then Return True
                If cmd.ToLower.StartsWith("Point,".ToLower) Then Return True
                If cmd.ToLower.StartsWith("P,".ToLower) Then Return True
            Next
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Unlike HasPoints, circle commands count here and point commands do not.
    ''' </summary>
    Public ReadOnly Property HasLines As Boolean
        Get
            For Each cmd In CADMetaData.Split(";")
                If cmd.ToLower.StartsWith("Line,".ToLower) Then Return True
                If cmd.ToLower.StartsWith("L,".ToLower) Then Return True
                If cmd.ToLower.StartsWith("Circle,".ToLower) Then Return True
                If cmd.ToLower.StartsWith("C,".ToLower) Then Return True
            Next
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Builds a fresh list on each read, so changes to the returned list never reach CADMetaData.
    ''' Arguments 1 to 4 are the two end points and rely on implicit string-to-Double conversion:
    ''' "L,0,0,10,5" gives a line from (0,0) to (10,5).
    ''' </summary>
    Public ReadOnly Property Lines As List(Of LocationLine)
        Get
            Dim l As New List(Of LocationLine)

            For Each cmd In CADMetaData.Split(";")
                If cmd.ToLower.StartsWith("Line,".ToLower) Or cmd.ToLower.StartsWith("L,".ToLower) Then
                    Dim p = cmd.Split(",")
                    l.Add(New LocationLine With {.Point1 = New Windows.Point(p(1), p(2)), .Point2 = New Windows.Point(p(3), p(4))})
                End If
            Next
            Return l
        End Get
    End Property
    ''' <summary>
    ''' Argument 1 is the radius and arguments 2 and 3 are an optional centre. "C,5" splits into two
    ''' parts and centres at the origin, while "Circle,5,1,2" centres at (1,2) with radius 5.
    ''' </summary>
    Public ReadOnly Property Circles As List(Of LocationCircle)
        Get
            Dim l As New List(Of LocationCircle)

            For Each cmd In CADMetaData.Split(";")
                If cmd.ToLower.StartsWith("Circle,".ToLower) Or cmd.ToLower.StartsWith("C,".ToLower) Then
                    Dim p = cmd.Split(",")
                    If p.Length <= 2 Then
                        l.Add(New LocationCircle With {.Point1 = New Windows.Point(0, 0), .Radius = p(1)})
                    Else
                        l.Add(New LocationCircle With {.Point1 = New Windows.Point(p(2), p(3)), .Radius = p(1)})
                    End If
                End If
            Next
            Return l
        End Get
    End Property
    Public Class Collection
        Inherits DBClasses.DBC_TreeSubType.Collection

    End Class

    ''' <summary>
    ''' The key comes from the description, so two subtypes with equal descriptions share one unique
    ''' key even when their Key values differ.
    ''' </summary>
    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property
End Class
Public Class WaterDemand
    Inherits DBClasses.DBC_WaterDemand
    Implements IUniqueKey

    Overrides ReadOnly Property XMLGroupName As String = "WaterDemand"
    Public Overrides Property Description As String
        Get
            Return WaterDemandDescription
        End Get
        Set(value As String)
            WaterDemandDescription = value
        End Set
    End Property
    Public Overrides Property Key As String
        Get
            Return WaterDemandKey
        End Get
        Set(value As String)
            WaterDemandKey = value
        End Set
    End Property
    Public Overrides ReadOnly Property Prefix As String = "WD"

    ''' <summary>
    ''' As with TreeSubType, the unique key is the description rather than Key.
    ''' </summary>
    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property

    Public Class Collection
        Inherits DBClasses.DBC_WaterDemand.Collection

    End Class

End Class
Public Class LayerTranslation
    Inherits IQStaticItem
    Implements IUniqueKey

    Public Overrides ReadOnly Property XMLGroupName As String = "LayerTranslations"
    Public Overrides ReadOnly Property XMLKey As String = "aEName"
    Private _Description As String
    ''' <summary>
    ''' The setter rescans the whole shared LayerTranslations collection, not just the collection
    ''' holding this item. Set SuspendDuplicateChecks on it during bulk edits to avoid a scan per
    ''' assignment.
    ''' </summary>
    Public Overrides Property Description As String
        Get
            Return _Description
        End Get
        Set(value As String)
            _Description = value
            OnPropertyChanged("Description")
            aEStatic.ArbStaticData.LayerTranslations.CheckDuplicates()
        End Set
    End Property
    Public Overrides Property Key As String
    Public Property RGB As String
    Public Property LineWeight As String
    Public Property LineType As String
    Public Overrides ReadOnly Property Prefix As String
        Get
            Return "LT"
        End Get
    End Property
    ''' <summary>
    ''' Only these four descriptions are kept out of saving. Any other description, including
    ''' Nothing, returns False.
    ''' </summary>
    Public Overrides ReadOnly Property DoNotSave As Boolean
        Get
            Select Case Description
                Case "arbEvolve Selected Tree"
                    Return True
                Case "arbEvolve Reference Points"
                    Return True
                Case "arbEvolve Selected"
                    Return True
                Case "arbEvolve Grid"
                    Return True
            End Select
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Also serves as the "nothing stored" marker for Colour: an empty RGB means this colour, and
    ''' assigning this colour empties RGB.
    ''' </summary>
    Public Property DefaultColour As Drawing.Color = System.Drawing.Color.Black
    ''' <summary>
    ''' RGB holds decimal "R,G,B", so "34,139,34" reads back as those channels with full alpha.
    ''' Assigning, say, pure red stores "255,0,0". Because a value equal to DefaultColour is stored
    ''' as an empty string, the layer keeps following the default. Alpha is not stored in either
    ''' direction.
    ''' </summary>
    Public Property Colour As Drawing.Color
        Get
            If Not String.IsNullOrEmpty(RGB) Then
                Dim Chips() = Split(RGB, ",")
                Dim R = CInt(Chips(0))
                Dim G = CInt(Chips(1))
                Dim B = CInt(Chips(2))
                Return Drawing.Color.FromArgb(R, G, B)
            Else
                Return DefaultColour
            End If
        End Get
        Set(value As Drawing.Color)
            If value = DefaultColour Then
                RGB = ""
            Else
                RGB = value.R.ToString & "," & value.G.ToString & "," & value.B.ToString
            End If
            OnPropertyChanged("Colour")
        End Set
    End Property
    ''' <summary>
    ''' Routes through Colour so both colour types share one RGB string. Reading rebuilds the colour
    ''' on every call. Setting raises the change notification for Colour only, not for Colour2.
    ''' </summary>
    Public Property Colour2 As Windows.Media.Color
        Get
            Return Windows.Media.Color.FromRgb(Colour.R, Colour.G, Colour.B)
        End Get
        Set(value As Windows.Media.Color)
            Colour = Drawing.Color.FromArgb(value.R, value.G, value.B)
        End Set
    End Property

    Public Class Collection
        Inherits IQStaticItem.Collection(Of LayerTranslation)
        ''' <summary>
        ''' Lets a caller skip CheckDuplicates while making many changes; the flag is never reset
        ''' here, so the caller must clear it and call CheckDuplicates afterwards.
        ''' </summary>
        Public Property SuspendDuplicateChecks As Boolean
        ''' <summary>
        ''' Each layer is compared only with the layers before it in index order. The first of a
        ''' group of equal descriptions stays unwarned, and each later one names the key of the
        ''' earliest match. Example: LT1 "Trees", LT2 "Grid", LT3 "TREES" gives LT3 "#same as LT1"
        ''' and clears the other two. Cost grows with the square of the count.
        ''' </summary>
        Public Sub CheckDuplicates()
            If SuspendDuplicateChecks Then Exit Sub
            For Each lay In Me
                Dim DupKey = ""
                For i = 0 To Me.IndexOf(lay) - 1
                    Dim lay2 = Me(i)
                    If Not lay Is lay2 Then
                        If lay.Description.ToLower = lay2.Description.ToLower Then
                            DupKey = lay2.Key
                            Exit For
                        End If
                    End If
                Next
                ' This is a string comparison, true for any non-empty DupKey.
                If DupKey > "" Then
                    lay.DuplicateLayerWarning = "#same as " & DupKey
                Else
                    lay.DuplicateLayerWarning = ""
                End If
            Next

        End Sub
    End Class

    Private _DuplicateLayerWarning As String
    Public Property DuplicateLayerWarning As String
        Get
            Return _DuplicateLayerWarning
        End Get
        Set(value As String)
            ' Returning early on an equal value stops every CheckDuplicates pass from raising
            ' PropertyChanged for layers whose warning did not change.
            If _DuplicateLayerWarning = value Then Exit Property
            _DuplicateLayerWarning = value
            OnPropertyChanged("DuplicateLayerWarning")
        End Set
    End Property

    ''' <summary>
    ''' Unlike TreeSubType, layers are unique by Key rather than description.
    ''' </summary>
    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Key
        End Get
    End Property
End Class
Public Class RPAStep
    Inherits IQStaticItem
    Implements IUniqueKey

    Public Overrides ReadOnly Property XMLGroupName As String = "RPAStep"
    Public Overrides Property Description As String
    Public Overrides Property Key As String
    Public Overrides ReadOnly Property Prefix As String
        Get
            Return "RPAS"
        End Get
    End Property

    Public Property RangeFrom As Double
    Public Property RangeTo As Double
    Public Property RangeOutput As Double

    ''' <summary>
    ''' Built from the text form of RangeFrom, so two steps starting at the same value share a key.
    ''' </summary>
    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return RangeFrom.ToString
        End Get
    End Property

    Public Class Collection
        Inherits IQStaticItem.Collection(Of RPAStep)

        ''' <summary>
        ''' Reorders the items in place by ascending RangeTo and keeps the same collection instance.
        ''' OrderBy buffers every item once enumeration starts, so the Remove and Insert inside the
        ''' loop do not disturb the sorted sequence. Items with equal RangeTo keep their existing
        ''' relative order. Example: RangeTo 10, 5, 20 moves the 5 to index 0, giving 5, 10, 20; the
        ''' other two are already in place.
        ''' </summary>
        Public Sub Sort()
            Dim l = Me.OrderBy(Function(item) item.RangeTo)
            Dim i = 0
            For Each rpas In l
                If Not Me.IndexOf(rpas) = i Then
                    Me.Remove(rpas)
                    Me.Insert(i, rpas)
                End If
                i = i + 1
            Next


        End Sub
    End Class

End Class
Public Class QVCCheck
    Inherits DBClasses.DBC_QVCCheck
    Implements IUniqueKey

    Overrides ReadOnly Property XMLGroupName As String = "QVCChecks"
    ''' <summary>
    ''' Description and Key always read as empty and discard assignments; identity comes from
    ''' UniqueKey instead.
    ''' </summary>
    Public Overrides Property Description As String
        Get
            Return ""
        End Get
        Set(value As String)
        End Set
    End Property
    Public Overrides ReadOnly Property Prefix As String
        Get
            Return "QVC"
        End Get
    End Property
    Public Overrides Property Key As String
        Get
            Return ""
        End Get
        Set(value As String)
        End Set
    End Property
    ''' <summary>
    ''' Field initialisers run at construction, so each QVCCheck reads
    ''' aEStatic.ArbStaticData.CulturalValues when it is created. The field name given here is the
    ''' CulturalValueID used by UniqueKey.
    ''' </summary>
    Private _CulturalValue As New IQItem.ReferenceValue(Of CulturalValue)(Me, aEStatic.ArbStaticData.CulturalValues, "CulturalValueID")
    Public Property CulturalValue As CulturalValue
        Get
            ' The string argument names the property being read or set, and each reference
            ' property repeats this pattern with its own name.
            Return _CulturalValue.Value("CulturalValue")
        End Get
        Set(value As CulturalValue)
            _CulturalValue.SetValue(value, "CulturalValue")
        End Set
    End Property
    Private _LandscapeValue As New IQItem.ReferenceValue(Of LandscapeValue)(Me, aEStatic.ArbStaticData.LandscapeValues, "LandscapeValueID")
    Public Property LandscapeValue As LandscapeValue
        Get
            Return _LandscapeValue.Value("LandscapeValue")
        End Get
        Set(value As LandscapeValue)
            _LandscapeValue.SetValue(value, "LandscapeValue")
        End Set
    End Property
    Private _quality As New IQItem.ReferenceValue(Of Quality)(Me, aEStatic.ArbStaticData.Qualities, "QualityID")
    Public Property Quality As Quality
        Get
            Return _quality.Value("Quality")
        End Get
        Set(value As Quality)
            _quality.SetValue(value, "Quality")
        End Set
    End Property
    Private _subCategory As New IQItem.ReferenceValue(Of SubCategory)(Me, aEStatic.ArbStaticData.SubCategories, "SubCategoryID")
    Public Property SubCategory As SubCategory
        Get
            Return _subCategory.Value("SubCategory")
        End Get
        Set(value As SubCategory)
            _subCategory.SetValue(value, "SubCategory")
        End Set
    End Property


    Public Class Collection
        Inherits DBClasses.DBC_QVCCheck.Collection

    End Class

    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            ' Joins the four IDs with hyphens in fixed order, so IDs 3, 1, 2 and 4 give "3-1-2-4".
            ' Reordering the parts would change every existing key.
            Return CulturalValueID.ToString & "-" & LandscapeValueID.ToString & "-" & QualityID.ToString & "-" & SubCategoryID.ToString
        End Get
    End Property
End Class
Public Class PSVCheck
    Inherits DBClasses.DBC_PSVCheck
    Implements IUniqueKey

    Overrides ReadOnly Property XMLGroupName As String = "PSVChecks"
    ''' <summary>
    ''' As in QVCCheck, Description and Key always read as empty and ignore assignments.
    ''' </summary>
    Public Overrides Property Description As String
        Get
            Return ""
        End Get
        Set(value As String)
        End Set
    End Property
    Public Overrides ReadOnly Property Prefix As String = "PSV"
    Public Overrides Property Key As String
        Get
            Return ""
        End Get
        Set(value As String)
        End Set
    End Property
    ''' <summary>
    ''' Like the other reference fields, this reads its lookup collection from
    ''' aEStatic.ArbStaticData when the PSVCheck is constructed.
    ''' </summary>
    Private _Physiology As New IQItem.ReferenceValue(Of Physiology)(Me, aEStatic.ArbStaticData.Physiologies, "PhysiologyID")
    Public Property Physiology As Physiology
        Get
            Return _Physiology.Value("Physiology")
        End Get
        Set(value As Physiology)
            _Physiology.SetValue(value, "Physiology")
        End Set
    End Property
    Private _quality As New IQItem.ReferenceValue(Of Quality)(Me, aEStatic.ArbStaticData.Qualities, "QualityID")
    Public Property Quality As Quality
        Get
            Return _quality.Value("Quality")
        End Get
        Set(value As Quality)
            _quality.SetValue(value, "Quality")
        End Set
    End Property
    Private _Structural As New IQItem.ReferenceValue(Of Structural)(Me, aEStatic.ArbStaticData.Structurals, "StructuralID")
    Public Property Structural As Structural
        Get
            Return _Structural.Value("Structural")
        End Get
        Set(value As Structural)
            _Structural.SetValue(value, "Structural")
        End Set
    End Property
    Private _LandscapeValue As New IQItem.ReferenceValue(Of LandscapeValue)(Me, aEStatic.ArbStaticData.LandscapeValues, "LandscapeValueID")
    Public Property LandscapeValue As LandscapeValue
        Get
            Return _LandscapeValue.Value("LandscapeValue")
        End Get
        Set(value As LandscapeValue)
            _LandscapeValue.SetValue(value, "LandscapeValue")
        End Set
    End Property

    Public Class Collection
        Inherits DBClasses.DBC_PSVCheck.Collection

    End Class

    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            ' The key order is physiology, quality, structural, then landscape value; for example
            ' 2, 5, 1 and 3 give "2-5-1-3".
            Return PhysiologyID.ToString & "-" & QualityID.ToString & "-" & StructuralID.ToString & "-" & LandscapeValueID.ToString
        End Get
    End Property
End Class
Public Class QVPCheck
    Inherits DBClasses.DBC_QVPCheck
    Implements IUniqueKey

    Overrides ReadOnly Property XMLGroupName As String = "QVPChecks"
    ''' <summary>
    ''' Description and Key always read as empty and ignore assignments, leaving UniqueKey as the
    ''' identity.
    ''' </summary>
    Public Overrides Property Description As String
        Get
            Return ""
        End Get
        Set(value As String)
        End Set
    End Property
    Public Overrides ReadOnly Property Prefix As String = "QVP"
    Public Overrides Property Key As String
        Get
            Return ""
        End Get
        Set(value As String)
        End Set
    End Property

    ''' <summary>
    ''' The five reference fields below each read their lookup collection from
    ''' aEStatic.ArbStaticData when the QVPCheck is constructed.
    ''' </summary>
    Private _Category As New IQItem.ReferenceValue(Of Category)(Me, aEStatic.ArbStaticData.Categories, "CategoryID")
    Public Property Category As Category
        Get
            Return _Category.Value("Category")
        End Get
        Set(value As Category)
            _Category.SetValue(value, "Category")
        End Set
    End Property
    Private _Age As New IQItem.ReferenceValue(Of Age)(Me, aEStatic.ArbStaticData.Ages, "AgeID")
    Public Property Age As Age
        Get
            Return _Age.Value("Age")
        End Get
        Set(value As Age)
            _Age.SetValue(value, "Age")
        End Set
    End Property
    Private _Potential As New IQItem.ReferenceValue(Of Potential)(Me, aEStatic.ArbStaticData.Potentials, "PotentialID")
    Public Property Potential As Potential
        Get
            Return _Potential.Value("Potential")
        End Get
        Set(value As Potential)
            _Potential.SetValue(value, "Potential")
        End Set
    End Property
    Private _quality As New IQItem.ReferenceValue(Of Quality)(Me, aEStatic.ArbStaticData.Qualities, "QualityID")
    Public Property Quality As Quality
        Get
            Return _quality.Value("Quality")
        End Get
        Set(value As Quality)
            _quality.SetValue(value, "Quality")
        End Set
    End Property
    Private _LandscapeValue As New IQItem.ReferenceValue(Of LandscapeValue)(Me, aEStatic.ArbStaticData.LandscapeValues, "LandscapeValueID")
    Public Property LandscapeValue As LandscapeValue
        Get
            Return _LandscapeValue.Value("LandscapeValue")
        End Get
        Set(value As LandscapeValue)
            _LandscapeValue.SetValue(value, "LandscapeValue")
        End Set
    End Property

    Public Class Collection
        Inherits DBClasses.DBC_QVPCheck.Collection

    End Class

    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            ' Joins five IDs in fixed order, so category 1, age 2, potential 3, quality 4 and
            ' landscape value 5 give "1-2-3-4-5".
            Return CategoryID.ToString & "-" & AgeID.ToString & "-" & PotentialID.ToString & "-" & QualityID.ToString & "-" & LandscapeValueID.ToString
        End Get
    End Property
End Class
