' Defines five serializable data classes that carry address lookups, time zone and country
' records, campaign statistics, setup details and issue lists to and from a WCF service under one
' data contract namespace. The DataContractSerializer reads and writes each public property marked
' DataMember, and the classes also carry SerializableAttribute so they can go through the binary
' formatter, which works on the private fields instead. Each class keeps any unknown incoming
' members in ExtensionData so they are written back out when the object is sent again. Every
' property setter compares the new value with the stored one and raises PropertyChanged only when
' it differs, so data-bound views refresh.
Option Strict On
Option Explicit On


Namespace RallatecWebDB
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="SEPAFLookup", [Namespace]:="http://schemas.datacontract.org/2004/07/Rallatec.wcf"),  _
     System.SerializableAttribute()>  _
    Partial Public Class SEPAFLookup
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' SEPAFLookup holds one address record: four address lines, town, county, postcode and an
        ''' array of house entries. This field is marked NonSerialized so the binary formatter skips
        ''' it, while the DataContractSerializer fills it through the ExtensionData property
        ''' instead.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' OptionalField lets the binary formatter read an older stream that lacks this field
        ''' without throwing, and the field then keeps its default of Nothing; the same holds for
        ''' every field marked this way below.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private Address1Field As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private Address2Field As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private Address3Field As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private Address4Field As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CountyField As String
        
        ''' <summary>
        ''' The array is stored and handed out as the same instance, so a caller that changes its
        ''' elements changes this object's data without passing through the setter.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private HousesField() As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PostCodeField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private TownField As String
        
        ''' <summary>
        ''' During deserialization the DataContractSerializer places here any members it finds that
        ''' match no DataMember on this class, and it writes them back on serialization, so a newer
        ''' service's extra data survives a round trip. BrowsableAttribute(false) hides the property
        ''' from property grids.
        ''' </summary>
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                ' Unlike the data properties, this setter stores the value without comparing it
                ' and raises no PropertyChanged.
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' With no Name given, the wire name of this member is the property name itself, so
        ''' renaming Address1 changes the contract and the service would no longer match it. With no
        ''' Order given, the serializer writes members in alphabetical order, which is the order
        ''' they appear in here.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Address1() As String
            Get
                Return Me.Address1Field
            End Get
            Set
                ' For strings this is a reference test, not a text test: assigning a different
                ' string instance that holds the same text still counts as a change and raises the
                ' event. Assigning the very instance already stored is skipped.
                If (Object.ReferenceEquals(Me.Address1Field, value) <> true) Then
                    Me.Address1Field = value
                    ' The event fires after the field is assigned, so a handler that reads
                    ' Address1 sees the new value. The name passed must match the property name
                    ' exactly, or a bound view will not refresh.
                    Me.RaisePropertyChanged("Address1")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Address2() As String
            Get
                Return Me.Address2Field
            End Get
            Set
                If (Object.ReferenceEquals(Me.Address2Field, value) <> true) Then
                    Me.Address2Field = value
                    Me.RaisePropertyChanged("Address2")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Address3() As String
            Get
                Return Me.Address3Field
            End Get
            Set
                If (Object.ReferenceEquals(Me.Address3Field, value) <> true) Then
                    Me.Address3Field = value
                    Me.RaisePropertyChanged("Address3")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Address4() As String
            Get
                Return Me.Address4Field
            End Get
            Set
                If (Object.ReferenceEquals(Me.Address4Field, value) <> true) Then
                    Me.Address4Field = value
                    Me.RaisePropertyChanged("Address4")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property County() As String
            Get
                Return Me.CountyField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CountyField, value) <> true) Then
                    Me.CountyField = value
                    Me.RaisePropertyChanged("County")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Houses() As String()
            Get
                Return Me.HousesField
            End Get
            Set
                ' Because only the array reference is compared, changing an element in place
                ' raises no event, and bound views stay stale until a new array is assigned.
                If (Object.ReferenceEquals(Me.HousesField, value) <> true) Then
                    Me.HousesField = value
                    Me.RaisePropertyChanged("Houses")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property PostCode() As String
            Get
                Return Me.PostCodeField
            End Get
            Set
                ' Assigning Nothing when the field is already Nothing is skipped, since
                ' ReferenceEquals(Nothing, Nothing) is True. Assigning Nothing over a stored
                ' postcode raises the event.
                If (Object.ReferenceEquals(Me.PostCodeField, value) <> true) Then
                    Me.PostCodeField = value
                    Me.RaisePropertyChanged("PostCode")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Town() As String
            Get
                Return Me.TownField
            End Get
            Set
                If (Object.ReferenceEquals(Me.TownField, value) <> true) Then
                    Me.TownField = value
                    Me.RaisePropertyChanged("Town")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Subscribers attach to each instance separately, and each class here declares its own
        ''' event and helper rather than sharing a base class.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' All setters in this class go through this helper. It is Protected so members in another
        ''' part of this partial class can raise the same notification.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' PropertyChangedEvent is the backing delegate that Visual Basic creates for the
            ' event. Copying it into a local first means that a handler removed on another thread
            ' between the test and the call cannot leave a null delegate to invoke.
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            ' With no subscribers the delegate is Nothing and the notification is dropped, which
            ' is the normal case while the serializer fills a fresh object.
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="SEWebTimeZoneCountry", [Namespace]:="http://schemas.datacontract.org/2004/07/Rallatec.wcf"),  _
     System.SerializableAttribute()>  _
    Partial Public Class SEWebTimeZoneCountry
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' SEWebTimeZoneCountry carries one country row with its region, language and time zone as
        ''' text, plus the LanguageKey flag.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CountryCodeField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CountryNameField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private LanguageField As String
        
        ''' <summary>
        ''' A Boolean cannot be Nothing, so a message that omits LanguageKey and one that sends
        ''' False both leave this field False.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private LanguageKeyField As Boolean
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private RegionCodeField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private RegionNameField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private TimeZoneField As String
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property CountryCode() As String
            Get
                Return Me.CountryCodeField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CountryCodeField, value) <> true) Then
                    Me.CountryCodeField = value
                    Me.RaisePropertyChanged("CountryCode")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property CountryName() As String
            Get
                Return Me.CountryNameField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CountryNameField, value) <> true) Then
                    Me.CountryNameField = value
                    Me.RaisePropertyChanged("CountryName")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Language() As String
            Get
                Return Me.LanguageField
            End Get
            Set
                If (Object.ReferenceEquals(Me.LanguageField, value) <> true) Then
                    Me.LanguageField = value
                    Me.RaisePropertyChanged("Language")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property LanguageKey() As Boolean
            Get
                Return Me.LanguageKeyField
            End Get
            Set
                ' Value-typed members use Equals instead of ReferenceEquals. For example, with
                ' LanguageKey False, assigning False raises nothing, and assigning True stores it
                ' and raises the event once.
                If (Me.LanguageKeyField.Equals(value) <> true) Then
                    Me.LanguageKeyField = value
                    Me.RaisePropertyChanged("LanguageKey")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property RegionCode() As String
            Get
                Return Me.RegionCodeField
            End Get
            Set
                If (Object.ReferenceEquals(Me.RegionCodeField, value) <> true) Then
                    Me.RegionCodeField = value
                    Me.RaisePropertyChanged("RegionCode")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property RegionName() As String
            Get
                Return Me.RegionNameField
            End Get
            Set
                If (Object.ReferenceEquals(Me.RegionNameField, value) <> true) Then
                    Me.RegionNameField = value
                    Me.RaisePropertyChanged("RegionName")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property TimeZone() As String
            Get
                Return Me.TimeZoneField
            End Get
            Set
                If (Object.ReferenceEquals(Me.TimeZoneField, value) <> true) Then
                    Me.TimeZoneField = value
                    Me.RaisePropertyChanged("TimeZone")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' This helper works the same way as the one in SEPAFLookup but belongs to this class
        ''' alone, so an event subscriber here hears only changes to SEWebTimeZoneCountry
        ''' properties.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="SECampaignStatistic", [Namespace]:="http://schemas.datacontract.org/2004/07/Rallatec.wcf"),  _
     System.SerializableAttribute()>  _
    Partial Public Class SECampaignStatistic
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' SECampaignStatistic pairs a data key and a data set name and unique ID with two numeric
        ''' values, one labelled for the campaign and one for today.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DataKeyField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DataSetNameField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DataSetUniqueIDField As String
        
        ''' <summary>
        ''' A Double field that no message supplies stays 0.0, so a zero value cannot tell a missing
        ''' member from one sent as zero.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DataValueCampaignField As Double
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DataValueTodayField As Double
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property DataKey() As String
            Get
                Return Me.DataKeyField
            End Get
            Set
                If (Object.ReferenceEquals(Me.DataKeyField, value) <> true) Then
                    Me.DataKeyField = value
                    Me.RaisePropertyChanged("DataKey")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property DataSetName() As String
            Get
                Return Me.DataSetNameField
            End Get
            Set
                If (Object.ReferenceEquals(Me.DataSetNameField, value) <> true) Then
                    Me.DataSetNameField = value
                    Me.RaisePropertyChanged("DataSetName")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property DataSetUniqueID() As String
            Get
                Return Me.DataSetUniqueIDField
            End Get
            Set
                If (Object.ReferenceEquals(Me.DataSetUniqueIDField, value) <> true) Then
                    Me.DataSetUniqueIDField = value
                    Me.RaisePropertyChanged("DataSetUniqueID")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property DataValueCampaign() As Double
            Get
                Return Me.DataValueCampaignField
            End Get
            Set
                ' Double.Equals treats NaN as equal to NaN, so assigning NaN to a field that
                ' already holds NaN raises no event, even though NaN = NaN is False in ordinary
                ' comparison.
                If (Me.DataValueCampaignField.Equals(value) <> true) Then
                    Me.DataValueCampaignField = value
                    Me.RaisePropertyChanged("DataValueCampaign")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property DataValueToday() As Double
            Get
                Return Me.DataValueTodayField
            End Get
            Set
                ' Double.Equals also treats 0.0 and -0.0 as equal, so assigning -0.0 over 0.0 is
                ' skipped and the stored sign stays unchanged.
                If (Me.DataValueTodayField.Equals(value) <> true) Then
                    Me.DataValueTodayField = value
                    Me.RaisePropertyChanged("DataValueToday")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="SERallatecSetup", [Namespace]:="http://schemas.datacontract.org/2004/07/Rallatec.wcf"),  _
     System.SerializableAttribute()>  _
    Partial Public Class SERallatecSetup
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' SERallatecSetup carries setup details as text: the DBVersion and EXEVersion strings, an
        ''' executable path, PCID and UsedBy.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Both version members are plain strings with no parsing or checks, so any ordering or
        ''' comparison of versions is left to the code that reads them.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DBVersionField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private EXEPathField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private EXEVersionField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PCIDField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private UsedByField As String
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property DBVersion() As String
            Get
                Return Me.DBVersionField
            End Get
            Set
                If (Object.ReferenceEquals(Me.DBVersionField, value) <> true) Then
                    Me.DBVersionField = value
                    Me.RaisePropertyChanged("DBVersion")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property EXEPath() As String
            Get
                Return Me.EXEPathField
            End Get
            Set
                If (Object.ReferenceEquals(Me.EXEPathField, value) <> true) Then
                    Me.EXEPathField = value
                    Me.RaisePropertyChanged("EXEPath")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property EXEVersion() As String
            Get
                Return Me.EXEVersionField
            End Get
            Set
                If (Object.ReferenceEquals(Me.EXEVersionField, value) <> true) Then
                    Me.EXEVersionField = value
                    Me.RaisePropertyChanged("EXEVersion")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property PCID() As String
            Get
                Return Me.PCIDField
            End Get
            Set
                If (Object.ReferenceEquals(Me.PCIDField, value) <> true) Then
                    Me.PCIDField = value
                    Me.RaisePropertyChanged("PCID")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property UsedBy() As String
            Get
                Return Me.UsedByField
            End Get
            Set
                If (Object.ReferenceEquals(Me.UsedByField, value) <> true) Then
                    Me.UsedByField = value
                    Me.RaisePropertyChanged("UsedBy")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="SERallatecIssues", [Namespace]:="http://schemas.datacontract.org/2004/07/Rallatec.wcf"),  _
     System.SerializableAttribute()>  _
    Partial Public Class SERallatecIssues
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' SERallatecIssues bundles four arrays in one message: issues, priorities, statuses and
        ''' users. The arrays are independent members, and nothing in this class links or checks
        ''' them against each other.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Each array may arrive as Nothing, or as an empty array, when the message supplies no
        ''' entries, so readers should test for both before looping.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private IssuesField() As SERallatecIssue
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PrioritiesField() As SERallatecIssuePriority
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private StatusesField() As SERallatecIssueStatus
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private UsersField() As SERallatecIssueUser
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Issues() As SERallatecIssue()
            Get
                Return Me.IssuesField
            End Get
            Set
                ' Replacing the whole Issues array raises the event once, whereas changing an
                ' issue inside the current array goes unseen by this class.
                If (Object.ReferenceEquals(Me.IssuesField, value) <> true) Then
                    Me.IssuesField = value
                    Me.RaisePropertyChanged("Issues")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Priorities() As SERallatecIssuePriority()
            Get
                Return Me.PrioritiesField
            End Get
            Set
                If (Object.ReferenceEquals(Me.PrioritiesField, value) <> true) Then
                    Me.PrioritiesField = value
                    Me.RaisePropertyChanged("Priorities")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Statuses() As SERallatecIssueStatus()
            Get
                Return Me.StatusesField
            End Get
            Set
                If (Object.ReferenceEquals(Me.StatusesField, value) <> true) Then
                    Me.StatusesField = value
                    Me.RaisePropertyChanged("Statuses")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Users() As SERallatecIssueUser()
            Get
                Return Me.UsersField
            End Get
            Set
                If (Object.ReferenceEquals(Me.UsersField, value) <> true) Then
                    Me.UsersField = value
                    Me.RaisePropertyChanged("Users")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Each setter in this class fires this event for its own member name, for example
        ''' Priorities or Users.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' As in the other classes, the local copy guards against the handler list going to
            ' Nothing between the null test and the invoke.
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                ' The sender passed is this SERallatecIssues instance, and the arguments carry
                ' only the property name, not the old or new value.
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
End Namespace
