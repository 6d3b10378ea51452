''' <summary>
''' Wraps pest-and-disease rows and their type rows, mapping the generic Description, Key, Prefix
''' and XMLGroupName members onto each table's own columns. A pest's type is stored by its
''' PestAndDiseaseTypeID column and resolved against the shared ArbStaticData.PestAndDiseaseTypes
''' list through a reference value. PestAndDiseaseTypeKey lets that type be read and written as a
''' key string, and the shared property collection pairs it with "Type". UniqueKey returns
''' Description in both classes, so a pest is identified by its botanical name and a type by its
''' description.
''' </summary>
Public Class PestAndDisease
  Inherits mivoNor.DBClasses.DBC_PestAndDisease
  Implements IUniqueKey

  ''' <summary>
  ''' Shared by every instance and filled once by the shared constructor, so SpecificProperties
  ''' returns this same collection for every pest, and any change to it affects them all.
  ''' </summary>
  Private Shared _SpecificProperties As New XmlDataFile.XMLProperty.Collection
  Shared Sub New()
    _SpecificProperties.Add("Common", "PestAndDiseaseCommonName")
    _SpecificProperties.Add("Type", "PestAndDiseaseTypeKey")
  End Sub
  Public Overrides ReadOnly Property SpecificProperties As XmlDataFile.XMLProperty.Collection
    Get
      Return _SpecificProperties
    End Get
  End Property

'XML SupportProperties
  Public Overrides ReadOnly Property XMLGroupName As String = "PestAndDisease"
  ''' <summary>
  ''' Description is the botanical name, not the common name, and the common name is reached only
  ''' through the "Common" entry above.
  ''' </summary>
  Public Overrides Property Description As String
    Get
      Return PestAndDiseaseBotanicalName
    End Get
    Set(value As String)
      PestAndDiseaseBotanicalName = value
      OnPropertyChanged("Description")
    End Set
  End Property
  Public Overrides ReadOnly Property Prefix As String = "PnD"
  Public Overrides Property Key As String
    Get
      Return PestAndDiseaseKey
    End Get
    Set(value As String)
      PestAndDiseaseKey = value
    End Set
  End Property

  Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
    Get
      Return Description
    End Get
  End Property

#Region " PestAndDiseaseType"
  ''' <summary>
  ''' Built once per instance with this object, the static type list and the ID column name, so the
  ''' type lookup always goes to ArbStaticData.PestAndDiseaseTypes.
  ''' </summary>
  Private _PestAndDiseaseType As New IQItem.ReferenceValue(Of PestAndDiseaseType)(Me, ArbStaticData.PestAndDiseaseTypes, "PestAndDiseaseTypeID")
  Public Property PestAndDiseaseType As PestAndDiseaseType
    Get
      Return _PestAndDiseaseType("PestAndDiseaseType")
    End Get
    Set(value As PestAndDiseaseType)
      _PestAndDiseaseType.SetValue(value, "PestAndDiseaseType")
    End Set
  End Property
  Public Property PestAndDiseaseTypeKey As String
    Get
      ' With no type set this returns an empty string rather than Nothing, which matches what the
      ' setter below treats as clearing the type.
      If PestAndDiseaseType Is Nothing Then Return ""
      Return PestAndDiseaseType.PestAndDiseaseTypeKey
    End Get
    Set(ByVal value As String)
      ' Nothing or "" clears the type; any other value is looked up by key in the static list, and
      ' the type becomes whatever ItemByKey returns.
      If String.IsNullOrEmpty(value) Then
        PestAndDiseaseType = Nothing
      Else
        PestAndDiseaseType = ArbStaticData.PestAndDiseaseTypes.ItemByKey(value)
      End If
    End Set
  End Property
#End Region

  Public Class Collection
    Inherits mivoNor.DBClasses.DBC_PestAndDisease.Collection
  End Class

End Class

Public Class PestAndDiseaseType
  Inherits mivoNor.DBClasses.DBC_PestAndDiseaseType
  Implements IUniqueKey

  Public Overrides ReadOnly Property XMLGroupName As String = "PestAndDiseaseType"
  ''' <summary>
  ''' A type's Description is its PestAndDiseaseTypeDescription column, and UniqueKey below follows
  ''' it.
  ''' </summary>
  Public Overrides Property Description As String
    Get
      Return PestAndDiseaseTypeDescription
    End Get
    Set(ByVal value As String)
      PestAndDiseaseTypeDescription = value
      OnPropertyChanged("Description")
    End Set
  End Property
  Public Overrides ReadOnly Property Prefix As String = "PnDT"
  Public Overrides Property Key As String
    Get
      Return PestAndDiseaseTypeKey
    End Get
    Set(ByVal value As String)
      PestAndDiseaseTypeKey = value
    End Set
  End Property
  Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
    Get
      Return Description
    End Get
  End Property

  Class Collection
    Inherits mivoNor.DBClasses.DBC_PestAndDiseaseType.Collection
  End Class

End Class
