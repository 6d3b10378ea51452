' Maps a user record onto the base members with XML group "Surveyors" and Key as the login.
' Description is joined from the first and last names and split back into them when set, and the
' Collection looks users up by login.
Imports System.Collections.ObjectModel
Imports System.Linq.Enumerable
Imports System.ComponentModel
Imports System.Linq

Public Class User
    Inherits DBClasses.DBC_User
    Public Overrides ReadOnly Property XMLGroupName As String = "Surveyors"
    Public Overrides Property Description As String
        Get
            Return (FirstName & " " & LastName).Trim
        End Get
        Set(value As String)
            ' Splits at the last space, so "A B C" gives FirstName "A B" and LastName "C". Without
            ' a space only LastName changes and FirstName keeps its old value.
            If value.Contains(" ") Then
                LastName = value.Substring(value.LastIndexOf(" ")).Trim
                FirstName = value.Substring(0, value.LastIndexOf(" ")).Trim
            Else
                LastName = value
            End If
            ' Initials are derived only when empty and are never overwritten.
            If UserInitials = "" Then
                If FirstName > "" Then UserInitials = UserInitials & FirstName.Substring(0, 1)
                If LastName > "" Then UserInitials = UserInitials & LastName.Substring(0, 1)
            End If
            OnPropertyChanged("Description")
        End Set
    End Property
    Public Overrides ReadOnly Property Prefix As String = "Usr"
    Public Overrides Property Key As String
        Get
            Return UserLogin
        End Get
        Set(value As String)
            UserLogin = value
        End Set
    End Property

    Public Class Collection
        Inherits DBClasses.DBC_User.Collection
        Public Function ItemByUserID(userID As String) As User
            For Each t In Me
                ' A login field may list several entries separated by semicolons, and the added
                ' semicolons force whole-entry matches with case ignored: "abc;xyz" matches "XYZ"
                ' but not "xy".
                If t.UserLogin > "" AndAlso (";" & t.UserLogin & ";").ToLower.Contains(";" & userID.ToLower & ";") Then Return t
            Next
            Return Nothing
        End Function
    End Class



End Class
