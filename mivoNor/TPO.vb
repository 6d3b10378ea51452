''' <summary>
''' Extends three database record types (a TPO, an application for it, and that application's
''' outcomes) with display summaries and collection rules. Each record builds a one-line Summary
''' from its fields, and the shared constructors register which field changes also notify Summary.
''' Each nested Collection creates its blank new item bound to the same Site, Tree or parent
''' application. It then decides, from the property that just changed, whether that new item now
''' holds data. Collection-level properties join item summaries into newline-separated text.
''' </summary>
Public Class TPO
    Inherits DBClasses.DBC_TPO
    Shared Sub New()
        ' Notify when any of these properties change
        IQItem.AddLink(New System.Diagnostics.StackFrame, "TPOReference", "Summary")
        IQItem.AddLink(New System.Diagnostics.StackFrame, "TPOTitle", "Summary")
        IQItem.AddLink(New System.Diagnostics.StackFrame, "TPOType", "Summary")
    End Sub

    Public Overrides ReadOnly Property Summary As String
        Get
            ' Fields are joined by single spaces and only the ends are trimmed, so reference "R1",
            ' an empty title and type "T" give "R1  T" with a double space.
            Return (TPOReference & " " & TPOTitle & " " & TPOType).Trim
        End Get
    End Property

    Public ReadOnly Property IsEmpty As Boolean
        Get
            ' True only when all three fields are empty or whitespace, since Summary is trimmed.
            Return Summary = ""
        End Get
    End Property

    Public Sub New(Site As Site)
        MyBase.New(Site)
    End Sub

    Public Class Collection
        Inherits DBClasses.DBC_TPO.Collection

        Protected Overrides Function NewItemHasData(e As System.ComponentModel.PropertyChangedEventArgs) As Boolean
            Select Case e.PropertyName
                Case "TPOReference"
                    ' Only a non-empty reference counts as data; setting just the title or type
                    ' leaves the new item treated as empty.
                    If NewItem.TPOReference > "" Then Return True
            End Select
            Return False
        End Function

        Protected Overrides Function GetNewItem() As TPO
            Return New TPO(Site)
        End Function

        Public Sub Validate()

        End Sub

        Public ReadOnly Property Titles As String
            Get
                Dim s As New Text.StringBuilder
                ' An empty collection skips the loop and returns "", so Me(0) is never read;
                ' otherwise titles are separated by line feeds, with none before the first.
                For Each i In Me
                    If i Is Me(0) Then
                        s.Append(i.TPOTitle)
                    Else
                        s.Append(vbLf & i.TPOTitle)
                    End If
                Next
                Return s.ToString
            End Get
        End Property

        Public ReadOnly Property References As String
            Get
                Dim s As New Text.StringBuilder
                For Each i In Me
                    If i Is Me(0) Then
                        s.Append(i.TPOReference)
                    Else
                        s.Append(vbLf & i.TPOReference)
                    End If
                Next
                Return s.ToString
            End Get
        End Property
        Public ReadOnly Property Summary As String
            Get
                Dim s As New Text.StringBuilder
                For Each i In Me
                    If i Is Me(0) Then
                        s.Append(i.TPOReference & " " & i.TPOTitle)
                    Else
                        s.Append(vbLf & i.TPOReference & " " & i.TPOTitle)
                    End If
                Next
                Return s.ToString
            End Get
        End Property

        Public Sub New(Site As Site)
            MyBase.New(Site)
        End Sub
    End Class
End Class

Public Class TPOApplication
    Inherits DBClasses.DBC_TPOApplication
    Shared Sub New()
        ' Notify when any of these properties change
        IQItem.AddLink(New System.Diagnostics.StackFrame, "SubmissionDate", "Summary")
        IQItem.AddLink(New System.Diagnostics.StackFrame, "ValidatedDate", "Summary")
    End Sub

    Public Overrides ReadOnly Property Summary As String
        Get
            Dim s As New Text.StringBuilder

            ' Dates use dd/MM/yyyy, where the slash follows the current culture's date separator;
            ' each part ends with a space, and TrimEnd removes the last one.
            If SubmissionDate.HasValue Then s.Append("Submitted: " & SubmissionDate.Value.ToString("dd/MM/yyyy") & " ")
            If ValidatedDate.HasValue Then s.Append("Validated: " & ValidatedDate.Value.ToString("dd/MM/yyyy") & " ")
            s.Append(ApplicationStatus)

            Return s.ToString.TrimEnd
        End Get
    End Property

    Public ReadOnly Property ApplicationStatus As String
        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Created once with the instance, passing this application as the parent of its outcomes.
    ''' </summary>
    Public ReadOnly Property TPOOutcomes As New TPOApplicationOutcome.Collection(Me)

    Public ReadOnly Property IsEmpty As Boolean
        Get
            ' True when neither date is set and ApplicationStatus is empty.
            Return Summary = ""
        End Get
    End Property

    Public Sub New(Tree As Tree)
        MyBase.New(Tree)
    End Sub

    Public Class Collection
        Inherits DBClasses.DBC_TPOApplication.Collection

        Protected Overrides Function NewItemHasData(e As System.ComponentModel.PropertyChangedEventArgs) As Boolean
            Select Case e.PropertyName
                Case "SubmissionDate"
                    ' Only a submission date marks the new item as holding data; a validated date
                    ' alone does not.
                    If NewItem.SubmissionDate.HasValue Then Return True
            End Select
            Return False
        End Function

        Protected Overrides Function GetNewItem() As TPOApplication
            Return New TPOApplication(Tree)
        End Function

        Public Sub Validate()

        End Sub
        Public ReadOnly Property Summary As String
            Get
                Dim s As New Text.StringBuilder
                For Each i In Me
                    s.Append(i.Summary & vbCrLf)
                Next
                ' Each item adds a CRLF and the trailing one is trimmed, so summaries "A" and "B"
                ' give "A", CRLF, "B"; trailing empty summaries vanish along with it.
                Return s.ToString.TrimEnd(vbCrLf.ToCharArray)
            End Get
        End Property

        Public Overrides Function ToString() As String
            ' Makes the collection's text form the joined summaries.
            Return Summary
        End Function

        Public Sub New(Tree As Tree)
            MyBase.New(Tree)
        End Sub

    End Class
End Class

Public Class TPOApplicationOutcome
    Inherits DBClasses.DBC_TPOApplicationOutcome
    Public Property OutcomeDateInput As Date?
        Get
            ' Date cannot be null, so its default value stands for unset and is given to the input
            ' as Nothing.
            If OutcomeDate = Nothing Then Return Nothing
            Return OutcomeDate
        End Get
        Set(value As Date?)
            If Not value.HasValue Then
                ' Clearing the input stores the default Date, which the getter maps back to
                ' Nothing.
                OutcomeDate = Nothing
            Else
                OutcomeDate = value.Value
            End If
            OnPropertyChanged("OutcomeDateInput")
        End Set
    End Property

    Public Overrides ReadOnly Property Summary As String
        Get
            Dim s As New Text.StringBuilder
            ' An unset date prints as the default Date, 01/01/0001 in this format.
            s.Append(OutcomeDate.ToString("dd/MM/yyyy"))
            If OutcomeConsent Then s.Append(" consent granted") Else s.Append(" consent declined")
            Return s.ToString
        End Get
    End Property

    Public Sub New(tPOApplication As TPOApplication)
        MyBase.New(tPOApplication)
    End Sub

    Public Class Collection
        Inherits DBClasses.DBC_TPOApplicationOutcome.Collection

        Protected Overrides Function GetNewItem() As TPOApplicationOutcome
            Return New TPOApplicationOutcome(TPOApplication)
        End Function

        Protected Overrides Function NewItemHasData(e As System.ComponentModel.PropertyChangedEventArgs) As Boolean
            ' Ignores which property changed: any change counts once OutcomeDate is later than the
            ' default Date.
            Return NewItem.OutcomeDate > Nothing
        End Function

        Public Sub New(tPOApplication As TPOApplication)
            MyBase.New(tPOApplication)
        End Sub
    End Class
End Class
