''' <summary>
''' Wraps a target-area row in which the TargetArea column serves as key and description alike. The
''' collection gathers the distinct categories of all its areas.
''' </summary>
Public Class TargetArea
    Inherits mivoNor.DBClasses.DBC_TargetArea

  Public Overrides ReadOnly Property XMLGroupName As String = "TargetArea"
  Public Overrides ReadOnly Property XMLKey As String = "TargetArea"
  Public Overrides ReadOnly Property Prefix As String = "TA"
  ''' <summary>
  ''' Description and Key both read and write the TargetArea column, so setting one changes the
  ''' other.
  ''' </summary>
  Public Overrides Property Description As String
    Get
      Return TargetArea
    End Get
    Set(value As String)
      TargetArea = value
    End Set
  End Property
  Public Overrides Property Key As String
    Get
      Return TargetArea
    End Get
    Set(value As String)
      TargetArea = value
    End Set
  End Property

  Class Collection
    Inherits mivoNor.DBClasses.DBC_TargetArea.Collection


    ''' <summary>
    ''' Each area's category string is split on ";". Duplicates are dropped without regard to case,
    ''' and the first spelling met is kept, so "Road;road;Park" gives "Road" and "Park". An empty
    ''' category string adds one empty entry.
    ''' </summary>
    Public ReadOnly Property Categories As String()
      Get
        Dim dict As New Dictionary(Of String, String)
        For Each obj In Me
          For Each item As String In obj.TargetAreaCategories.Split(";")
            If Not dict.ContainsKey(item.ToLower) Then dict.Add(item.ToLower, item)
          Next
        Next
        Return dict.Values.ToArray
      End Get
    End Property

  End Class

End Class
