' Adapts a work sub-option record whose XML item name carries a numeric suffix from SubOptionID
' and whose XML key is "Desc". It exposes three text fields (description, short name and input),
' and each setter raises its own change notification. XLOutput prefers the input text and ToString
' prefers the short name, and both skip values that are empty or exactly "-".
Imports System.Collections.ObjectModel
Imports System.Linq.Enumerable
Imports System.ComponentModel

Public Class WorkSubOption
    Inherits DBClasses.DBC_WorkSubOption

    Public Overrides ReadOnly Property XMLGroupName As String = "WorkSubOption"
    Public Overrides ReadOnly Property XMLItemName As String
        Get
            ' With the default SubOptionID of 1, this gives "SubOption1".
            Return "SubOption" & SubOptionID.ToString
        End Get
    End Property
    Public Property SubOptionID As Integer = 1
    Public Overrides ReadOnly Property XMLKey As String = "Desc"
    Public Overrides ReadOnly Property Prefix As String = "WSO"
    Public Overrides Property Key As String
        Get
            Return WorkSubOptionKey
        End Get
        Set(value As String)
            WorkSubOptionKey = value
        End Set
    End Property
    Public Overrides Property Description As String
        Get
            Return WorkSubOptionDescription
        End Get
        Set(value As String)
            WorkSubOptionDescription = value
            OnPropertyChanged("Description")
        End Set
    End Property
    Public Property ShortName As String
        Get
            Return WorkSubOptionShortName
        End Get
        Set(value As String)
            WorkSubOptionShortName = value
            OnPropertyChanged("ShortName")
        End Set
    End Property
    Public Property XLDesc As String
        Get
            Return WorkSubOptionInput
        End Get
        Set(value As String)
            WorkSubOptionInput = value
            OnPropertyChanged("XLDesc")
        End Set
    End Property
    Public ReadOnly Property XLOutput As String
        Get
            If WorkSubOptionInput > "" Then Return WorkSubOptionInput
            If WorkSubOptionDescription > "" And WorkSubOptionDescription <> "-" Then Return WorkSubOptionDescription
            If WorkSubOptionShortName > "" And WorkSubOptionShortName <> "-" Then Return WorkSubOptionShortName
            ' Reached only when all three fields are empty or "-", so the result is the empty or
            ' Nothing input.
            Return WorkSubOptionInput
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' Example: a short name of "-" with the description "Prune" returns "Prune".
        If WorkSubOptionShortName > "" And WorkSubOptionShortName <> "-" Then Return WorkSubOptionShortName
        If WorkSubOptionDescription > "" And WorkSubOptionDescription <> "-" Then Return WorkSubOptionDescription
        Return WorkSubOptionInput
    End Function

    Public Class Collection
        Inherits DBClasses.DBC_WorkSubOption.Collection

    End Class

End Class
