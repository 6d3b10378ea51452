' Holds one SecurityGroupReport row, pairing a security group ID with a report ID plus a CanEdit
' flag, and maps it to and from webApi.SecurityGroupReport. Setters notify only when a value
' actually changes, and they do no range checks.
Option Strict On
Imports System
Imports mivoNor.InterfaceExtensions

Namespace DBClasses
''' <summary>
''' The datamodel of the SecurityGroupReport table.
''' </summary>
''' <remarks>This item inherits the generic IQItem class.</remarks>
Public MustInherit Class DBC_SecurityGroupReport
    Inherits IQItem
    ''' <summary>
    ''' Any Integer is accepted, including 0, which is also the default, so an unset link reads as
    ''' 0.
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
    Public Property ReportID() As Integer
        Get
            Return _ReportID
        End Get
        Set(ByVal value As Integer)
            If _ReportID = value Then Return
            _ReportID = value
            OnPropertyChanged("ReportID")
        End Set
    End Property
    Private _ReportID As Integer
    ''' <summary>
    ''' Starts False. Only a real change from False to True, or back, raises a notification.
    ''' </summary>
    Public Property CanEdit() As Boolean
        Get
            Return _CanEdit
        End Get
        Set(ByVal value As Boolean)
            If _CanEdit = value Then Return
            _CanEdit = value
            OnPropertyChanged("CanEdit")
        End Set
    End Property
    Private _CanEdit As Boolean
    Public Function GetAPIModel() As webApi.SecurityGroupReport
        Dim itm As New webApi.SecurityGroupReport
        itm.id = ID
        itm.securityGroupID = SecurityGroupID
        itm.reportID = ReportID
        itm.canEdit = CanEdit
        Return itm
    End Function
    Public Shared Function SetAPIModel(api As webApi.SecurityGroupReport) As SecurityGroupReport
        Dim itm As New SecurityGroupReport
        Return SetAPIModel(api, itm)
    End Function
    ''' <summary>
    ''' Copies ID, both link IDs and CanEdit through the setters, which raise change notifications
    ''' only for values that differ. Returns the passed-in item.
    ''' </summary>
    Public Shared Function SetAPIModel(api As webApi.SecurityGroupReport, itm As SecurityGroupReport) As SecurityGroupReport
        itm.ID = api.id
        itm.SecurityGroupID = api.securityGroupID
        itm.ReportID = api.reportID
        itm.CanEdit = api.canEdit
        Return itm
    End Function
    Public MustInherit Class Collection
    Inherits IQItem.Collection(Of SecurityGroupReport)
    End Class
End Class
End Namespace
