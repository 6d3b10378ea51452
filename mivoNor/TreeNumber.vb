' Represents a tree number with an optional prefix, and a collection of such numbers that
' remembers the number pair and prefix it was built for. Callers pass new keys to IsOutOfDate to
' decide whether the list must be rebuilt, then look entries up by number or get display strings
' for all of them.
Imports System.Runtime.Serialization.Formatters.Binary
Imports arbSerialisation
Public Class TreeNumber
    Inherits IQItem
    Public ReadOnly Property TreeNo As Double
    Public Property Prefix As String

    Public Sub New()

    End Sub
    Public Sub New(treeNo As Double)
        _TreeNo = treeNo
    End Sub
    Public Sub New(treeNo As Double, prefix As String)
        _TreeNo = treeNo
        Me.Prefix = prefix
    End Sub
    Public Overrides Function ToString() As String
        ' Display text comes from Tree.TreeIDToString with every "#" removed.
        Return Tree.TreeIDToString(TreeNo, Prefix).Replace("#", "")
    End Function
    Public Class Collection
        Inherits mivoNor.IQItem.Collection(Of TreeNumber)
        Public TreeNo As Double
        Public TreeNo2 As Double
        Public Prefix As String

        ''' <summary>
        ''' True as soon as any stored key differs from the one given.
        ''' </summary>
        Public Function IsOutOfDate(treeNo As Double, treeNo2 As Double, prefix As String) As Boolean
            If Me.TreeNo <> treeNo Then Return True
            If Me.TreeNo2 <> treeNo2 Then Return True
            If Me.Prefix <> prefix Then Return True
            Return False
        End Function

        Public Sub New(treeNo As Double, treeNo2 As Double, prefix As String)
            Me.TreeNo = treeNo
            Me.TreeNo2 = treeNo2
            Me.Prefix = prefix
        End Sub
        ''' <summary>
        ''' Returns the first entry whose number equals treeNo, or Nothing if none match; a Nothing
        ''' argument matches no entry.
        ''' </summary>
        Public Function ItemByTreeNo(treeNo As Double?) As TreeNumber
            For Each item As TreeNumber In Me
                If item.TreeNo = treeNo Then
                    Return item
                End If
            Next
            Return Nothing
        End Function
        Public Function TextValues() As String()
            Dim aOut = New List(Of String)
            For Each item As TreeNumber In Me
                aOut.Add(item.ToString)
            Next
            Return aOut.ToArray()
        End Function
    End Class
End Class
