' Represents one sub-option of a work option, linked to its parent by WorkOptionID, with
' change-tracked properties and conversion to and from webApi.WorkSubOption. Setters return early
' on an equal value, text setters run Validation.ValidateText with each column's length range
' before storing, and every stored change raises OnPropertyChanged with the property name.
' GetAPIModel copies nine values out, and the SetAPIModel overloads copy them back through the
' setters, either into a new WorkSubOption or into one the caller passes. Unlike the work status
' record, this class has no timestamp or audit columns.
Option Strict Off
Option Explicit On

Namespace DBClasses

    ''' <summary>
    ''' Business Model object for WorkSubOption
    ''' database table: tblWorkSubOption
    ''' Generated from: PF_WorkSubOption
    ''' </summary> 
    Public MustInherit Class DBC_WorkSubOption
        Inherits IQStaticItem

#Region "Properties"

#Region "SQL_INSERT, SQL_UPDATE"

        ''' <summary>
        ''' Holds the parent work option's ID. It defaults to 0 and has no range check, so any
        ''' integer is accepted.
        ''' </summary>
        Private _WorkOptionID As Integer
        ''' <summary>
        ''' Database table column: tblWorkSubOption.WorkOptionID int
        ''' </summary> 
        Public Property WorkOptionID() As Integer
            Get
                Return _WorkOptionID
            End Get
            Set(ByVal value As Integer)
                If _WorkOptionID = value Then
                    Exit Property
                End If
                _WorkOptionID = value
                OnPropertyChanged("WorkOptionID")
            End Set
        End Property
        ''' <summary>
        ''' Starts as "", so under VB's string comparison, where Nothing equals "", assigning
        ''' Nothing leaves the field empty and raises no notification.
        ''' </summary>
        Private _WorkSubOptionShortName As String = ""
        ''' <summary>
        ''' Database table column: tblWorkSubOption.WorkSubOptionShortName varchar(50) <br/>
        ''' Generated from: PF_WorkSubOption.WorkSubOptionShortName varchar(50) <br/>
        ''' Title: Short Name
        ''' </summary> 
        Public Property WorkSubOptionShortName() As String
            Get
                Return _WorkSubOptionShortName
            End Get
            Set(ByVal Value As String)
                If _WorkSubOptionShortName = Value Then
                    Exit Property
                End If
                ' Validation runs before assignment, with 0 to 50 characters matching the
                ' varchar(50) column.
                Validation.ValidateText(Value, "Work Sub Option Short Name", 0, 50)
                _WorkSubOptionShortName = Value
                OnPropertyChanged("WorkSubOptionShortName")
            End Set
        End Property
        Private _WorkSubOptionDescription As String = ""
        ''' <summary>
        ''' Database table column: tblWorkSubOption.WorkSubOptionDescription varchar(100) <br/>
        ''' Generated from: PF_WorkSubOption.WorkSubOptionDescription varchar(100) <br/>
        ''' Title: Description
        ''' </summary> 
        Public Property WorkSubOptionDescription() As String
            Get
                Return _WorkSubOptionDescription
            End Get
            Set(ByVal Value As String)
                If _WorkSubOptionDescription = Value Then
                    Exit Property
                End If
                Validation.ValidateText(Value, "Work Sub Option Description", 0, 100)
                _WorkSubOptionDescription = Value
                OnPropertyChanged("WorkSubOptionDescription")
            End Set
        End Property
        Private _WorkSubOptionInput As String = ""
        ''' <summary>
        ''' Database table column: tblWorkSubOption.WorkSubOptionInput varchar(200) <br/>
        ''' Generated from: PF_WorkSubOption.WorkSubOptionInput varchar(200) <br/>
        ''' Title: Input
        ''' </summary> 
        Public Property WorkSubOptionInput() As String
            Get
                Return _WorkSubOptionInput
            End Get
            Set(ByVal Value As String)
                If _WorkSubOptionInput = Value Then
                    Exit Property
                End If
                ' Allows 0 to 200 characters, the widest text column here, matching varchar(200).
                Validation.ValidateText(Value, "Work Sub Option Input", 0, 200)
                _WorkSubOptionInput = Value
                OnPropertyChanged("WorkSubOptionInput")
            End Set
        End Property
        Private _WorkSubOptionKey As String = ""
        ''' <summary>
        ''' Database table column: tblWorkSubOption.WorkSubOptionKey varchar(50) <br/>
        ''' Generated from: PF_WorkSubOption.WorkSubOptionKey varchar(50) <br/>
        ''' Title: Key
        ''' </summary> 
        Public Property WorkSubOptionKey() As String
            Get
                Return _WorkSubOptionKey
            End Get
            Set(ByVal Value As String)
                If _WorkSubOptionKey = Value Then
                    Exit Property
                End If
                Validation.ValidateText(Value, "Work Sub Option Key", 0, 50)
                _WorkSubOptionKey = Value
                OnPropertyChanged("WorkSubOptionKey")
            End Set
        End Property
        ''' <summary>
        ''' Starts at 1, the same value as the DB default, so a new sub-option that is never given
        ''' an index agrees with what the column would hold; unlike the text properties, no range is
        ''' checked.
        ''' </summary>
        Private _SubOptionIndex As Integer = 1
        ''' <summary>
        ''' Database table column: tblWorkSubOption.SubOptionIndex int <br/>
        ''' Generated from: PF_WorkSubOption.SubOptionIndex int <br/>
        ''' DB Default: 1 <br/>
        ''' Title: Index
        ''' </summary> 
        Public Property SubOptionIndex() As Integer
            Get
                Return _SubOptionIndex
            End Get
            Set(ByVal Value As Integer)
                If _SubOptionIndex = Value Then
                    Exit Property
                End If
                _SubOptionIndex = Value
                OnPropertyChanged("SubOptionIndex")
            End Set
        End Property
        ''' <summary>
        ''' IsDefault and IsDeleted override base members, so code handling items through
        ''' IQStaticItem reaches these fields.
        ''' </summary>
        Private _IsDefault As Boolean
        ''' <summary>
        ''' Database table column: tblWorkSubOption.IsDefault bit
        ''' </summary> 
        Public Overrides Property IsDefault() As Boolean
            Get
                Return _IsDefault
            End Get
            Set(ByVal value As Boolean)
                If _IsDefault = value Then
                    Exit Property
                End If
                _IsDefault = value
                OnPropertyChanged("IsDefault")
            End Set
        End Property
        Private _IsDeleted As Boolean
        ''' <summary>
        ''' Database table column: tblWorkSubOption.IsDeleted bit
        ''' </summary> 
        Public Overrides Property IsDeleted() As Boolean
            Get
                Return _IsDeleted
            End Get
            Set(ByVal value As Boolean)
                If _IsDeleted = value Then
                    Exit Property
                End If
                _IsDeleted = value
                OnPropertyChanged("IsDeleted")
            End Set
        End Property

#End Region
#End Region

#Region "Get API"

        ''' <summary>
        ''' Copies nine values, including ID from the base class, into a new transfer object and
        ''' leaves this instance unchanged.
        ''' </summary>
        Public Function GetAPIModel() As webApi.WorkSubOption

            Dim itm As New webApi.WorkSubOption
            With itm
                .id = Me.ID
                .workOptionID = Me.WorkOptionID
                .workSubOptionShortName = Me.WorkSubOptionShortName
                .workSubOptionDescription = Me.WorkSubOptionDescription
                .workSubOptionInput = Me.WorkSubOptionInput
                .workSubOptionKey = Me.WorkSubOptionKey
                .subOptionIndex = Me.SubOptionIndex
                .isDefault = Me.IsDefault
                .isDeleted = Me.IsDeleted
            End With
            Return itm
        End Function

#End Region

#Region "Set API"

        ''' <summary>
        ''' Shorthand for filling a brand-new WorkSubOption through the two-argument overload.
        ''' </summary>
        Public Overloads Shared Function SetAPIModel(ByVal api As webApi.WorkSubOption) As WorkSubOption
            Dim itm As New WorkSubOption
            Return SetAPIModel(api, itm)
        End Function

        ''' <summary>
        ''' Writes every value through the setters and returns the same itm. For example, if itm
        ''' already has SubOptionIndex 1 and api.subOptionIndex is 1, that setter exits early and
        ''' raises nothing. A changed short name, by contrast, is validated and then raises
        ''' OnPropertyChanged("WorkSubOptionShortName").
        ''' </summary>
        Public Overloads Shared Function SetAPIModel(ByVal api As webApi.WorkSubOption, ByVal itm As WorkSubOption) As WorkSubOption
            With itm
                .ID = api.id
                .WorkOptionID = api.workOptionID
                .WorkSubOptionShortName = api.workSubOptionShortName
                .WorkSubOptionDescription = api.workSubOptionDescription
                .WorkSubOptionInput = api.workSubOptionInput
                .WorkSubOptionKey = api.workSubOptionKey
                .SubOptionIndex = api.subOptionIndex
                .IsDefault = api.isDefault
                .IsDeleted = api.isDeleted
            End With
            Return itm
        End Function

#End Region

        ''' <summary>
        ''' Fixes the generic base collection to WorkSubOption items and adds no members of its own.
        ''' </summary>
        Public MustInherit Class Collection
            Inherits IQStaticItem.Collection(Of WorkSubOption)

        End Class

    End Class
End Namespace
