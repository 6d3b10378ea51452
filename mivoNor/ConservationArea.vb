' Concrete conservation-area record whose shared constructor links ConservationArea and
' ConservationNotes to Summary through IQItem.AddLink.
Imports mivoNor.DBClasses

Public Class ConservationArea
    Inherits DBC_ConservationArea
    Public ReadOnly Property IsEmpty As Boolean
        Get
            ' Summary is the trimmed area name, so a record whose area is blank counts as empty
            ' even when it has notes.
            If Me.Summary = "" Then Return True
            Return False
        End Get
    End Property


    Shared Sub New()

        IQItem.AddLink(New System.Diagnostics.StackFrame, "ConservationArea", "Summary")
        IQItem.AddLink(New System.Diagnostics.StackFrame, "ConservationNotes", "Summary")
    End Sub

    Public Sub New(site As Site)

        MyBase.New(site)
    End Sub

    Public Class Collection
        Inherits DBC_ConservationArea.Collection
        Public Sub New(site As Site)
            MyBase.New(site)
        End Sub
    End Class

End Class
