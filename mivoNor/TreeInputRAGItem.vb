' Adapts any IQItem for tree input by exposing two of its properties, picked by name through
' reflection, as Summary and RAG text, and relays their change notifications under those names.
Imports System.ComponentModel
Imports System.Windows
Imports arb_Delegate

Public Class TreeInputRAGItem
    Inherits BaseItem

    Public Sub New(item As IQItem, summary As String, rag As String)
        Me.baseItem = item
        summaryProperty = item.GetType().GetProperty(summary)
        ' GetProperty returns Nothing for a name that is not a public property, and then every
        ' later read or notification here throws.
        ragProperty = item.GetType().GetProperty(rag)
    End Sub

    Private Sub baseItem_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles baseItem.PropertyChanged
        If e.PropertyName = summaryProperty.Name Then
            Me.OnPropertyChanged("Summary")
        ElseIf e.PropertyName = ragProperty.Name Then
            Me.OnPropertyChanged("RAG")
        End If
    End Sub

    Private WithEvents baseItem As IQItem
    Private summaryProperty As System.Reflection.PropertyInfo
    Private ragProperty As System.Reflection.PropertyInfo
    Public Overrides ReadOnly Property Summary As String
        Get
            Return summaryProperty.GetValue(Me.baseItem).ToString
        End Get
    End Property
    Public ReadOnly Property RAG As String
        Get
            Return ragProperty.GetValue(Me.baseItem).ToString
        End Get
    End Property
End Class
