Namespace DBClasses

  ''' <summary>
  ''' Base for metadata rows. No columns are read or written by callers yet.
  ''' </summary>
  Public MustInherit Class DBC_MetaData
    Inherits IQItem

    Public MustInherit Class Collection
      Inherits IQItem.Collection(Of MetaData)
    End Class

  End Class

End Namespace
