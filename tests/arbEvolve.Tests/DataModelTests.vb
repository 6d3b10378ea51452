Imports System.ComponentModel

''' <summary>
''' The data model's link from an item to an entry of a static list, by ID and by item.
''' </summary>
Public Class DataModelTests
    <Fact>
    Public Sub ReferenceValueFollowsIdAndItem()
        Dim users As New User.Collection
        Dim ann As New User With {.ID = 1, .UserLogin = "ann"}, bob As New User With {.ID = 2, .UserLogin = "bob"}
        users.Add(ann)
        users.Add(bob)
        Dim setting As New ArbEvolveSetting
        Dim user As New IQItem.ReferenceValue(Of User)(setting, users, "UserID")
        Dim changed As New List(Of String)
        AddHandler setting.PropertyChanged, Sub(s, e) changed.Add(e.PropertyName)

        Assert.True(user.SetValue(bob, "User"))
        Assert.Equal(2, setting.UserID)
        Assert.Contains("User", changed)
        Assert.False(user.SetValue(bob, "User"))

        changed.Clear()
        setting.UserID = 1
        Assert.Same(ann, user("User"))
        Assert.Contains("User", changed)
    End Sub
End Class
