''' <summary>
''' Wraps a hazard risk-size row and exposes its methodology key, score and description through the
''' IQStatisRiskItem interface. The collection sorts itself by score and yields filtered subsets per
''' methodology.
''' </summary>
Public Class RiskSize
  Inherits mivoNor.DBClasses.DBC_RiskSize
  Implements IUniqueKey, IQStatisRiskItem

  Public Overrides ReadOnly Property XMLGroupName As String = "HazardRiskSize"
  Public Overrides Property Description As String
    Get
      Return RiskSizeDescription
    End Get
    Set(value As String)
      RiskSizeDescription = value
      OnPropertyChanged("Description")
    End Set
  End Property
  Public Overrides ReadOnly Property Prefix As String = "RS"
  Public Overrides Property Key As String
    Get
      Return RiskSizeKey
    End Get
    Set(value As String)
      RiskSizeKey = value
    End Set
  End Property

  Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
    Get
      ' The methodology key is joined to the description with a tab, so one description used under
      ' two methodologies still gives two distinct keys.
      Return MethodologyKey & vbTab & Description
    End Get
  End Property

  ''' <summary>
  ''' The explicit interface members only forward to the class's own MethodologyKey, Score and
  ''' Description.
  ''' </summary>
  Private Property IQStatisRiskItem_MethodologyKey As String Implements IQStatisRiskItem.MethodologyKey
    Get
      Return MethodologyKey
    End Get
    Set(ByVal value As String)
      MethodologyKey = value
    End Set
  End Property

  Private Property IQStatisRiskItem_Score As Double Implements IQStatisRiskItem.Score
    Get
      Return Score
    End Get
    Set(ByVal value As Double)
      Score = value
    End Set
  End Property

  Private Property IQStatisRiskItem_Description As String Implements IQStatisRiskItem.Description
    Get
      Return Description
    End Get
    Set(ByVal value As String)
      Description = value
    End Set
  End Property

  Class Collection
    Inherits mivoNor.DBClasses.DBC_RiskSize.Collection

    ReadOnly Property ShowScore As Boolean
      Get
        ' Whether scores are shown follows the global ISAMethod setting, not anything in the
        ' collection.
        Return arbDBStatic.Settings.ISAMethod
      End Get
    End Property

    Sub Sort()
      ' OrderBy buffers the whole source on its first read. Moving items inside the loop therefore
      ' does not disturb the sorted sequence, and each out-of-place item is moved to its index.
      Dim objs = From item In Me Order By item.Score
      Dim i = 0
      For Each obj In objs
        If IndexOf(obj) <> i Then
          Remove(obj)
          Insert(i, obj)
        End If
        i += 1
      Next

    End Sub

    ReadOnly Property Blank() As RiskSize.Collection
      Get
        ' Each read builds a new collection holding the same item objects whose methodology key is
        ' exactly empty. Traq and Threat filter the same way on their exact upper-case keys.
        Dim rtn As New RiskSize.Collection
        For Each obj In Me
          If obj.MethodologyKey = "" Then rtn.Add(obj)
        Next
        Return rtn
      End Get
    End Property

    ReadOnly Property Traq() As RiskSize.Collection
      Get
        Dim rtn As New RiskSize.Collection
        For Each obj In Me
          If obj.MethodologyKey = "TRAQ" Then rtn.Add(obj)
        Next
        Return rtn
      End Get
    End Property

    ReadOnly Property Threat() As RiskSize.Collection
      Get
        Dim rtn As New RiskSize.Collection
        For Each obj In Me
          If obj.MethodologyKey = "THREAT" Then rtn.Add(obj)
        Next
        Return rtn
      End Get
    End Property
  End Class

End Class
