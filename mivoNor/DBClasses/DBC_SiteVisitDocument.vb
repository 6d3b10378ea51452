' Holds one document attached to a site visit: the visit's ID, the stored file name and the file's
' original name. Setters skip unchanged values, run Validation.ValidateText on both names, then
' call OnPropertyChanged. GetAPIModel and the SetAPIModel overloads copy the same four values, ID
' included, to and from webApi.SiteVisitDocument through those setters. It derives from IQItem
' and, unlike the other classes in this folder, carries no delete flag, TS or audit fields.
Imports System.Collections.ObjectModel
Imports arbUpdateModelClasses
Imports arbUpdateModelClasses.DBClasses

Namespace DBClasses

    Public MustInherit Class DBC_SiteVisitDocument
        Inherits IQItem

        ' member variables
        Private _SiteVisitID As Integer
        Private _FileName As String = ""
        Private _OriginalFileName As String = ""

        ' properties
        Public Property SiteVisitID() As Integer
            Get
                Return _SiteVisitID
            End Get
            Set(ByVal value As Integer)
                If _SiteVisitID = value Then Exit Property
                _SiteVisitID = value
                OnPropertyChanged("SiteVisitID")
            End Set
        End Property

        Public Property FileName() As String
            Get
                Return _FileName
            End Get
            Set(ByVal value As String)
                If _FileName = value Then Exit Property
                ' FileName is passed an upper bound of 1000, four times the 250 given to
                ' OriginalFileName, so the two limits are changed independently.
                Validation.ValidateText(value, "File Name", 0, 1000)
                _FileName = value
                OnPropertyChanged("FileName")
            End Set
        End Property

        Public Property OriginalFileName() As String
            Get
                Return _OriginalFileName
            End Get
            Set(ByVal value As String)
                If _OriginalFileName = value Then Exit Property
                Validation.ValidateText(value, "Original File Name", 0, 250)
                _OriginalFileName = value
                OnPropertyChanged("OriginalFileName")
            End Set
        End Property

        Public Function GetAPIModel() As webApi.SiteVisitDocument
            Dim apiM As New webApi.SiteVisitDocument
            With apiM
                .id = Me.ID
                .siteVisitID = Me.SiteVisitID
                .fileName = Me.FileName
                .originalFileName = Me.OriginalFileName
            End With
            Return apiM
        End Function

        Public Shared Function SetAPIModel(ByVal api As webApi.SiteVisitDocument) As SiteVisitDocument
            Dim itm As New SiteVisitDocument
            Return SetAPIModel(api, itm)
        End Function

        ''' <summary>
        ''' Updates itm in place through its setters and returns it. If the FileName check throws,
        ''' ID and SiteVisitID are already changed and OriginalFileName keeps its old value.
        ''' </summary>
        Public Shared Function SetAPIModel(ByVal api As webApi.SiteVisitDocument, ByVal itm As SiteVisitDocument) As SiteVisitDocument
            With itm
                .ID = api.id
                .SiteVisitID = api.siteVisitID
                .FileName = api.fileName
                .OriginalFileName = api.originalFileName
            End With
            Return itm
        End Function

        Public MustInherit Shadows Class Collection
            Inherits IQItem.Collection(Of SiteVisitDocument)
        End Class

    End Class

End Namespace
