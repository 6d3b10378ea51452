' Base for per-tree survey value lists in which an item's TreeNo picks its role: positive numbers
' are values for a specific tree, 0 is the average entry, -1 the minimum and -2 the maximum. Each
' Has, Get and value property scans the list and stops at the first match. Average lookups apply
' only when the survey's tree is a group of trees. Sort reorders the list in place by TreeNoSort.
Imports arbSerialisation
Public MustInherit Class TreeNumberItemCollection(Of T As TreeSurveyNumberValueItem)
    Inherits TreeItemCollection(Of T)
    Sub New(treeSurvey As TreeSurvey)
        MyBase.New(treeSurvey)
    End Sub
    Public Overrides ReadOnly Property HasSpecificNumberedItems As Boolean
        Get


            ' An empty list yields False.
            For Each item1 In Me

                If item1.TreeNo > 0 Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property
    Public ReadOnly Property HasAvg As Boolean
        Get
            If TreeSurvey.Tree.IsGroupOfTrees = False Then Return False


            For Each item1 In Me

                If item1.TreeNo = 0 Then
                    Return True
                End If
            Next
            Return False
        End Get

    End Property
    Public ReadOnly Property GetAvg As T
        Get
            If TreeSurvey.Tree.IsGroupOfTrees = False Then Return Nothing

            For Each item1 In Me
                If item1.TreeNo = 0 Then
                    Return item1
                End If
            Next
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property Avg As Double
        Get
            ' For a single tree, or when no item has TreeNo 0, the Nothing returned converts to 0
            ' as a Double.
            If TreeSurvey.Tree.IsGroupOfTrees = False Then Return Nothing

            For Each item1 In Me
                If item1.TreeNo = 0 Then
                    Return item1.Value
                End If
            Next
            Return Nothing
        End Get
        
    End Property
    Public ReadOnly Property HasMin As Boolean
        
            Get
            For Each item As T In Me

                If item.TreeNo = -1 Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property
    Public ReadOnly Property GetMin As T
        Get
            For Each item As T In Me
                If item.TreeNo = -1 Then
                    Return item
                End If
            Next
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property Min As Double
        Get
            ' Returns 0 when no minimum item exists, which looks the same as a stored 0; check
            ' HasMin first.
            For Each item As T In Me
                If item.TreeNo <> 0 AndAlso item.TreeNo = -1 Then
                    Return item.Value
                End If
            Next
            Return 0
        End Get
    End Property
    Public ReadOnly Property HasMax As Boolean
        Get
            For Each item As T In Me

                If item.TreeNo = -2 Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property
    Public ReadOnly Property GetMax As T
        Get
            For Each item As T In Me
                If item.TreeNo = -2 Then
                    Return item
                End If
            Next
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property Max As Double
        Get
            For Each item As T In Me
                If item.TreeNo <> 0 AndAlso item.TreeNo = -2 Then
                    Return item.Value
                End If
            Next
            Return 0

        End Get

    End Property
    ''' <summary>
    ''' Walks items in ascending TreeNoSort and moves each to position Count if it is not already
    ''' there. For keys 3, 1, 2 the item keyed 1 moves from index 1 to 0, then the item keyed 2
    ''' moves from 2 to 1, giving 1, 2, 3.
    ''' </summary>
    Public Overrides Sub Sort()
        Dim Count As Integer = 0
        For Each item As T In From item2 As T In Me Order By item2.TreeNoSort

            If IndexOf(item) <> Count Then
                Remove(item)
                Insert(Count, item)
            End If
            Count += 1
        Next
    End Sub
End Class
