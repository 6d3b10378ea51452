' Stand-in for Telerik's WPF grid and menu (Telerik.Windows.Controls). A stand-in over WPF's own
' controls: RadGridView is a DataGrid, its columns are DataGrid columns, RadMenu is a Menu.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

<Assembly: System.Windows.Markup.XmlnsDefinition("http://schemas.telerik.com/2008/xaml/presentation", "Telerik.Windows.Controls")>

Namespace Telerik.Windows.Controls
    Public Class RadGridView
        Inherits DataGrid

        ''' <summary>
        ''' Mirrored into the DataGrid's own columns on every change.
        ''' </summary>
        Public Shadows ReadOnly Property Columns As New GridViewColumnCollection

        Public Sub New()
            AddHandler Columns.CollectionChanged, Sub()
                                                      MyBase.Columns.Clear()
                                                      For Each c In Columns
                                                          MyBase.Columns.Add(c)
                                                      Next
                                                  End Sub
        End Sub

        Public Property LeftFrozenColumnCount As Integer
            Get
                Return FrozenColumnCount
            End Get
            Set(value As Integer)
                FrozenColumnCount = value
            End Set
        End Property

        ' Grouping, filtering and the sort indicator have no DataGrid counterpart; these are kept only.
        Public Property CanUserEditGroup As Boolean
        Public Property CanUserFreezeColumns As Boolean
        Public Property CanUserGroupColumns As Boolean
        Public Property CanUserManageGroups As Boolean
        Public Property CanUserFreezeGroups As Boolean
        Public Property CanUserUngroupColumns As Boolean
        Public Property IsFilteringAllowed As Boolean
        Public Property GroupRenderMode As String
        Public Property ShowGroupPanel As Boolean
        Public Property ShowColumnSortIndicator As Boolean

        ''' <summary>
        ''' The DataGrid has no filter, so this is never raised.
        ''' </summary>
        Public Event Filtered As EventHandler(Of GridView.GridViewFilteredEventArgs)
    End Class

    Public Class GridViewColumnCollection
        Inherits System.Collections.ObjectModel.ObservableCollection(Of GridViewDataColumn)

        ''' <summary>
        ''' The column with this x:Name, or Nothing.
        ''' </summary>
        Default Public Overloads ReadOnly Property Item(name As String) As GridViewDataColumn
            Get
                Return Me.FirstOrDefault(Function(c) c.Name = name)
            End Get
        End Property
    End Class

    <System.Windows.Markup.RuntimeNameProperty("Name")>
    Public Class GridViewDataColumn
        Inherits DataGridTextColumn

        Public Property Name As String

        Public Shared ReadOnly IsVisibleProperty As DependencyProperty = DependencyProperty.Register("IsVisible", GetType(Boolean), GetType(GridViewDataColumn), New PropertyMetadata(True, Sub(d, e) CType(d, GridViewDataColumn).Visibility = If(CBool(e.NewValue), Visibility.Visible, Visibility.Collapsed)))

        Public Property IsVisible As Boolean
            Get
                Return GetValue(IsVisibleProperty)
            End Get
            Set(value As Boolean)
                SetValue(IsVisibleProperty, value)
            End Set
        End Property

        Public Property DataMemberBinding As BindingBase
            Get
                Return Binding
            End Get
            Set(value As BindingBase)
                Binding = value
            End Set
        End Property

        ''' <summary>
        ''' When set, each cell shows its row's item through this template instead of the bound text.
        ''' </summary>
        Public Property CellTemplate As DataTemplate

        Protected Overrides Function GenerateElement(cell As DataGridCell, dataItem As Object) As FrameworkElement
            If CellTemplate Is Nothing Then Return MyBase.GenerateElement(cell, dataItem)
            Dim cp As New ContentPresenter With {.ContentTemplate = CellTemplate}
            cp.SetBinding(ContentPresenter.ContentProperty, New Binding())
            Return cp
        End Function
    End Class

    ''' <summary>
    ''' Converts to the DataGrid column width, so it is assigned to a column's Width.
    ''' </summary>
    Public Structure GridViewLength
        Private ReadOnly _value As Double

        Public Sub New(value As Double)
            _value = value
        End Sub

        Public Shared Widening Operator CType(length As GridViewLength) As DataGridLength
            Return New DataGridLength(length._value)
        End Operator
    End Structure

    Public NotInheritable Class StyleManager
        ''' <summary>
        ''' The theme name is kept only; WPF's own look is used.
        ''' </summary>
        Public Shared ReadOnly ThemeProperty As DependencyProperty = DependencyProperty.RegisterAttached("Theme", GetType(String), GetType(StyleManager))

        Public Shared Sub SetTheme(element As DependencyObject, value As String)
            element.SetValue(ThemeProperty, value)
        End Sub
    End Class

    Public Class RadMenu
        Inherits Menu
    End Class

    Public Class RadMenuItem
        Inherits MenuItem
    End Class
End Namespace

Namespace Telerik.Windows.Controls.GridView
    Public Class GridViewFilteredEventArgs
        Inherits EventArgs
    End Class
End Namespace
