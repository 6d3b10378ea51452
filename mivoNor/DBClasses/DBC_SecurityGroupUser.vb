' Holds one SecurityGroupUser row linking a security group ID to a user ID, and maps it to and
' from webApi.SecurityGroupUser. Setters return early on equal values and otherwise store the
' value and raise OnPropertyChanged.
Option Strict On
Imports mivoNor.InterfaceExtensions

Namespace DBClasses
''' <summary>
''' The datamodel of the SecurityGroupUser table.
''' </summary>
''' <remarks>This item inherits the generic IQItem class.</remarks>
Public MustInherit Class DBC_SecurityGroupUser
    Inherits IQItem
    ''' <summary>
    ''' Both IDs default to 0 and accept any Integer, with no range or existence check here.
    ''' </summary>
    Public Property SecurityGroupID() As Integer
        Get
            Return _SecurityGroupID
        End Get
        Set(ByVal value As Integer)
            If _SecurityGroupID = value Then Return
            _SecurityGroupID = value
            OnPropertyChanged("SecurityGroupID")
        End Set
    End Property
    Private _SecurityGroupID As Integer
    Public Property UserID() As Integer
        Get
            Return _UserID
        End Get
        Set(ByVal value As Integer)
            If _UserID = value Then Return
            _UserID = value
            OnPropertyChanged("UserID")
        End Set
    End Property
    Private _UserID As Integer
    Public Function GetAPIModel() As webApi.SecurityGroupUser
        Dim itm As New webApi.SecurityGroupUser
        itm.id = ID
        itm.securityGroupID = SecurityGroupID
        itm.userID = UserID
        Return itm
    End Function
    Public Shared Function SetAPIModel(api As webApi.SecurityGroupUser) As SecurityGroupUser
        Dim itm As New SecurityGroupUser
        Return SetAPIModel(api, itm)
    End Function
    ''' <summary>
    ''' Assigns ID, SecurityGroupID and UserID through the setters in that order, then returns the
    ''' same item.
    ''' </summary>
    Public Shared Function SetAPIModel(api As webApi.SecurityGroupUser, itm As SecurityGroupUser) As SecurityGroupUser
        itm.ID = api.id
        itm.SecurityGroupID = api.securityGroupID
        itm.UserID = api.userID
        Return itm
    End Function
    Public MustInherit Class Collection
    Inherits IQItem.Collection(Of SecurityGroupUser)
    End Class
End Class
End Namespace
