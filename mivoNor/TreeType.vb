''' <summary>
''' Defines the tree type lookup values: a fixed set of ten standard types, each identified by a
''' one-letter key. It also provides a start-up routine that upgrades stored data. Initialise
''' rewrites old numeric keys to letters, adds any standard type missing by ID, and seeds the
''' sub-types when none exist. Keys are the link throughout: the classification properties test the
''' key against sets of letters, and the collection's Add maps numeric keys to letters and admits
''' only items whose key is a standard one.
''' </summary>
Public Class TreeType
    Inherits DBClasses.DBC_TreeType
    Implements IUniqueKey
    Public Overrides ReadOnly Property XMLGroupName As String = "TreeType"
    Public Overrides Property Description As String
        Get
            Return TreeTypeDescription
        End Get
        Set(ByVal value As String)
            TreeTypeDescription = value
            OnPropertyChanged("Description")
        End Set
    End Property
    Public Overrides ReadOnly Property Prefix As String = "TT"
    ''' <summary>
    ''' Writing Key goes through the TreeTypeKey property below, so an empty key also gets the
    ''' standard-ID fallback.
    ''' </summary>
    Public Overrides Property Key As String
        Get
            Return TreeTypeKey
        End Get
        Set(ByVal value As String)
            TreeTypeKey = value
        End Set
    End Property
    ''' <summary>
    ''' Reference list used to seed missing entries, to map numeric keys and to supply the empty-key
    ''' fallback. ID is listed before Key because object initializers assign in order and the
    ''' TreeTypeKey fallback reads ID.
    ''' </summary>
    Private Shared StandardTreeTypes As TreeType() = {
        New TreeType() With {.ID = 1, .Key = "T", .TreeTypeShortName = "T", .Description = "Tree"},
        New TreeType() With {.ID = 2, .Key = "H", .TreeTypeShortName = "H", .Description = "Hedge"},
        New TreeType() With {.ID = 3, .Key = "W", .TreeTypeShortName = "W", .Description = "Woodland"},
        New TreeType() With {.ID = 4, .Key = "G", .TreeTypeShortName = "G", .Description = "Group"},
        New TreeType() With {.ID = 5, .Key = "A", .TreeTypeShortName = "A", .Description = "Area"},
        New TreeType() With {.ID = 6, .Key = "R", .TreeTypeShortName = "R", .Description = "Restricted Rooting"},
        New TreeType() With {.ID = 7, .Key = "P", .TreeTypeShortName = "P", .Description = "Point of Interest"},
        New TreeType() With {.ID = 8, .Key = "X", .TreeTypeShortName = "X", .Description = "Point"},
        New TreeType() With {.ID = 9, .Key = "S", .TreeTypeShortName = "S", .Description = "Shrub"},
        New TreeType() With {.ID = 10, .Key = "D", .TreeTypeShortName = "D", .Description = "Damage"}
    }
    ''' <summary>
    ''' Must run after the static TreeTypes and TreeSubTypes lists are loaded. Only keys "1" to "5"
    ''' are remapped here, and an empty key takes the first letter of the description, so "Hedge"
    ''' gives "H".
    ''' </summary>
    Public Overloads Shared Sub Initialise()
        'convert old numeric keys to alphas
        For Each item As TreeType In aEStatic.ArbStaticData.TreeTypes
            If item.Key = "1" Then item.Key = "T"
            If item.Key = "2" Then item.Key = "H"
            If item.Key = "3" Then item.Key = "W"
            If item.Key = "4" Then item.Key = "G"
            If item.Key = "5" Then item.Key = "A"
            If item.Key = "" And item.TreeTypeDescription > "" Then item.Key = item.TreeTypeDescription.Substring(0, 1)
        Next
        'populate the standards if not already present
        For Each item As TreeType In StandardTreeTypes
            ' Standards are matched by ID, not by key. An existing row with ID 3 keeps its place
            ' whatever its key, and the standard Woodland entry is then not added.
            If aEStatic.ArbStaticData.TreeTypes.ItemByID(item.ID) Is Nothing Then
                aEStatic.ArbStaticData.TreeTypes.Add(item)
            End If
        Next
        'populate the initial subtypes
        If aEStatic.ArbStaticData.TreeSubTypes.Count = 0 Then
            aEStatic.ArbStaticData.TreeSubTypes.Add(New TreeSubType() With {.ID = 1, .TreeSubTypeDescription = "Fencing", .CanRestrictRooting = False, .CADMetaData = "PolyLine;Open", .AppliesToTypes = {"P"}})
            aEStatic.ArbStaticData.TreeSubTypes.Add(New TreeSubType() With {.ID = 2, .TreeSubTypeDescription = "Ground Protection", .CanRestrictRooting = False, .CADMetaData = "PolyLine;Closed", .AppliesToTypes = {"P"}})
            aEStatic.ArbStaticData.TreeSubTypes.Add(New TreeSubType() With {.ID = 3, .TreeSubTypeDescription = "Shed", .CanRestrictRooting = False, .CADMetaData = "PolyLine;L,-1.5,-1.5,1.5,-1.5;L,1.5,-1.5,1.5,1;L,1.5,1,0,1.5;L,0,1.5,-1.5,1;L,-1.5,1,-1.5,-1.5", .AppliesToTypes = {"P"}})
            aEStatic.ArbStaticData.TreeSubTypes.Add(New TreeSubType() With {.ID = 4, .TreeSubTypeDescription = "Path", .CanRestrictRooting = False, .CADMetaData = "PolyCurve;Open", .AppliesToTypes = {"R", "P"}})
            aEStatic.ArbStaticData.TreeSubTypes.Add(New TreeSubType() With {.ID = 5, .TreeSubTypeDescription = "Wall", .CanRestrictRooting = True, .CADMetaData = "PolyLine;Open", .AppliesToTypes = {"R", "P"}})
            aEStatic.ArbStaticData.TreeSubTypes.Add(New TreeSubType() With {.ID = 6, .TreeSubTypeDescription = "Building", .CanRestrictRooting = False, .CADMetaData = "PolyLine;Open", .AppliesToTypes = {"R", "P"}})
            aEStatic.ArbStaticData.TreeSubTypes.Add(New TreeSubType() With {.ID = 7, .TreeSubTypeDescription = "Point", .CanRestrictRooting = False, .CADMetaData = "PolyLine;C,0.5;L,-.35,-.35,.35,.35;L,-.35,.35,.35,-.35", .AppliesToTypes = {"X"}})

            aEStatic.ArbStaticData.TreeSubTypes.Add(New TreeSubType() With {.ID = 8, .TreeSubTypeDescription = "Crack", .CanRestrictRooting = False, .CADMetaData = "PolyLine;C,0.5;L,-.35,-.35,.35,.35;L,-.35,.35,.35,-.35", .AppliesToTypes = {"D"}})
            aEStatic.ArbStaticData.TreeSubTypes.Add(New TreeSubType() With {.ID = 9, .TreeSubTypeDescription = "Lifting", .CanRestrictRooting = False, .CADMetaData = "PolyLine;C,0.5;L,-.35,-.35,.35,.35;L,-.35,.35,.35,-.35", .AppliesToTypes = {"D"}})
        End If
    End Sub
    ''' <summary>
    ''' This hides the base property rather than overriding it, so the fallback runs only when the
    ''' key is set through a TreeType reference. An empty value is replaced by the standard key for
    ''' this row's ID; for example, ID 3 gives "W". For an ID outside 1 to 10 the key stays empty.
    ''' </summary>
    Overloads Property TreeTypeKey As String
        Get
            Return MyBase.TreeTypeKey
        End Get
        Set(value As String)
            'set the key from the ID if not specified
            If value = "" Then
                For Each item As TreeType In StandardTreeTypes
                    If ID = item.ID Then value = item.Key
                Next
            End If
            MyBase.TreeTypeKey = value
        End Set
    End Property
    ''' <summary>
    ''' Each check tests whether the key occurs in a string of letters. Here T, H, W, G, A and S
    ''' count as trees, while R, P, X and D do not.
    ''' </summary>
    Public ReadOnly Property IsTree As Boolean
        Get
            Return "THWGAS".Contains(Key)
        End Get
    End Property
    ''' <summary>
    ''' Covers G, W, H and A; IsWoodlandOrHedge adds S to this set.
    ''' </summary>
    Public ReadOnly Property IsGroupOfTrees As Boolean
        Get
            Return "GWHA".Contains(Key)
        End Get
    End Property
    Public ReadOnly Property IsShrub As Boolean
        Get
            Return "S".Contains(Key)
        End Get
    End Property
    Public ReadOnly Property IsHedge As Boolean
        Get
            Return "H".Contains(Key)
        End Get
    End Property
    Public ReadOnly Property IsWoodlandOrHedge As Boolean
        Get
            Return "GWHAS".Contains(Key)
        End Get
    End Property
    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property
    Class Collection
        Inherits DBClasses.DBC_TreeType.Collection
        ''' <summary>
        ''' A key equal to a standard ID as text is first mapped to that type's letter, so "10"
        ''' becomes "D", and an empty key takes the description's first letter. The item is then
        ''' passed to the base Add only if its key equals a standard key, so items with any other
        ''' key are not added.
        ''' </summary>
        Public Overloads Sub Add(ByVal item As TreeType)
            'look for the matching standard tree type by ID
            For Each standardItem As TreeType In StandardTreeTypes
                If item.Key = standardItem.ID.ToString Then item.Key = standardItem.Key
            Next
            'else make one up
            If item.Key = "" And item.TreeTypeDescription > "" Then item.Key = item.TreeTypeDescription.Substring(0, 1)
            'only add the first instance, so we don't have duplicate old ID keys of 1, 2, ...
            For Each standardItem As TreeType In StandardTreeTypes
                If item.Key = standardItem.Key Then MyBase.Add(item)
            Next
        End Sub
    End Class
End Class
