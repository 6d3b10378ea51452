Namespace DBClasses

  ''' <summary>
  ''' Base for organisation contact rows. No columns are read or written by callers yet.
  ''' </summary>
  Public MustInherit Class DBC_OrganisationContact
    Inherits IQItem

    Public MustInherit Class Collection
      Inherits IQItem.Collection(Of OrganisationContact)
    End Class

  End Class

End Namespace
