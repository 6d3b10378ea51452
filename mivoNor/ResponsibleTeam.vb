''' <summary>
''' Wraps a responsible-team row and exposes its Description as the unique key required by
''' IUniqueKey.
''' </summary>
Public Class ResponsibleTeam
  Inherits mivoNor.DBClasses.DBC_ResponsibleTeam
  Implements IUniqueKey

  Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
    Get
      Return Description
    End Get
  End Property

  Class Collection
    Inherits mivoNor.DBClasses.DBC_ResponsibleTeam.Collection

  End Class
End Class
