' Area extends the DBC_Area record with several additions: links to its parent Site and its
' SoilType, a tree list created on first use, and map and image file settings unpacked from stored
' name fields. Map data lives in the single MapFileName field as "file|scale". MapFile and
' MapScaleFactor load from that field on first read and write it back on each outside set, while
' isLoading stops the write-back during a load. AreaName serves as key, description and unique
' key, and the nested Collection merges web API areas into existing records by name.
Imports mivoNor.DBClasses

Public Class Area
    Inherits DBC_Area
    Implements IUniqueKey

#Region "Private Properties"

    ''' <summary>
    ''' Resolves the parent Site from the static Sites list, using the SiteID property looked up by
    ''' reflection.
    ''' </summary>
    Private _site As New IQItem.ParentValue(Of Site)(Me, aEStatic.ArbStaticData.Sites, GetType(Area).GetProperty("SiteID"))
    Private _Trees As Tree.Collection
    Private _SoilType As New IQItem.ReferenceValue(Of SoilType)(Me, aEStatic.ArbStaticData.SoilTypes, "SoilTypeID")
    Private isLoading As Boolean
    Private _mapFile As String = ""
    ''' <summary>
    ''' -1 marks a scale not yet loaded from MapFileName; only values above zero are written back as
    ''' a scale.
    ''' </summary>
    Private _mapScaleFactor As Double = -1
    Private _imageFile As String = ""

#End Region

#Region "Public Properties"

    Public Property Site As Site
        Get
            Return Me._site.GetValue
        End Get
        Set(value As Site)
            Me._site.SetValue(value, "Site")
        End Set
    End Property

    Public ReadOnly Property Trees As Tree.Collection
        Get
            ' Created on first access, so the getter never returns Nothing.
            If Me._Trees Is Nothing Then _Trees = New Tree.Collection
            Return Me._Trees
        End Get
    End Property

    Public Property SoilType As SoilType
        Get
            Return Me._SoilType.Value("SoilType")
        End Get
        Set(value As SoilType)
            Me._SoilType.SetValue(value, "SoilType")
        End Set
    End Property

#End Region

#Region "Map"
    ''' <summary>
    ''' Splits the stored MapFileName on the pipe: "site.dwg|2.5" gives MapFile "site.dwg" and
    ''' MapScaleFactor 2.5, while a value with no pipe sets only the file and leaves the scale at
    ''' -1. An empty MapFileName leaves both fields untouched.
    ''' </summary>
    Private Sub LoadMapFile()
        If String.IsNullOrEmpty(MapFileName) Then Return
        Dim mapFileStringSplit() As String
        mapFileStringSplit = MapFileName.Split("|"c)
        ' Values go through the public properties so change notifications fire, while isLoading
        ' keeps those setters from loading again or saving back mid-parse.
        isLoading = True
        Try
            MapFile = mapFileStringSplit(0)
            If mapFileStringSplit.Length > 1 Then MapScaleFactor = CDbl(mapFileStringSplit(1))
        Finally
            isLoading = False
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds MapFileName from the cached fields and appends the scale only when it is positive,
    ''' so a scale of -1 or 0 stores the bare file name.
    ''' </summary>
    Private Sub SaveMapFile()
        If _mapScaleFactor > 0 Then
            MapFileName = _mapFile & "|" & _mapScaleFactor
        Else
            MapFileName = _mapFile
        End If
    End Sub

    Public Property MapFile As String
        Get
            If _mapFile = "" Then LoadMapFile()
            Return _mapFile
        End Get
        Set(value As String)
            ' Loads the stored pair first, so a scale not yet read is not written back as -1 and
            ' lost.
            If Not isLoading AndAlso _mapScaleFactor = -1 Then LoadMapFile()
            _mapFile = value
            If Not isLoading Then SaveMapFile()
            OnPropertyChanged("MapFile")
        End Set
    End Property

    Public Property MapScaleFactor As Double
        Get
            If _mapScaleFactor = -1 Then LoadMapFile()
            Return _mapScaleFactor
        End Get
        Set(value As Double)
            ' Loads the stored file name first; otherwise SaveMapFile would pair the new scale
            ' with an empty file name.
            If Not isLoading AndAlso _mapFile = "" Then LoadMapFile()
            _mapScaleFactor = value
            If Not isLoading Then SaveMapFile()
            OnPropertyChanged("MapScaleFactor")
        End Set
    End Property


    ''' <summary>
    ''' Copies ImageFileName into the cached field through the ImageFile setter, with isLoading set
    ''' so the value is not saved straight back.
    ''' </summary>
    Private Sub LoadImageFile()
        If String.IsNullOrEmpty(ImageFileName) Then Return
        isLoading = True
        Try
            ImageFile = ImageFileName
        Finally
            isLoading = False
        End Try
    End Sub

    Private Sub SaveImageFile()
        ImageFileName = _imageFile
    End Sub

    Public Property ImageFile As String
        Get
            ' An empty cache triggers a load on every read, so an area with no stored image name
            ' re-checks each time.
            If _imageFile = "" Then LoadImageFile()
            Return _imageFile
        End Get
        Set(value As String)
            _imageFile = value
            If Not isLoading Then SaveImageFile()
            OnPropertyChanged("ImageFile")
        End Set
    End Property

#End Region

#Region "Pseudo DB"

    Public Overrides ReadOnly Property XMLGroupName As String
        Get
            Return "Areas"
        End Get
    End Property

    Public Overrides ReadOnly Property XMLKey As String
        Get
            Return "AreaName"
        End Get
    End Property

    Public Overrides ReadOnly Property Prefix As String
        Get
            Return "Area"
        End Get
    End Property

    ''' <summary>
    ''' AreaName acts as the record key, matching XMLKey.
    ''' </summary>
    Public Overrides Property Key As String
        Get
            Return Me.AreaName
        End Get
        Set(value As String)
            Me.AreaName = value
        End Set
    End Property

#End Region

#Region "IQStaticItem"

    Public Overrides Property Description As String
        Get
            Return Me.AreaName
        End Get
        Set(value As String)
            Me.AreaName = value
            OnPropertyChanged("Description")
        End Set
    End Property

    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property

    Public Class Collection
        Inherits DBClasses.DBC_Area.Collection


        ''' <summary>
        ''' Matches on AreaName ignoring case, so "North Field" and "north field" count as the same
        ''' area. The first match is updated in place and the method returns; otherwise a new Area
        ''' is filled from the API model and added.
        ''' </summary>
        Public Overloads Sub Merge(newItem As mivoNor.webApi.Area)
            For Each a As Area In Me
                If a.AreaName.ToLower = newItem.areaName.ToLower Then
                    DBClasses.DBC_Area.SetAPIModel(newItem, a)
                    Exit Sub
                End If
            Next
            Dim newArb As New Area
            DBClasses.DBC_Area.SetAPIModel(newItem, newArb)
            Me.Add(newArb)
        End Sub


    End Class

#End Region

End Class
