' Holds one recorded position of a tree, either as grid easting and northing (LocationX,
' LocationY) with optional WGS84 latitude, longitude and altitude, or as a distance with direction
' texts. Derived flags such as IsXYSet and IsFromToNotSet drive the Summary text and the
' collection's test for whether a new row holds data. A zero coordinate counts as unset
' throughout. The shared constructor registers each base property with the names of the derived
' properties built from it. The nested Collection holds the locations of a tree, tests
' completeness against the tree's number range, and keeps label offsets per tree number with a
' single undo slot.
Imports System.ComponentModel
Imports System.Windows
Imports what3words.dotnet.wrapper
Imports devDept.Geometry
Imports System.Device.Location

Public Class TreeLocation
    Inherits DBClasses.DBC_TreeLocation
    ''' <summary>
    ''' Created on the first OSGridRef read and reused after that.
    ''' </summary>
    Private osgConv As NMEA2OSG

    Public Sub New()
        MyBase.New(Nothing)
    End Sub

    Shared Sub New()
        ' Runs once for the type, and each call pairs a base property with the derived properties
        ' whose values depend on it, e.g. LocationX with Summary, IsXYSet and IsXYNotSet.
        IQItem.AddLink(New StackFrame, "LocationX", {"Summary", "IsXYSet", "IsXYNotSet"})
        IQItem.AddLink(New StackFrame, "LocationY", {"Summary", "IsXYSet", "IsXYNotSet"})
        IQItem.AddLink(New StackFrame, "Direction", {"Summary", "IsFromToNotSet"})
        IQItem.AddLink(New StackFrame, "Distance", {"Summary", "IsFromToNotSet"})
        IQItem.AddLink(New StackFrame, "DirectionFrom", {"Summary", "IsFromToNotSet"})
        IQItem.AddLink(New StackFrame, "TreeNo", {"Summary", "TreeNoID"})
    End Sub

    Public Sub Clear()
        ' Zero is the unset value, so after this IsXYNotSet is true, and its notice is raised here
        ' explicitly.
        Me.LocationX = 0
        Me.LocationY = 0
        OnPropertyChanged("IsXYNotSet")
    End Sub

    Private _IsNotUsed As Boolean
    Public Sub SetLocation(pos As Point3D, gps As Point3D)
        ' Writes the backing fields and raises each notice itself. A null pos skips everything,
        ' but when pos is given gps must not be null; gps.X is taken as latitude, Y as longitude
        ' and Z as altitude.
        If pos Is Nothing Then Exit Sub
        _LocationX = pos.X
        _LocationY = pos.Y
        _LatitudeWGS84 = gps.X
        _LongitudeWGS84 = gps.Y
        _AltitudeWGS84 = gps.Z
        OnPropertyChanged("LocationX")
        OnPropertyChanged("LocationY")
        OnPropertyChanged("LatitudeWGS84")
        OnPropertyChanged("LongitudeWGS84")
        OnPropertyChanged("AltitudeWGS84")
    End Sub

    Public Property LocationXInput As Double?
        Get
            ' Maps the stored 0 to Nothing so an input box shows empty for an unset coordinate;
            ' setting Nothing stores 0 again, and setting 12.5 stores 12.5.
            If LocationX = 0 Then Return Nothing
            Return LocationX
        End Get
        Set(value As Double?)
            If value Is Nothing Then
                LocationX = 0
            Else
                LocationX = value
            End If
            OnPropertyChanged("LocationXInput")
        End Set
    End Property

    Public Property LocationYInput As Double?
        Get
            If LocationY = 0 Then Return Nothing
            Return LocationY
        End Get
        Set(value As Double?)
            If value Is Nothing Then
                LocationY = 0
            Else
                LocationY = value
            End If
            OnPropertyChanged("LocationYInput")
        End Set
    End Property

    Public ReadOnly Property IsXYSet As Boolean
        Get
            ' Either coordinate being nonzero counts as set, e.g. X = 0 and Y = 5 gives True.
            If LocationX.HasValue AndAlso LocationX.Value <> 0 Then Return True
            If LocationY.HasValue AndAlso LocationY.Value <> 0 Then Return True
            Return False
        End Get
    End Property

    Public ReadOnly Property IsXYNotSet As Boolean
        Get
            Return Not IsXYSet
        End Get
    End Property

    Public ReadOnly Property IsWGS84Set As Boolean
        Get
            ' Same rule as IsXYSet; altitude plays no part.
            If LatitudeWGS84.HasValue AndAlso LatitudeWGS84.Value <> 0 Then Return True
            If LongitudeWGS84.HasValue AndAlso LongitudeWGS84.Value <> 0 Then Return True
            Return False
        End Get
    End Property

    Public ReadOnly Property IsFromToNotSet As Boolean
        Get
            ' True only when all three from/to values are empty, with a distance of 0 treated like
            ' no distance.
            If String.IsNullOrEmpty(Direction) AndAlso (Not Distance.HasValue OrElse Distance.Value = 0) AndAlso
                String.IsNullOrEmpty(DirectionFrom) Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public Property IsNotUsed As Boolean
        Get
            Return _IsNotUsed
        End Get
        Set(value As Boolean)
            If _IsNotUsed = value Then Exit Property
            _IsNotUsed = value
            OnPropertyChanged("IsNotUsed")
        End Set
    End Property

    ''' <summary>
    ''' Matches on tree number, both direction texts and both coordinates, with CompareDouble
    ''' returning 0 for equal. On a match this item also takes item's ID when it has none of its
    ''' own, so the call can change this item.
    ''' </summary>
    Public Function IsDuplicate(item As TreeLocation) As Boolean
        If IQItem.CompareDouble(TreeNo, item.TreeNo) <> 0 Then Return False
        If Not Direction = item.Direction Then Return False
        If Not DirectionFrom = item.DirectionFrom Then Return False
        If IQItem.CompareDouble(LocationX, item.LocationX) <> 0 Then Return False
        If IQItem.CompareDouble(LocationY, item.LocationY) <> 0 Then Return False
        If ID = 0 AndAlso item.ID <> 0 Then ID = item.ID
        Return True
    End Function

    Public Property Location As Point
        Get
            ' Gives the origin while unset; the setter writes both coordinates through their
            ' properties.
            If IsXYNotSet Then Return New Point(0, 0)
            Return New Point(LocationX.GetValueOrDefault(), LocationY.GetValueOrDefault())
        End Get
        Set(value As Point)
            LocationX = value.X
            LocationY = value.Y
        End Set
    End Property

    Public ReadOnly Property OSGridRef As String
        Get
            ' Returns an empty string if either WGS84 value is missing and "#Value" if the
            ' conversion throws; otherwise the converter turns latitude and longitude into an OS
            ' grid reference string.
            If Not LatitudeWGS84.HasValue Or Not LongitudeWGS84.HasValue Then Return ""
            Dim gp As String
            If osgConv Is Nothing Then osgConv = New NMEA2OSG
            Try
                Dim g As New GeoCoordinate(LatitudeWGS84.Value, LongitudeWGS84.Value)
                gp = osgConv.ParseNMEAToOSGB(g).OSGB
            Catch ex As Exception
                gp = "#Value"
            End Try
            Return gp
        End Get
    End Property

    Public Sub OffsetLocation(x As Double, y As Double)
        ' Adds to the backing fields, so this call raises no property change notices.
        _LocationX += x
        _LocationY += y
    End Sub

    Public Sub OffsetLocationBegin()
        ' Captures the current coordinates for OffsetLocationUndo; both must have a value, since
        ' .Value is read. Calls go Begin, any number of offsets, then Undo to revert.
        _LocationUndo.X = LocationX.Value
        _LocationUndo.Y = LocationY.Value
    End Sub

    Public Sub OffsetLocationUndo()
        LocationX = _LocationUndo.X
        LocationY = _LocationUndo.Y
    End Sub

    ''' <summary>
    ''' A single slot, so a second Begin overwrites the first capture.
    ''' </summary>
    Private _LocationUndo As Point


    Public Shared Shadows Function GetValueInput(point As TreeLocation, stringValue As String, ByRef numericValue As Double) As String
        If point Is Nothing Then Return ""
        ' Chooses the text for an input box. A lone "." is kept as a number still being typed;
        ' other text that is not numeric, or that disagrees with the number, is replaced by the
        ' number's text. E.g. "1.50" with 1.5 stays "1.50", while "2" with 3 becomes "3".
        If stringValue = "" AndAlso numericValue = 0 Then Return ""
        If stringValue <> "." AndAlso (Not IsNumeric(stringValue) OrElse CDbl(stringValue) <> numericValue) Then stringValue = numericValue.ToString
        Return stringValue.ToString
    End Function

    Public Shared Shadows Function GetValueInput(point As TreeLocation, stringValue As String, ByRef numericValue As Double?) As String
        If point Is Nothing Then Return ""
        If stringValue = "" AndAlso Not numericValue.HasValue Then Return ""
        If stringValue = "" AndAlso numericValue = 0 Then Return ""
        ' AndAlso binds tighter than OrElse here. Non-numeric text is replaced only when a number
        ' exists, so "abc" with Nothing stays "abc". A comparison against Nothing yields Nothing,
        ' which counts as False, so numeric text with no value is kept.
        If stringValue <> "." AndAlso (Not IsNumeric(stringValue) AndAlso numericValue.HasValue OrElse IsNumeric(stringValue) AndAlso CDbl(stringValue) <> numericValue) Then stringValue = numericValue.ToString
        Return stringValue.ToString
    End Function

    Public Shared Shadows Sub SetValueInput(value As String, ByRef stringValue As String, ByRef numericValue As Double)
        ' Numeric text updates both values, "." updates only the text and leaves the number, ""
        ' resets the number to 0, and any other text leaves both unchanged.
        If IsNumeric(value) Then
            numericValue = CDbl(value)
            stringValue = value
        ElseIf value = "." Then
            stringValue = value
        ElseIf value = "" Then
            numericValue = 0
            stringValue = value
        End If
    End Sub

    Public Shared Shadows Sub SetValueInput(value As String, ByRef stringValue As String, ByRef numericValue As Double?)
        If IsNumeric(value) Then
            numericValue = CDbl(value)
            stringValue = value
        ElseIf value = "." Then
            stringValue = value
        ElseIf value = "" Then
            ' The nullable form stores Nothing instead of 0 for empty text.
            numericValue = Nothing
            stringValue = value
        End If
    End Sub

    Public Property TreeNoID As TreeNumber
        Get
            ' Looks the number up in TreeNos on each read; setting Nothing stores tree number 0.
            Return TreeNos.ItemByTreeNo(TreeNo)
        End Get
        Set(value As TreeNumber)
            If value Is Nothing Then
                TreeNo = 0
            Else
                TreeNo = value.TreeNo
            End If
        End Set
    End Property

    Public Overrides ReadOnly Property Summary As String
        Get
            ' Coordinates are formatted with thousands separators and up to seven decimals, e.g.
            ' 412345.5 gives "412,345.5", prefixed by "#n" for a numbered tree in a group. Without
            ' coordinates the text falls back to number, distance and directions, e.g. "#3 12m
            ' NE".
            If TreeNo > 0 AndAlso Tree.IsGroupOfTrees Then
                If IsXYSet Then
                    Return "#" & CStr(TreeNo) & " E:" & LocationX.GetValueOrDefault().ToString("#,##0.0######") & ", N:" & LocationY.GetValueOrDefault().ToString("#,##0.0######")
                End If
            Else
                If IsXYSet Then
                    Return "E:" & LocationX.GetValueOrDefault().ToString("#,##0.0######") & ", N:" & LocationY.GetValueOrDefault().ToString("#,##0.0######")
                End If
            End If
            Dim sb As New System.Text.StringBuilder()
            If TreeNo > 0 Then sb.Append("#" & TreeNo)
            If Distance > 0 Then sb.Append(" " & Distance & "m")
            If Direction > "" Then sb.Append(" " & Direction)
            If DirectionFrom > "" Then sb.Append(" " & DirectionFrom)
            Return sb.ToString.Trim
        End Get
    End Property


    Public Property MoveDownCommand As New RelayCommand(AddressOf MoveDown)
    Private Sub MoveDown()
        Try
            If Tree Is Nothing Then Exit Sub
            ' Stops at Count - 2 because the last item has no successor. Removing the next item
            ' and reinserting it at l pushes this item to l + 1.
            For l As Integer = 0 To Tree.Locations.Count - 2
                If Tree.Locations(l) Is Me Then
                    Dim tmp = Tree.Locations(l + 1)
                    Tree.Locations.Remove(tmp)
                    Tree.Locations.Insert(l, tmp)
                    Exit For
                End If
            Next
        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Sub

    Public Property MoveUpCommand As New RelayCommand(AddressOf MoveUp)
    Private Sub MoveUp()
        Try
            If Tree Is Nothing Then Exit Sub
            ' Starts at 1 because the first item has no predecessor. Removing the item at l - 1
            ' shifts this item down to l - 1, and the removed item is then inserted at l.
            For l As Integer = 1 To Tree.Locations.Count - 1
                If Tree.Locations(l) Is Me Then
                    Dim tmp = Tree.Locations(l - 1)
                    Tree.Locations.Remove(tmp)
                    Tree.Locations.Insert(l, tmp)
                End If
            Next
        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Sub

    ' NB NO operator overloads (they aren't supported on Universal platform)
    Public Sub New(tree As Tree)
        MyBase.New(tree)
    End Sub

    Public Class Collection
        Inherits DBClasses.DBC_TreeLocation.Collection

        Public Function ByTree(treeNo As Integer) As TreeLocation.Collection
            ' The result is bound to the same tree and holds the same item objects whose TreeNo
            ' matches.
            Dim c As New TreeLocation.Collection(Tree)
            For Each i In Me
                If i.TreeNo = treeNo Then
                    c.Add(i)
                End If
            Next
            Return c
        End Function

        Public ReadOnly Property IsComplete As Boolean
            Get
                ' A single tree needs at least one location. A group needs one per number from
                ' TreeNo to TreeNo2, e.g. 5 to 8 needs 4, and a TreeNo2 of 0 means the range is
                ' not set, giving False.
                If Tree Is Nothing Then Return False
                If Not Tree.IsGroupOfTrees Then
                    If Count >= 1 Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    If Tree.TreeNo2 = 0 Then Return False
                    If Count >= Tree.TreeNo2 - Tree.TreeNo + 1 Then Return True
                    Return False
                End If
            End Get
        End Property

        Public Function IsDuplicate(item As TreeLocation) As Boolean
            For Each l As TreeLocation In Me
                If l.IsDuplicate(item) Then Return True
            Next
            Return False
        End Function

        Protected Overrides Function NewItemHasData(e As PropertyChangedEventArgs) As Boolean
            ' A new row counts as data once it has a coordinate or any from/to value.
            Return NewItem.IsXYSet OrElse Not NewItem.IsFromToNotSet
        End Function

        Protected Overrides Function GetNewItem() As TreeLocation
            Return New TreeLocation(Tree)
        End Function

        ''' <summary>Adds a location made from a web API record.</summary>
        Public Sub AddNew(api As webApi.TreeLocation)
            ' Builds the item from the record for this collection's tree and appends it.
            Add(SetAPIModel(api, Tree))
        End Sub

        ''' <summary>
        ''' Keyed by tree number; a missing key stands for a zero offset.
        ''' </summary>
        Public Property TextOffsets As New Dictionary(Of Double, Point)
        Public Property TextOffset(treeNo As Double) As Point
            Get
                ' Point is a structure, so Nothing returns (0, 0).
                If Not TextOffsets.ContainsKey(treeNo) Then Return Nothing
                Return TextOffsets(treeNo)
            End Get
            Set(value As Point)
                ' A zero offset removes the entry so the dictionary keeps only nonzero offsets; a
                ' notice is raised only when a key is added, not when one is updated.
                If value.X = 0 And value.Y = 0 Then
                    If TextOffsets.ContainsKey(treeNo) Then TextOffsets.Remove(treeNo)
                    Exit Property
                End If
                If TextOffsets.ContainsKey(treeNo) Then
                    TextOffsets(treeNo) = value
                Else
                    TextOffsets.Add(treeNo, value)
                    OnPropertyChanged("TextOffsets")
                End If
            End Set
        End Property

        Public Sub OffsetLocationBegin(treeNo As Double)
            ' Captures the current offset for treeNo, or (0, 0) when none is stored.
            _LocationUndo = New Point(TextOffset(treeNo).X, TextOffset(treeNo).Y)
        End Sub

        Public Sub OffsetLocationUndo(treeNo As Double)
            ' p is a copy of the structure, so it is written back through the setter; restoring
            ' (0, 0) removes the entry.
            Dim p = TextOffset(treeNo)
            p.X = _LocationUndo.X
            p.Y = _LocationUndo.Y
            TextOffset(treeNo) = p
        End Sub

        ''' <summary>
        ''' One slot shared by all tree numbers, so Undo writes whatever the last Begin captured
        ''' into the treeNo it is given.
        ''' </summary>
        Private _LocationUndo As Point

        ''' <summary>
        ''' Moves the label of one tree number by x and y.
        ''' </summary>
        Public Sub OffsetText(treeNo As Double, x As Double, y As Double)
            ' E.g. a stored offset of (2, 1) moved by 3 and -1 becomes (5, 0).
            TextOffset(treeNo) = New Point(TextOffset(treeNo).X + x, TextOffset(treeNo).Y + y)
        End Sub

        ' NB NO operator overloads (they aren't supported on Universal platform)
        Public Sub New(tree As Tree)
            MyBase.New(tree)
        End Sub

        Public ReadOnly Property ClearLocationsCommand As New RelayCommand(Sub()
                                                                               ' Removes every location, raises the notice and asks
                                                                               ' the tree to redraw.
                                                                               Clear()
                                                                               OnPropertyChanged("Locations")
                                                                               Tree.CallRePlot(False)
                                                                           End Sub)

        Public ReadOnly Property ResetTextLocationCommand As New RelayCommand(Sub()
                                                                                  ' Drops every label offset, so all labels go back to
                                                                                  ' a zero offset.
                                                                                  TextOffsets.Clear()
                                                                                  OnPropertyChanged("TextOffsets")
                                                                                  Tree.CallRePlot(False)
                                                                              End Sub)

    End Class

End Class
