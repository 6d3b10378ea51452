Imports System.ComponentModel

''' <summary>
''' The data model: an item's link to an entry of a static list, by ID and by item; merging server
''' items into a static list; timestamps.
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

    <Fact>
    Public Sub ServerSettingWithoutKeyIsMerged()
        ' The reference-data refresh matches settings by their key; one sent with no key is added.
        Dim settings As New ArbEvolveSetting.Collection
        settings.Merge({New webApi.ArbEvolveSetting With {.id = 5, .settingValue = "1"}}, AddressOf DBClasses.DBC_ArbEvolveSetting.SetAPIModel, False, "settingKey")
        Assert.Equal(5, settings.Single().ID)
    End Sub

    <Fact>
    Public Sub TimestampOfAnotherLengthIsTaken()
        Dim value As New CulturalValue With {.TS = {1, 2}}
        value.TS = {1}
        Assert.Equal({CByte(1)}, value.TS)
        value.TS = {1, 2}
        Assert.Equal(2, value.TS.Length)
    End Sub
End Class
