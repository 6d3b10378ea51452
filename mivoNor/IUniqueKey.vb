''' <summary>
''' Exposes one read-only string key per implementer; nothing here enforces that it is unique.
''' </summary>
Public Interface IUniqueKey
  ReadOnly Property UniqueKey As String
End Interface
