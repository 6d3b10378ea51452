''' <summary>
''' Wraps a potential row, mapping Description and Key onto the potential columns with the "Po"
''' prefix. UniqueKey is the description, and the collection adds a lookup by description name.
''' </summary>
Public Class Potential
  Inherits mivoNor.DBClasses.DBC_Potential
  Implements IUniqueKey

  Public Overrides ReadOnly Property XMLGroupName As String = "Potential"
  Public Overrides Property Description As String
    Get
      Return PotentialDescription
    End Get
    Set(value As String)
      PotentialDescription = value
      OnPropertyChanged("Description")
    End Set
  End Property
  Public Overrides ReadOnly Property Prefix As String = "Po"
  Public Overrides Property Key As String
    Get
      Return PotentialKey
    End Get
    Set(value As String)
      PotentialKey = value
    End Set
  End Property
  Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
    Get
      Return Description
    End Get
  End Property

  Class Collection
    Inherits mivoNor.DBClasses.DBC_Potential.Collection

    ''' <summary>
    ''' The match ignores case because both strings are lowered. The first match in collection order
    ''' wins, and Nothing is returned when no description matches.
    ''' </summary>
    Function ItemByName(name As String) As Potential
      For Each obj In Me
        If obj.PotentialDescription.ToLower = name.ToLower Then Return obj
      Next
      Return Nothing
    End Function

  End Class
End Class
