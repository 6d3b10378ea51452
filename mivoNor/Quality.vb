''' <summary>
''' Wraps a quality row, mapping Description and Key onto QualityDescription and QualityKey with the
''' "Qu" prefix, and uses the description as its unique key.
''' </summary>
Public Class Quality
  Inherits mivoNor.DBClasses.DBC_Quality
  Implements IUniqueKey

  Public Overrides ReadOnly Property XMLGroupName As String = "Quality"
  Public Overrides Property Description As String
    Get
      Return QualityDescription
    End Get
    Set(value As String)
      QualityDescription = value
      OnPropertyChanged("Description")
    End Set
  End Property
  Public Overrides ReadOnly Property Prefix As String = "Qu"
  Public Overrides Property Key As String
    Get
      Return QualityKey
    End Get
    Set(value As String)
      QualityKey = value
    End Set
  End Property
  Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
    Get
      Return Description
    End Get
  End Property

  Class Collection
    Inherits mivoNor.DBClasses.DBC_Quality.Collection

  End Class
End Class
