''' <summary>
''' Wraps a soil-condition row, mapping Description and Key onto SoilConditionDescription and
''' SoilConditionKey with the "Sc" prefix. It uses the description as its unique key, and the
''' collection adds nothing of its own.
''' </summary>
Public Class SoilCondition
  Inherits mivoNor.DBClasses.DBC_SoilCondition
  Implements IUniqueKey

  Public Overrides ReadOnly Property XMLGroupName As String = "SoilCondition"
  Public Overrides Property Description As String
    Get
      Return SoilConditionDescription
    End Get
    Set(value As String)
      SoilConditionDescription = value
      OnPropertyChanged("Description")
    End Set
  End Property
  Public Overrides ReadOnly Property Prefix As String = "Sc"
  Public Overrides Property Key As String
    Get
      Return SoilConditionKey
    End Get
    Set(value As String)
      SoilConditionKey = value
    End Set
  End Property

    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property

    Class Collection
    Inherits mivoNor.DBClasses.DBC_SoilCondition.Collection

  End Class
End Class
