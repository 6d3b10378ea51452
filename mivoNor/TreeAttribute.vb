''' <summary>
''' Tree and tree-survey child records built on the DBClasses base types. TreeAttribute and
''' TreePestAndDisease turn a stored ID column into an object from the shared aEStatic.ArbStaticData
''' lists through an IQItem.ReferenceValue holder, while the two metadata classes expose their
''' MetaData text directly. Each Summary gives one line of text for its row. Each nested Collection
''' creates new rows tied to its parent Tree or TreeSurvey and decides when a new row holds data;
''' two of them also join their rows' summaries as "a, b &amp; c".
''' </summary>
Public Class TreeAttribute
    Inherits DBClasses.DBC_TreeAttribute

    ''' <summary>
    ''' Attribute and DropdownValue both read and write through this one holder, tied to the
    ''' AttributeID column, and differ only in the name passed.
    ''' </summary>
    Private _Attribute As IQItem.ReferenceValue(Of Attribute)
    Public Overloads Property Attribute As Attribute
        Get
            Return _Attribute("Attribute")
        End Get
        Set(value As Attribute)
            _Attribute.SetValue(value, "Attribute")
        End Set
    End Property
    ''' <summary>
    ''' Attributes and DropdownValues both return the same shared list, not a filtered copy.
    ''' </summary>
    Public ReadOnly Property Attributes As Attribute.Collection
        Get
            Return aEStatic.ArbStaticData.Attributes
        End Get
    End Property

    Public Overloads Property DropdownValue As Attribute
        Get
            Return _Attribute("DropdownValue")
        End Get
        Set(value As Attribute)
            _Attribute.SetValue(value, "DropdownValue")
        End Set
    End Property
    ''' <summary>Items for a dropdown of appropriate values</summary>
    Public ReadOnly Property DropdownValues As Attribute.Collection
        Get
            Return aEStatic.ArbStaticData.Attributes
        End Get
    End Property

    Public Overrides ReadOnly Property Summary As String
        Get
            ' A row with no attribute chosen contributes an empty string to the collection
            ' summary.
            If Attribute Is Nothing Then Return ""
            Return Attribute.AttributeDescription
        End Get
    End Property

    Public Class Collection
        Inherits DBClasses.DBC_TreeAttribute.Collection
        ''' <summary>
        ''' A new row counts as having data once its Attribute is set; the event arguments are not
        ''' consulted.
        ''' </summary>
        Protected Overrides Function NewItemHasData(ByVal e As System.ComponentModel.PropertyChangedEventArgs) As Boolean
            Return NewItem.Attribute IsNot Nothing
        End Function
        Protected Overloads Overrides Function GetNewItem() As TreeAttribute
            Return New TreeAttribute(Me.Tree)
        End Function

        ''' <summary>Adds an attribute made from a web API record.</summary>
        Public Sub AddNew(api As webApi.TreeAttribute)
            Add(SetAPIModel(api, Tree))
        End Sub

        Public ReadOnly Property Summary As String
            Get
                ' Joins items as "A, B & C": the first is added bare, the last after " & " and the
                ' others after ", ", with first and last found by reference using Is. One item
                ' gives just "A". Empty summaries are kept here, unlike in
                ' TreePestAndDisease.Collection.Summary.
                If Count = 0 Then Return ""
                Dim sb As New Text.StringBuilder
                For Each ta As TreeAttribute In Me
                    If ta Is Item(0) Then
                        sb.Append(ta.Summary)
                    ElseIf ta Is Item(Count - 1) Then
                        sb.Append(" & " & ta.Summary)
                    Else
                        sb.Append(", " & ta.Summary)
                    End If
                Next

                Return sb.ToString
            End Get
        End Property

        Public Sub New(ByVal tree As Tree)
            MyBase.New(tree)
        End Sub
    End Class

    Public Sub New(ByVal tree As Tree)
        MyBase.New(tree)
        _Attribute = New IQItem.ReferenceValue(Of Attribute)(Me, aEStatic.ArbStaticData.Attributes, "AttributeID")
    End Sub

End Class

Public Class TreePestAndDisease
    Inherits DBClasses.DBC_TreePestAndDisease

    Private _PestAndDisease As IQItem.ReferenceValue(Of PestAndDisease)
    Public Overloads Property PestAndDisease As PestAndDisease
        Get
            Return _PestAndDisease("PestAndDisease")
        End Get
        Set(value As PestAndDisease)
            _PestAndDisease.SetValue(value, "PestAndDisease")
            ' Both properties share the holder, so a change is raised for DropdownValue too and
            ' anything bound to it refreshes.
            OnPropertyChanged("DropdownValue")
        End Set
    End Property
    Public ReadOnly Property PestAndDiseases As PestAndDisease.Collection
        Get
            Return aEStatic.ArbStaticData.PestAndDiseases
        End Get
    End Property

    Public Overloads Property DropdownValue As PestAndDisease
        Get
            Return _PestAndDisease("DropdownValue")
        End Get
        Set(value As PestAndDisease)
            _PestAndDisease.SetValue(value, "DropdownValue")
        End Set
    End Property
    ''' <summary>Items for a dropdown of appropriate values</summary>
    Public ReadOnly Property DropdownValues As PestAndDisease.Collection
        Get
            Return aEStatic.ArbStaticData.PestAndDiseases
        End Get
    End Property

    Public Overrides ReadOnly Property Summary As String
        Get
            If PestAndDisease Is Nothing Then Return ""
            Return PestAndDisease.ToString
        End Get
    End Property

    Public ReadOnly Property IsEmpty As Boolean
        Get
            ' Tests the raw ID rather than the resolved object: 0 means no pest or disease has
            ' been chosen.
            Return PestAndDiseaseID = 0
        End Get
    End Property

    Public Class Collection
        Inherits DBClasses.DBC_TreePestAndDisease.Collection
        Protected Overrides Function NewItemHasData(ByVal e As System.ComponentModel.PropertyChangedEventArgs) As Boolean
            Return NewItem.PestAndDisease IsNot Nothing
        End Function
        Protected Overloads Overrides Function GetNewItem() As TreePestAndDisease
            ' New rows attach to the collection's TreeSurvey, not to a Tree.
            Return New TreePestAndDisease(Me.TreeSurvey)
        End Function

        Public ReadOnly Property Summary() As String
            Get
                ' Skips rows whose Summary is empty, then joins the rest as "A, B & C". If no row
                ' has a summary, res is never assigned and the result is Nothing rather than an
                ' empty string.
                Dim res As String
                Dim summaries As New List(Of String)
                For Each tpand As TreePestAndDisease In Me
                    Dim s As String = tpand.Summary
                    If Not String.IsNullOrEmpty(s) Then summaries.Add(s)
                Next
                For i = 0 To summaries.Count - 1
                    Dim s As String = summaries(i)
                    If i = 0 Then
                        res = s
                    ElseIf i = summaries.Count - 1 Then
                        res &= " & " & s
                    Else
                        res &= ", " & s
                    End If
                Next
                Return res

            End Get
        End Property

        Public Sub New(ByVal treeSurvey As TreeSurvey)
            MyBase.New(treeSurvey)
        End Sub
    End Class

    Public Sub New(ByVal treeSurvey As TreeSurvey)
        MyBase.New(treeSurvey)
        _PestAndDisease = New IQItem.ReferenceValue(Of PestAndDisease)(Me, aEStatic.ArbStaticData.PestAndDiseases, "PestAndDiseaseID")
    End Sub
End Class

Public Class TreeMetaData
    Inherits DBClasses.DBC_TreeMetaData

    Public Overrides ReadOnly Property Summary As String
        Get
            ' Summary is the raw MetaData text, Nothing included.
            Return MetaData
        End Get
    End Property

    Public Class Collection
        Inherits DBClasses.DBC_TreeMetaData.Collection
        Protected Overrides Function NewItemHasData(ByVal e As System.ComponentModel.PropertyChangedEventArgs) As Boolean
            ' Whitespace-only metadata does not count as data here.
            Return Not String.IsNullOrWhiteSpace(NewItem.MetaData)
        End Function
        Protected Overloads Overrides Function GetNewItem() As TreeMetaData
            Return New TreeMetaData(Me.Tree)
        End Function
        Public Sub New(ByVal tree As Tree)
            MyBase.New(tree)
        End Sub
    End Class

    Public Sub New(ByVal tree As Tree)
        MyBase.New(tree)
    End Sub
End Class

Public Class TreeSurveyMetaData
    Inherits DBClasses.DBC_TreeSurveyMetaData
    Public Overrides ReadOnly Property Summary As String
        Get
            Return MetaData
        End Get
    End Property

    Public Class Collection
        Inherits DBClasses.DBC_TreeSurveyMetaData.Collection
        Protected Overrides Function NewItemHasData(ByVal e As System.ComponentModel.PropertyChangedEventArgs) As Boolean
            ' A Nothing value compares as an empty string and does not count, but whitespace-only
            ' text does, unlike in TreeMetaData.Collection.
            Return NewItem.MetaData > ""
        End Function

        Protected Overloads Overrides Function GetNewItem() As TreeSurveyMetaData
            Return New TreeSurveyMetaData(Me.TreeSurvey)
        End Function

        Public Sub New(ByVal treeSurvey As TreeSurvey)
            MyBase.New(treeSurvey)
        End Sub
    End Class

    Public Sub New(ByVal treeSurvey As TreeSurvey)
        MyBase.New(treeSurvey)
    End Sub

End Class
