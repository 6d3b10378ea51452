' Defines an abstract category class on IQStaticItem with a short name, a description, a key, and
' default and deleted flags, without the TS and audit fields the other record classes carry.
' Setters skip unchanged values, length-check the three text fields and raise OnPropertyChanged.
' GetAPIModel and the SetAPIModel overloads copy ID and the five fields to and from
' webApi.Category.
Imports mivoNor.webApi

Namespace DBClasses
Public MustInherit Class DBC_Category : Inherits IQStaticItem

#Region "Declarations" '******************************************************************************************************

	Private _CategoryShortName As String = ""
	Private _CategoryDescription As String = ""
   ''' <summary>
   ''' Text fields start as "", so assigning Nothing compares equal under VB string = and leaves
   ''' them unchanged without notification.
   ''' </summary>
   Private _CategoryKey As String = ""
   Private _IsDefault As Boolean
   Private _IsDeleted As Boolean
 
#End Region '****************************************************************************************************************

#Region "Properties" '********************************************************************************************************

   Public Property CategoryShortName() As String
      Get
         Return _CategoryShortName
      End Get
      Set(ByVal Value As String)
         If _CategoryShortName = Value Then Return ' no change
         ' Bounds 0 and 50 for the short name and key, and 0 and 100 for the description.
         Validation.ValidateText(Value, "Category Short Name", 0, 50)
         _CategoryShortName = Value
         OnPropertyChanged("CategoryShortName")
      End Set
   End Property

   Public Property CategoryDescription() As String
      Get
         Return _CategoryDescription
      End Get
      Set(ByVal Value As String)
         If _CategoryDescription = Value Then Return ' no change
         Validation.ValidateText(Value, "Category Description", 0, 100)
         _CategoryDescription = Value
         OnPropertyChanged("CategoryDescription")
      End Set
   End Property
   Public Property CategoryKey() As String
      Get
         Return _CategoryKey
      End Get
      Set(ByVal Value As String)
         If _CategoryKey = Value Then Return ' no change
         Validation.ValidateText(Value, "Category Key", 0, 50)
         _CategoryKey = Value
         OnPropertyChanged("CategoryKey")
      End Set
   End Property

   ''' <summary>
   ''' Overrides the base flags so they are stored in this class and notify on change.
   ''' </summary>
   Public Overrides Property IsDefault() As Boolean
      Get
         Return _IsDefault
      End Get
      Set(ByVal Value As Boolean)
         If _IsDefault = Value Then Return ' no change
         _IsDefault = Value
         OnPropertyChanged("IsDefault")
      End Set
   End Property
   Public Overrides Property IsDeleted() As Boolean
      Get
         Return _IsDeleted
      End Get
      Set(ByVal Value As Boolean)
         If _IsDeleted = Value Then Return ' no change
         _IsDeleted = Value
         OnPropertyChanged("IsDeleted")
      End Set
   End Property

#End Region '****************************************************************************************************************
#Region "API" '**************************************************************************************************************

   ''' <summary>
   ''' Only six values cross to the transfer object, so no TS or audit data travels with a category.
   ''' </summary>
   Public Function GetAPIModel() As mivoNor.webApi.Category
      Dim api = New mivoNor.webApi.Category()

      api.id = Me.ID
      api.categoryShortName = Me.CategoryShortName
      api.categoryDescription = Me.CategoryDescription
      api.categoryKey = Me.CategoryKey
      api.isDefault = Me.IsDefault
      api.isDeleted = Me.IsDeleted


      Return api
   End Function
   Public Shared Function SetAPIModel(
   ByVal api As mivoNor.webApi.Category
   ) As Category
      Dim itm As Category = New Category
		Return SetAPIModel(api, itm)
   End Function
   Public Shared Function SetAPIModel(
   ByVal api As mivoNor.webApi.Category, ByVal itm As Category
   ) As Category
      ' Fills itm through its setters in order, so ID is set before any text field is validated;
      ' the same itm is returned.
      itm.ID = api.id
      itm.CategoryShortName = api.categoryShortName
      itm.CategoryDescription = api.categoryDescription
      itm.CategoryKey = api.categoryKey
      itm.IsDefault = api.isDefault
      itm.IsDeleted = api.isDeleted

      Return itm
   End Function

#End Region ' ***
#Region "Collection Class" '*************************************************************************************************

   ''' <summary>
   ''' Empty abstract collection typed over the concrete Category.
   ''' </summary>
   MustInherit Class Collection : Inherits IQStaticItem.Collection(Of Category)
   End Class

#End Region ' *
End Class
End Namespace
