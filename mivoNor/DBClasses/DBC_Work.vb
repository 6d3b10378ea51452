' Holds one Work record's short name, description, input text, key and three flags. Each is
' exposed through a setter that ignores unchanged values, checks text with
' Validation.ValidateText, stores the value and then raises a change notification. GetAPIModel
' flattens these values and the inherited ID into a new webApi.Work. SetAPIModel pushes an API
' object back through the same setters, so incoming data is validated and announced too. The
' nested Collection is the abstract typed list of Work items.
Namespace DBClasses

    Public MustInherit Class DBC_Work
        Inherits IQStaticItem

#Region " Members "

        Private _WorkShortName As String = ""
        Private _WorkDescription As String = ""
        Private _WorkInput As String = ""
        Private _WorkKey As String = ""

        Private _NoFurtherAction As Boolean
        Private _IsDefault As Boolean
        Private _IsDeleted As Boolean

#End Region

#Region " Properties "

        Public Property WorkShortName() As String
            Get
                Return _WorkShortName
            End Get
            Set(ByVal value As String)
                ' Returning early keeps a repeated assignment from re-validating or firing a
                ' notification. VB string equality also treats Nothing as equal to the empty
                ' default.
                If _WorkShortName = value Then Return
                ' Validation runs before the write, so a value it rejects by raising leaves the
                ' old text in place. The bounds are 0 and 50 here, 100 for the description and 200
                ' for the input.
                Validation.ValidateText(value, "Work Short Name", 0, 50)
                _WorkShortName = value
                OnPropertyChanged("WorkShortName")
            End Set
        End Property

        Public Property WorkDescription() As String
            Get
                Return _WorkDescription
            End Get
            Set(ByVal value As String)
                If _WorkDescription = value Then Return
                Validation.ValidateText(value, "Work Description", 0, 100)
                _WorkDescription = value
                OnPropertyChanged("WorkDescription")
            End Set
        End Property

        Public Property WorkInput() As String
            Get
                Return _WorkInput
            End Get
            Set(ByVal value As String)
                If _WorkInput = value Then Return
                Validation.ValidateText(value, "Work Input", 0, 200)
                _WorkInput = value
                OnPropertyChanged("WorkInput")
            End Set
        End Property

        Public Property WorkKey() As String
            Get
                Return _WorkKey
            End Get
            Set(ByVal value As String)
                If _WorkKey = value Then Return
                Validation.ValidateText(value, "Work Key", 0, 50)
                _WorkKey = value
                OnPropertyChanged("WorkKey")
            End Set
        End Property

        Public Property NoFurtherAction() As Boolean
            Get
                Return _NoFurtherAction
            End Get
            Set(ByVal value As Boolean)
                If _NoFurtherAction = value Then Return
                _NoFurtherAction = value
                OnPropertyChanged("NoFurtherAction")
            End Set
        End Property

        ''' <summary>
        ''' Overrides the base member, so code holding this item as an IQStaticItem reads this
        ''' field.
        ''' </summary>
        Public Overrides Property IsDefault() As Boolean
            Get
                Return _IsDefault
            End Get
            Set(ByVal value As Boolean)
                If _IsDefault = value Then Return
                _IsDefault = value
                OnPropertyChanged("IsDefault")
            End Set
        End Property

        Public Overrides Property IsDeleted() As Boolean
            Get
                Return _IsDeleted
            End Get
            Set(ByVal value As Boolean)
                If _IsDeleted = value Then Return
                _IsDeleted = value
                OnPropertyChanged("IsDeleted")
            End Set
        End Property

#End Region

#Region " API Methods "
        Function GetAPIModel() As webApi.Work
            Dim p As New webApi.Work

            p.id = Me.ID
            p.workShortName = Me.WorkShortName
            p.workDescription = Me.WorkDescription
            p.workInput = Me.WorkInput
            p.workKey = Me.WorkKey
            p.noFurtherAction = Me.NoFurtherAction
            p.isDefault = Me.IsDefault
            p.isDeleted = Me.IsDeleted

            Return p
        End Function

        ''' <summary>
        ''' Builds a new Work and fills it through the two-argument overload.
        ''' </summary>
        Shared Function SetAPIModel(ByVal api As webApi.Work) As Work
            Return DBC_Work.SetAPIModel(api, New Work)
        End Function

        ''' <summary>
        ''' Fills and returns the caller's own instance. Each assignment uses a public setter, so an
        ''' over-limit string raises after ID and any earlier properties have already been
        ''' overwritten.
        ''' </summary>
        Shared Function SetAPIModel(ByVal api As webApi.Work, itm As Work) As Work
            Dim p As Work = itm

            p.ID = api.id
            p.WorkShortName = api.workShortName
            p.WorkDescription = api.workDescription
            p.WorkInput = api.workInput
            p.WorkKey = api.workKey
            p.NoFurtherAction = api.noFurtherAction
            p.IsDefault = api.isDefault
            p.IsDeleted = api.isDeleted

            Return p
        End Function
#End Region


#Region " Collection "
        ''' <summary>
        ''' MustInherit with a protected constructor means only derived classes can create this Work
        ''' collection.
        ''' </summary>
        Public MustInherit Class Collection
            Inherits IQStaticItem.Collection(Of Work)

            Protected Sub New()

            End Sub

        End Class
#End Region

    End Class

End Namespace
