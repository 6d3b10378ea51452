''' <summary>
''' Wraps a required-field row keyed by description, and its collection gives named access to the
''' three fixed levels.
''' </summary>
Public Class RequiredField
  Inherits mivoNor.DBClasses.DBC_RequiredField
  Implements IUniqueKey

  Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
    Get
      Return Description
    End Get
  End Property

  Class Collection
    Inherits mivoNor.DBClasses.DBC_RequiredField.Collection

    ''' <summary>
    ''' The levels are found by fixed IDs, with 0 for hidden, 1 for visible and 2 for mandatory, so
    ''' those rows must exist with exactly these IDs.
    ''' </summary>
    Function Hidden() As RequiredField
      Return ItemByID(0)
    End Function
    Function Visible() As RequiredField
      Return ItemByID(1)
    End Function
    Function Mandatory() As RequiredField
      Return ItemByID(2)
    End Function

  End Class
End Class
