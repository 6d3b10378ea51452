' Holds one work status record as a set of change-tracked properties and converts it to and from
' the webApi.WorkStatus transfer object. Each setter exits early when the new value equals the
' stored one, so OnPropertyChanged is raised only for real changes. The three text setters also
' pass the value to Validation.ValidateText with a length range before storing it. GetAPIModel
' copies the current values out, and the two SetAPIModel overloads push an API object's values
' back in through those same setters, so incoming data gets the same checks and notifications as
' edits. The nested Collection class fixes the list type to WorkStatus items.
Option Strict Off
Option Explicit On

Namespace DBClasses

    ''' <summary>
    ''' Business Model object for WorkStatus
    ''' database table: tblWorkStatus
    ''' Generated from: PF_WorkStatus
    ''' </summary> 
    Public MustInherit Class DBC_WorkStatus
        Inherits IQStaticItem

#Region "Properties"

#Region "SQL_INSERT, SQL_UPDATE"

        ''' <summary>
        ''' Starts as an empty string rather than Nothing. VB's string = treats Nothing and "" as
        ''' equal, so assigning Nothing to a fresh instance exits at the equality check and leaves
        ''' the field as "" without a notification.
        ''' </summary>
        Private _WorkStatusShortName As String = ""
        ''' <summary>
        ''' Database table column: tblWorkStatus.WorkStatusShortName varchar(50) <br/>
        ''' Generated from: PF_WorkStatus.WorkStatusShortName varchar(50) <br/>
        ''' Title: Short Name
        ''' </summary> 
        Public Property WorkStatusShortName() As String
            Get
                Return _WorkStatusShortName
            End Get
            Set(ByVal Value As String)
                If _WorkStatusShortName = Value Then
                    Exit Property
                End If
                ' Runs before the field is written, with a range of 0 to 50 matching the
                ' varchar(50) column, so whatever ValidateText does with a bad value happens while
                ' the old value is still stored.
                Validation.ValidateText(Value, "Work Status Short Name", 0, 50)
                _WorkStatusShortName = Value
                OnPropertyChanged("WorkStatusShortName")
            End Set
        End Property
        Private _WorkStatusDescription As String = ""
        ''' <summary>
        ''' Database table column: tblWorkStatus.WorkStatusDescription varchar(100) <br/>
        ''' Generated from: PF_WorkStatus.WorkStatusDescription varchar(100) <br/>
        ''' Title: Description
        ''' </summary> 
        Public Property WorkStatusDescription() As String
            Get
                Return _WorkStatusDescription
            End Get
            Set(ByVal Value As String)
                If _WorkStatusDescription = Value Then
                    Exit Property
                End If
                ' Same check with the 100-character limit of the description column.
                Validation.ValidateText(Value, "Work Status Description", 0, 100)
                _WorkStatusDescription = Value
                OnPropertyChanged("WorkStatusDescription")
            End Set
        End Property
        Private _WorkStatusKey As String = ""
        ''' <summary>
        ''' Database table column: tblWorkStatus.WorkStatusKey varchar(50) <br/>
        ''' Generated from: PF_WorkStatus.WorkStatusKey varchar(50) <br/>
        ''' Title: Key
        ''' </summary> 
        Public Property WorkStatusKey() As String
            Get
                Return _WorkStatusKey
            End Get
            Set(ByVal Value As String)
                If _WorkStatusKey = Value Then
                    Exit Property
                End If
                Validation.ValidateText(Value, "Work Status Key", 0, 50)
                _WorkStatusKey = Value
                OnPropertyChanged("WorkStatusKey")
            End Set
        End Property
        ''' <summary>
        ''' Backs an override of a base member, so code working with items through IQStaticItem
        ''' reads and writes this field; the same holds for IsDeleted.
        ''' </summary>
        Private _IsDefault As Boolean
        ''' <summary>
        ''' Database table column: tblWorkStatus.IsDefault bit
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
        ''' Database table column: tblWorkStatus.IsDeleted bit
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

#Region "SQL_READ"

        ''' <summary>
        ''' The setter keeps the array reference it is given rather than a copy, so later changes
        ''' made to that array by its owner are seen here too.
        ''' </summary>
        Private _TS() As Byte
        ''' <summary>
        ''' Database table column: tblWorkStatus.TS timestamp
        ''' </summary> 
        Public Property TS() As Byte()
            Get
                Return _TS
            End Get
            Set(ByVal Value() As Byte)
                ' Compares contents through Validation.CompareByteArray rather than by reference;
                ' a result of 0 counts as unchanged, so assigning an equal array raises no
                ' notification.
                If Validation.CompareByteArray(_TS, Value) = 0 Then
                    Exit Property
                End If
                _TS = Value
                OnPropertyChanged("TS")
            End Set
        End Property
        ''' <summary>
        ''' Now is read when the instance is constructed, so a new object carries its creation time
        ''' until a loaded or API value replaces it; _ModifiedDate behaves the same way.
        ''' </summary>
        Private _CreatedDate As Date = Now
        ''' <summary>
        ''' Database table column: tblWorkStatus.CreatedDate datetime
        ''' </summary> 
        Public Property CreatedDate() As Date
            Get
                Return _CreatedDate
            End Get
            Set(ByVal value As Date)
                If _CreatedDate = value Then
                    Exit Property
                End If
                _CreatedDate = value
                OnPropertyChanged("CreatedDate")
            End Set
        End Property
        ''' <summary>
        ''' Defaults to 1, the column default in the summary below, until a real value is assigned;
        ''' _ModifiedByUserID starts the same way.
        ''' </summary>
        Private _CreatedByUserID As Integer = 1
        ''' <summary>
        ''' Database table column: tblWorkStatus.CreatedByUserID int <br/>
        ''' Default Value: 1
        ''' </summary> 
        Public Property CreatedByUserID() As Integer
            Get
                Return _CreatedByUserID
            End Get
            Set(ByVal Value As Integer)
                If _CreatedByUserID = Value Then
                    Exit Property
                End If
                _CreatedByUserID = Value
                OnPropertyChanged("CreatedByUserID")
            End Set
        End Property
        Private _ModifiedDate As Date = Now
        ''' <summary>
        ''' Database table column: tblWorkStatus.ModifiedDate datetime
        ''' </summary> 
        Public Property ModifiedDate() As Date
            Get
                Return _ModifiedDate
            End Get
            Set(ByVal value As Date)
                If _ModifiedDate = value Then
                    Exit Property
                End If
                _ModifiedDate = value
                OnPropertyChanged("ModifiedDate")
            End Set
        End Property
        Private _ModifiedByUserID As Integer = 1
        ''' <summary>
        ''' Database table column: tblWorkStatus.ModifiedByUserID int <br/>
        ''' Default Value: 1
        ''' </summary> 
        Public Property ModifiedByUserID() As Integer
            Get
                Return _ModifiedByUserID
            End Get
            Set(ByVal Value As Integer)
                If _ModifiedByUserID = Value Then
                    Exit Property
                End If
                _ModifiedByUserID = Value
                OnPropertyChanged("ModifiedByUserID")
            End Set
        End Property

#End Region
#End Region

#Region "Get API"

        ''' <summary>
        ''' Builds a new transfer object from 11 values, including ID from the base class, and
        ''' leaves this instance unchanged. TS is handed over as the same array reference, so the
        ''' returned object and this one share those bytes.
        ''' </summary>
        Public Function GetAPIModel() As webApi.WorkStatus

            Dim itm As New webApi.WorkStatus
            With itm
                .id = Me.ID
                .workStatusShortName = Me.WorkStatusShortName
                .workStatusDescription = Me.WorkStatusDescription
                .workStatusKey = Me.WorkStatusKey
                .isDefault = Me.IsDefault
                .isDeleted = Me.IsDeleted
                .tS = Me.TS
                .createdDate = Me.CreatedDate
                .createdByUserID = Me.CreatedByUserID
                .modifiedDate = Me.ModifiedDate
                .modifiedByUserID = Me.ModifiedByUserID
            End With
            Return itm
        End Function

#End Region

#Region "Set API"

        ''' <summary>
        ''' Creates a fresh WorkStatus and fills it through the two-argument overload.
        ''' </summary>
        Public Overloads Shared Function SetAPIModel(ByVal api As webApi.WorkStatus) As WorkStatus
            Dim itm As New WorkStatus
            Return SetAPIModel(api, itm)
        End Function

        ''' <summary>
        ''' Fills an existing item in place and returns that same instance. Values go through the
        ''' property setters, so text is validated and each value that differs raises
        ''' OnPropertyChanged, while equal values raise nothing. ID is set first; if ValidateText
        ''' throws on a text value, the assignments before it have already taken effect.
        ''' </summary>
        Public Overloads Shared Function SetAPIModel(ByVal api As webApi.WorkStatus, ByVal itm As WorkStatus) As WorkStatus
            With itm
                .ID = api.id
                .WorkStatusShortName = api.workStatusShortName
                .WorkStatusDescription = api.workStatusDescription
                .WorkStatusKey = api.workStatusKey
                .IsDefault = api.isDefault
                .IsDeleted = api.isDeleted
                .TS = api.tS
                .CreatedDate = api.createdDate
                .CreatedByUserID = api.createdByUserID
                .ModifiedDate = api.modifiedDate
                .ModifiedByUserID = api.modifiedByUserID
            End With
            Return itm
        End Function

#End Region

        ''' <summary>
        ''' Fixes the generic base collection to WorkStatus items and adds no members of its own.
        ''' </summary>
        Public MustInherit Class Collection
            Inherits IQStaticItem.Collection(Of WorkStatus)

        End Class

    End Class
End Namespace
