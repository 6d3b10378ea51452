''' <summary>
''' Wraps a physiology row, mapping Description and Key onto the physiology columns, and its
''' collection adds a lookup by description. UniqueKey reads PhysiologyDescription directly, which
''' is the same value that Description returns.
''' </summary>
Public Class Physiology
  Inherits mivoNor.DBClasses.DBC_Physiology
  Implements IUniqueKey

  Public Overrides ReadOnly Property XMLGroupName As String = "Physiology"
  Public Overrides Property Description As String
    Get
      Return PhysiologyDescription
    End Get
    Set(value As String)
      PhysiologyDescription = value
      OnPropertyChanged("Description")
    End Set
  End Property
  Public Overrides ReadOnly Property Prefix As String = "Ph"
  Public Overrides Property Key As String
    Get
      Return PhysiologyKey
    End Get
    Set(value As String)
      PhysiologyKey = value
    End Set
  End Property
  Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
    Get
      Return PhysiologyDescription
    End Get
  End Property

  Class Collection
    Inherits mivoNor.DBClasses.DBC_Physiology.Collection

    ''' <summary>
    ''' Both sides are lowered before comparing, so "Mature" finds "mature". The first match is
    ''' returned, and Nothing is returned when no item matches.
    ''' </summary>
    Function ItemByName(name As String) As Physiology
      For Each obj In Me
        If obj.PhysiologyDescription.ToLower = name.ToLower Then Return obj
      Next
      Return Nothing
    End Function

  End Class
End Class
