' Holds one SecurityGroup row, a key plus short name and description, and converts it to and from
' webApi.SecurityGroup. Each setter skips values equal to the current one, passes new text to
' Validation.ValidateText with a length range, then stores it and raises OnPropertyChanged. The
' SetAPIModel overloads reuse those setters, so imported data is validated the same way.
Option Strict On
Imports System
Imports mivoNor.InterfaceExtensions

Namespace DBClasses
''' <summary>
''' The datamodel of the SecurityGroup table.
''' </summary>
''' <remarks>This item inherits the generic IQItem class.</remarks>
Public MustInherit Class DBC_SecurityGroup
    Inherits IQItem
    ''' <summary>
    ''' The key allows 0 to 50 characters. Assigning Nothing while the field is "" is a no-op,
    ''' because string = treats them as equal.
    ''' </summary>
    Public Property SecurityGroupKey() As String
        Get
            Return _SecurityGroupKey
        End Get
        Set(ByVal value As String)
            If _SecurityGroupKey = value Then Return
            Validation.ValidateText(value, "Security Group Key", 0, 50)
            _SecurityGroupKey = value
            OnPropertyChanged("SecurityGroupKey")
        End Set
    End Property
    Private _SecurityGroupKey As String = ""
    Public Property SecurityGroupShortName() As String
        Get
            Return _SecurityGroupShortName
        End Get
        Set(ByVal value As String)
            If _SecurityGroupShortName = value Then Return
            Validation.ValidateText(value, "Security Group Short Name", 0, 50)
            _SecurityGroupShortName = value
            OnPropertyChanged("SecurityGroupShortName")
        End Set
    End Property
    Private _SecurityGroupShortName As String = ""
    ''' <summary>
    ''' The description allows up to 100 characters, twice the limit of the key and short name.
    ''' </summary>
    Public Property SecurityGroupDescription() As String
        Get
            Return _SecurityGroupDescription
        End Get
        Set(ByVal value As String)
            If _SecurityGroupDescription = value Then Return
            Validation.ValidateText(value, "Security Group Description", 0, 100)
            _SecurityGroupDescription = value
            OnPropertyChanged("SecurityGroupDescription")
        End Set
    End Property
    Private _SecurityGroupDescription As String = ""
    ''' <summary>
    ''' Returns a new transfer object holding the inherited ID and the three text values.
    ''' </summary>
    Public Function GetAPIModel() As webApi.SecurityGroup
        Dim itm As New webApi.SecurityGroup
        itm.id = ID
        itm.securityGroupKey = SecurityGroupKey
        itm.securityGroupShortName = SecurityGroupShortName
        itm.securityGroupDescription = SecurityGroupDescription
        Return itm
    End Function
    Public Shared Function SetAPIModel(api As webApi.SecurityGroup) As SecurityGroup
        Dim itm As New SecurityGroup
        Return SetAPIModel(api, itm)
    End Function
    ''' <summary>
    ''' Assigns ID first, then key, short name and description, through the validating setters. If a
    ''' later value is rejected, the earlier ones are already changed on itm.
    ''' </summary>
    Public Shared Function SetAPIModel(api As webApi.SecurityGroup, itm As SecurityGroup) As SecurityGroup
        itm.ID = api.id
        itm.SecurityGroupKey = api.securityGroupKey
        itm.SecurityGroupShortName = api.securityGroupShortName
        itm.SecurityGroupDescription = api.securityGroupDescription
        Return itm
    End Function
    ''' <summary>
    ''' A typed IQItem collection of SecurityGroup, adding no members.
    ''' </summary>
    Public MustInherit Class Collection
    Inherits IQItem.Collection(Of SecurityGroup)
    End Class
End Class
End Namespace
