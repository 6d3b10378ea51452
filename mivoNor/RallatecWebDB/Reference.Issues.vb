Option Strict On
Option Explicit On


Namespace RallatecWebDB

    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="SERallatecIssue", [Namespace]:="http://schemas.datacontract.org/2004/07/Rallatec.wcf"),  _
     System.SerializableAttribute()>  _
    Partial Public Class SERallatecIssue
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' One issue in the log. Tags holds the tag words without the leading #.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' OptionalField lets a serialized stream that lacks this field still load. The field then
        ''' keeps its default of 0.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private IssueIDField As Integer
        
        ''' <summary>
        ''' This integer key has the same name and type as SERallatecIssuePriority.IssuePriorityID,
        ''' so an issue can be matched to an entry in a priority list.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private IssuePriorityIDField As Integer
        
        ''' <summary>
        ''' This integer key has the same name and type as SERallatecIssueStatus.IssueStatusID, so
        ''' the two can be matched the same way.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private IssueStatusIDField As Integer
        
        ''' <summary>
        ''' This can be Nothing when no tags were sent. The SEWeb.RallatecIssue constructor checks
        ''' for that before building its tag items.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private TagsField() As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private TitleField As String
        
        ''' <summary>
        ''' This holds the issue's SERallatecIssueUpdate entries. It stays Nothing if the payload
        ''' carried none, so readers must test it before looping.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private UpdatesField() As SERallatecIssueUpdate
        
        ''' <summary>
        ''' Through IExtensibleDataObject, the data contract serializer keeps members it does not
        ''' recognise here and writes them back out. Data from a newer service shape therefore
        ''' survives a read and resend. Browsable(false) hides the property from designers and
        ''' property grids.
        ''' </summary>
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' DataMember with no Name uses the property name as the element name, and members without
        ''' Order go out in alphabetical order. Renaming this property changes the contract with the
        ''' service.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property IssueID() As Integer
            Get
                Return Me.IssueIDField
            End Get
            Set
                ' Integers are compared by value, so setting the same number again raises no
                ' PropertyChanged and bound views are not refreshed for nothing.
                If (Me.IssueIDField.Equals(value) <> true) Then
                    Me.IssueIDField = value
                    Me.RaisePropertyChanged("IssueID")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property IssuePriorityID() As Integer
            Get
                Return Me.IssuePriorityIDField
            End Get
            Set
                If (Me.IssuePriorityIDField.Equals(value) <> true) Then
                    Me.IssuePriorityIDField = value
                    Me.RaisePropertyChanged("IssuePriorityID")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property IssueStatusID() As Integer
            Get
                Return Me.IssueStatusIDField
            End Get
            Set
                If (Me.IssueStatusIDField.Equals(value) <> true) Then
                    Me.IssueStatusIDField = value
                    Me.RaisePropertyChanged("IssueStatusID")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' The array is handed out by reference, so a caller who changes an element in place
        ''' changes this issue's tags without any notification.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Tags() As String()
            Get
                Return Me.TagsField
            End Get
            Set
                ' The check is on the array reference only. Replacing elements inside the same
                ' array raises nothing, which is why SEWeb.RallatecIssue.DeleteTag assigns a new
                ' array from ToArray so that "Tags" is announced.
                If (Object.ReferenceEquals(Me.TagsField, value) <> true) Then
                    Me.TagsField = value
                    Me.RaisePropertyChanged("Tags")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Title() As String
            Get
                Return Me.TitleField
            End Get
            Set
                ' Strings are compared by reference here, not by text. A different string instance
                ' with the same characters still counts as a change and raises "Title".
                If (Object.ReferenceEquals(Me.TitleField, value) <> true) Then
                    Me.TitleField = value
                    Me.RaisePropertyChanged("Title")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Updates() As SERallatecIssueUpdate()
            Get
                Return Me.UpdatesField
            End Get
            Set
                ' As with Tags, only a new array raises "Updates". Adding to or changing the
                ' existing array does not.
                If (Object.ReferenceEquals(Me.UpdatesField, value) <> true) Then
                    Me.UpdatesField = value
                    Me.RaisePropertyChanged("Updates")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' VB backs this event with a hidden field named PropertyChangedEvent, which
        ''' RaisePropertyChanged reads directly.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' The handler list is copied to a local first, so it cannot become Nothing between the
            ' test and the call if the last handler is removed in between.
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                ' The name passed must match the property name exactly, or bindings listening for
                ' that property will not update.
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="SERallatecIssueUpdate", [Namespace]:="http://schemas.datacontract.org/2004/07/Rallatec.wcf"),  _
     System.SerializableAttribute()>  _
    Partial Public Class SERallatecIssueUpdate
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' One entry on an issue; PostIssue sends one, with IssueID 0 for a new issue.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' This is the free text of the entry. It is Nothing until set or received.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private BodyField As String
        
        ''' <summary>
        ''' This integer is 0 until assigned, because OptionalField leaves a missing member at its
        ''' default.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private IssueIDField As Integer
        
        ''' <summary>
        ''' This has the same name and type as SERallatecIssueUser.IssueUserID, which lets an entry
        ''' be matched to a user record.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private IssueUserIDField As Integer
        
        ''' <summary>
        ''' Date is a value type, so an entry with no date sent holds Date.MinValue rather than
        ''' Nothing.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private UpdateDateField As Date
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The wire name is "Body", taken from the property name, as for every DataMember here
        ''' without an explicit Name.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Body() As String
            Get
                Return Me.BodyField
            End Get
            Set
                ' Strings are compared by reference, so assigning equal text from another instance
                ' still raises "Body".
                If (Object.ReferenceEquals(Me.BodyField, value) <> true) Then
                    Me.BodyField = value
                    Me.RaisePropertyChanged("Body")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property IssueID() As Integer
            Get
                Return Me.IssueIDField
            End Get
            Set
                If (Me.IssueIDField.Equals(value) <> true) Then
                    Me.IssueIDField = value
                    Me.RaisePropertyChanged("IssueID")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property IssueUserID() As Integer
            Get
                Return Me.IssueUserIDField
            End Get
            Set
                If (Me.IssueUserIDField.Equals(value) <> true) Then
                    Me.IssueUserIDField = value
                    Me.RaisePropertyChanged("IssueUserID")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property UpdateDate() As Date
            Get
                Return Me.UpdateDateField
            End Get
            Set
                ' Date.Equals compares ticks only. A value that differs only in its Kind is
                ' treated as unchanged and raises no event.
                If (Me.UpdateDateField.Equals(value) <> true) Then
                    Me.UpdateDateField = value
                    Me.RaisePropertyChanged("UpdateDate")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Each contract class derives straight from Object, so each carries its own copy of this
        ''' raise helper and its own event.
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
     System.Runtime.Serialization.DataContractAttribute(Name:="SERallatecIssuePriority", [Namespace]:="http://schemas.datacontract.org/2004/07/Rallatec.wcf"),  _
     System.SerializableAttribute()>  _
    Partial Public Class SERallatecIssuePriority
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' NonSerialized keeps the extension data out of binary serialization under
        ''' SerializableAttribute. Only the data contract serializer uses it.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' This is the integer key of the priority. SERallatecIssue.IssuePriorityID holds the same
        ''' kind of value.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private IssuePriorityIDField As Integer
        
        ''' <summary>
        ''' This is the display text paired with the key. It is Nothing until set or received.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PriorityField As String
        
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
        Public Property IssuePriorityID() As Integer
            Get
                Return Me.IssuePriorityIDField
            End Get
            Set
                ' A repeated assignment of the same key raises nothing.
                If (Me.IssuePriorityIDField.Equals(value) <> true) Then
                    Me.IssuePriorityIDField = value
                    Me.RaisePropertyChanged("IssuePriorityID")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Priority() As String
            Get
                Return Me.PriorityField
            End Get
            Set
                ' The text is compared by reference, so a new string with the same characters
                ' still raises "Priority".
                If (Object.ReferenceEquals(Me.PriorityField, value) <> true) Then
                    Me.PriorityField = value
                    Me.RaisePropertyChanged("Priority")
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
     System.Runtime.Serialization.DataContractAttribute(Name:="SERallatecIssueStatus", [Namespace]:="http://schemas.datacontract.org/2004/07/Rallatec.wcf"),  _
     System.SerializableAttribute()>  _
    Partial Public Class SERallatecIssueStatus
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' This is the integer key of the status, the same kind of value as
        ''' SERallatecIssue.IssueStatusID.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private IssueStatusIDField As Integer
        
        ''' <summary>
        ''' This is the display text for the status. It is Nothing until set or received.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private StatusField As String
        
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
        Public Property IssueStatusID() As Integer
            Get
                Return Me.IssueStatusIDField
            End Get
            Set
                ' Only a different integer raises "IssueStatusID".
                If (Me.IssueStatusIDField.Equals(value) <> true) Then
                    Me.IssueStatusIDField = value
                    Me.RaisePropertyChanged("IssueStatusID")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Status() As String
            Get
                Return Me.StatusField
            End Get
            Set
                ' The text is compared by reference, so equal text in a new instance still raises
                ' "Status".
                If (Object.ReferenceEquals(Me.StatusField, value) <> true) Then
                    Me.StatusField = value
                    Me.RaisePropertyChanged("Status")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' This has the same behaviour as the other contract classes: it does nothing when no
        ''' handler is attached.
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
     System.Runtime.Serialization.DataContractAttribute(Name:="SERallatecIssueUser", [Namespace]:="http://schemas.datacontract.org/2004/07/Rallatec.wcf"),  _
     System.SerializableAttribute()>  _
    Partial Public Class SERallatecIssueUser
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' This is the integer key of the user, matching the IssueUserID carried by
        ''' SERallatecIssueUpdate.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private IssueUserIDField As Integer
        
        ''' <summary>
        ''' This is the display name for the user. It is Nothing until set or received.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private UserNameField As String
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' As with every DataMember in this namespace, the wire name is the property name, so
        ''' renaming it breaks the match with the service contract.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property IssueUserID() As Integer
            Get
                Return Me.IssueUserIDField
            End Get
            Set
                If (Me.IssueUserIDField.Equals(value) <> true) Then
                    Me.IssueUserIDField = value
                    Me.RaisePropertyChanged("IssueUserID")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property UserName() As String
            Get
                Return Me.UserNameField
            End Get
            Set
                ' The name is compared by reference, so assigning the same text from another
                ' instance still raises "UserName".
                If (Object.ReferenceEquals(Me.UserNameField, value) <> true) Then
                    Me.UserNameField = value
                    Me.RaisePropertyChanged("UserName")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                ' The sender is this object, so one handler attached to several users can tell
                ' which one changed.
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
End Namespace
