' Holds one answer to a RiskAssessmentQuestion (HandS) and treats it by the question's type code.
' Yes/no and HA answers live in a nullable IsChecked; the others live in the string Value.
' IDataErrorInfo reports nothing until ValidateData has set IsFinished, and then applies the same
' rules as IsComplete. The nested Collection keeps answers in question order. It loads and saves
' them as Answer elements and copies an HA answer down to the items under it. It also re-raises
' every answer change as AnswerChanged and builds a text summary. A question with a Link is shown
' only while the linked answer in the same collection is checked.
Imports System.ComponentModel

Public Class RiskAssessment
    Inherits DBClasses.DBC_RiskAssessment
    Implements IDataErrorInfo
    Private _HandS As RiskAssessmentQuestion
    Private _IsChecked As Boolean?

    Private _Value As String

    ''' <summary>
    ''' Leaves HandS as Nothing, so Initialise must run before any Is... property or Save is read,
    ''' since they dereference HandS.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(question As RiskAssessmentQuestion, col As Collection)
        Initialise(question, col)
    End Sub
    ''' <summary>
    ''' Sets the backing field of the read-only auto property QuestionSet, which IsVisible uses to
    ''' find the linked parent.
    ''' </summary>
    Public Sub Initialise(question As RiskAssessmentQuestion, col As Collection)
        _HandS = question
        _QuestionSet = col

    End Sub
    Public Property HandS As RiskAssessmentQuestion
        Get
            Return _HandS
        End Get
        Private Set(value As RiskAssessmentQuestion)
            _HandS = value
        End Set
    End Property
    ''' <summary>
    ''' A yes/no question with no answer reads as False, while an unanswered HA or other question
    ''' reads as Nothing. That difference lets IsComplete flag unanswered HA items.
    ''' </summary>
    Public Property IsChecked As Boolean?
        Get
            If IsYN And Not _IsChecked.HasValue Then Return False
            Return _IsChecked
        End Get
        Set(value As Boolean?)
            _IsChecked = value
            OnPropertyChanged("IsChecked")
        End Set
    End Property
    ''' <summary>
    ''' Yes/no answers store as "1"/"0" and the other types store as Value. In the setter, any text
    ''' other than "1" or "0" for a yes/no question, such as an empty attribute, leaves IsChecked
    ''' unchanged.
    ''' </summary>
    Public Property SaveValue As String
        Get
            If IsYN Then
                If IsChecked Then Return "1"
                If Not IsChecked Then Return "0"
                Return ""
            Else
                Return Value
            End If
        End Get
        Set(value As String)
            If IsYN Then
                If value = "1" Then IsChecked = True
                If value = "0" Then IsChecked = False
            Else
                Me.Value = value
            End If
        End Set
    End Property
    Public Property Value As String
        Get
            Return _Value
        End Get
        Set(value As String)
            _Value = value
            OnPropertyChanged("value")
        End Set
    End Property
    ''' <summary>
    ''' Builds a new array of the ten digit strings "0" to "9" on each read.
    ''' </summary>
    Public ReadOnly Property Values As String()
        Get
            Return {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}
        End Get
    End Property
    ''' <summary>
    ''' Both "H1" and "H" count as headings: always complete, never written by SaveToNode. These, or
    ''' the next HA heading, end the range an HA answer is copied over.
    ''' </summary>
    Public ReadOnly Property IsH1 As Boolean
        Get
            Return HandS.QuestionType.QuestionType = "H1" Or HandS.QuestionType.QuestionType = "H"
        End Get
    End Property
    Public ReadOnly Property IsHA As Boolean
        Get
            Return HandS.QuestionType.QuestionType = "HA"
        End Get
    End Property
    ''' <summary>
    ''' An empty type code counts as yes/no, so such questions save as "1"/"0".
    ''' </summary>
    Public ReadOnly Property IsYN As Boolean
        Get
            Return HandS.QuestionType.QuestionType = "YN" Or HandS.QuestionType.QuestionType = ""
        End Get
    End Property
    Public ReadOnly Property IsTB As Boolean
        Get
            Return HandS.QuestionType.QuestionType = "TB"
        End Get
    End Property
    Public ReadOnly Property IsNDD As Boolean
        Get
            Return HandS.QuestionType.QuestionType = "NDD"
        End Get
    End Property
    ''' <summary>
    ''' Visible when there is no Link or no collection. Otherwise the parent is found
    ''' case-insensitively by key and cached in the WithEvents field, so its changes raise IsVisible
    ''' here. A missing parent leaves the question visible; an unset or False parent hides it.
    ''' </summary>
    Public ReadOnly Property IsVisible As Boolean
        Get
            If String.IsNullOrEmpty(HandS.Link) Then Return True
            If QuestionSet Is Nothing Then Return True


            Dim parent As RiskAssessment = QuestionSet.ItemByKey(HandS.Link)
            If parent IsNot VisibilityParent Then VisibilityParent = parent
            If VisibilityParent Is Nothing Then Return True
            Return VisibilityParent.IsChecked.GetValueOrDefault
        End Get
    End Property

    Private WithEvents VisibilityParent As RiskAssessment

    ''' <summary>
    ''' Any change on the parent re-raises IsVisible so bound controls hide or show this question;
    ''' the parent's validation changes no answer, so it raises none.
    ''' </summary>
    Private Sub VisibilityParent_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles VisibilityParent.PropertyChanged
        If VisibilityParent.isValidating Then Return
        OnPropertyChanged("IsVisible")
    End Sub



    Public ReadOnly Property QuestionSet As Collection
    ''' <summary>
    ''' Setting IsFinished makes Item start returning messages. The isValidating flag makes
    ''' AssessmentChanged and the visibility handler ignore these two notifications.
    ''' </summary>
    Public Sub ValidateData()
        IsFinished = True
        ' These notifications refresh the error display only; they are not a changed answer.
        isValidating = True
        OnPropertyChanged("IsChecked")
        OnPropertyChanged("Value")
        isValidating = False
    End Sub
    Private isValidating As Boolean
    Public Property IsFinished As Boolean

    Public Property OwnerAssessment As RiskAssessment

    ''' <summary>
    ''' Worked cases: a heading is True; an unset HA is False; any set IsChecked is True. A text box
    ''' with Value "" is False only when OwnerAssessment exists and its IsChecked is True. Nothing
    ''' or False there does not require text.
    ''' </summary>
    Public Function IsComplete() As Boolean
        If IsH1 Then Return True

        If IsHA And Not IsChecked.HasValue Then Return False
        If IsYN And Not IsChecked.HasValue Then Return False
        If IsChecked Then Return True
        If Not IsChecked Then Return True
        If IsTB AndAlso Value = "" AndAlso OwnerAssessment IsNot Nothing AndAlso OwnerAssessment.IsChecked Then Return False
        Return True
    End Function
    ''' <summary>
    ''' One answer as Survey.HandS holds it: the question's prefix and key, "=", then "1" or "0"
    ''' for yes/no and HA questions (nothing for an unset HA) and Value for the others.
    ''' </summary>
    Public Function Save() As String
        ' With prefix "Q" and key "7", a checked yes/no answer gives "Q7=1" and a text answer
        ' "abc" gives "Q7=abc".
        If IsH1 Then Return ""
        If Not IsHA AndAlso Not IsYN Then Return HandS.Prefix & HandS.Key & "=" & Value
        If IsChecked Then Return HandS.Prefix & HandS.Key & "=1"
        If Not IsChecked Then Return HandS.Prefix & HandS.Key & "=0"
        ' Reached only by an unset HA answer, since a yes/no IsChecked never reads Nothing.
        Return HandS.Prefix & HandS.Key & "="

    End Function

    ''' <summary>
    ''' The column names match the bound properties IsChecked and Value, and each message mirrors
    ''' the matching IsComplete rule.
    ''' </summary>
    Default Public Overridable ReadOnly Property Item(columnName As String) As String Implements IDataErrorInfo.Item
        Get
            If Not IsFinished Then Return ""
            Select Case columnName
                Case "IsChecked"
                    If IsHA And Not IsChecked.HasValue Then Return "You must specify " & HandS.Description
                    If IsYN And Not IsChecked.HasValue Then Return "You must specify " & HandS.Description
                Case "Value"
                    If IsTB AndAlso Value = "" AndAlso OwnerAssessment IsNot Nothing AndAlso OwnerAssessment.IsChecked Then Return "You must specify " & HandS.Description

            End Select
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' No object-level error is ever reported; all messages are per column.
    ''' </summary>
    Public ReadOnly Property [Error] As String Implements IDataErrorInfo.[Error]
        Get
            Return ""
        End Get

    End Property


    Public Class Collection
        Inherits DBClasses.DBC_RiskAssessment.Collection

        ''' <summary>
        ''' Compares keys without regard to case and returns the first match, or Nothing when no key
        ''' matches.
        ''' </summary>
        Public Function ItemByKey(key As String) As RiskAssessment
            For Each item As RiskAssessment In Me
                If StrComp(item.HandS.Key, key, CompareMethod.Text) = 0 Then Return item
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Checks every item without stopping early; an empty collection counts as complete.
        ''' </summary>
        Public ReadOnly Property IsComplete As Boolean
            Get
                Dim anyfailed As Boolean
                For Each item As RiskAssessment In Me
                    If Not item.IsComplete Then anyfailed = True
                Next
                Return Not anyfailed
            End Get
        End Property

        Public ReadOnly Property IsEmpty As Boolean
            Get
                Return Count = 0
            End Get
        End Property

        ''' <summary>
        ''' For each child element named attribute, every item takes the Value of the first inner
        ''' element whose ID matches its key exactly, case included, unlike ItemByKey. Items with no
        ''' match keep their current answer. If several such children match, the later ones
        ''' overwrite the earlier.
        ''' </summary>
        Public Sub LoadFromNode(node As Xml.XmlNode, attribute As String)
            If node Is Nothing Then Throw New ArgumentNullException("node")

            'Iterate through
            For Each child As Xml.XmlNode In node.ChildNodes
                If child.Name = attribute Then
                    For Each item As RiskAssessment In Me
                        For Each innerchild As Xml.XmlNode In child.ChildNodes
                            Dim keyref As String = XmlDataFile.GetAttribute(innerchild, "ID")
                            If keyref = item.HandS.Key Then
                                item.SaveValue = XmlDataFile.GetAttribute(innerchild, "Value")
                                Exit For
                            End If
                        Next
                    Next
                End If
            Next
        End Sub
        ''' <summary>
        ''' Validation of all items comes before node.RemoveAll, so an incomplete set throws
        ''' ValidationException and leaves the existing node untouched. Headings are not written.
        ''' </summary>
        Public Sub SaveToNode(node As Xml.XmlNode)
            If node Is Nothing Then Throw New ArgumentNullException("node")


            For Each item As RiskAssessment In Me
                item.ValidateData()
                If Not item.IsComplete Then Throw New ValidationException("You must complete all the assessment questions")
            Next

            node.RemoveAll()
            For Each item As RiskAssessment In Me
                If item.IsH1 Then Continue For
                Dim child As Xml.XmlNode = node.OwnerDocument.CreateElement("Answer")
                XmlDataFile.SetAttribute(child, "ID", item.HandS.Key)
                XmlDataFile.SetAttribute(child, "Value", item.SaveValue)
                node.AppendChild(child)
            Next
        End Sub
        ''' <summary>
        ''' Keeps one AssessmentChanged subscription per member. A Reset event carries neither list,
        ''' so it changes no subscription.
        ''' </summary>
        Private Sub Collection_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs) Handles MyBase.CollectionChanged
            If e.NewItems IsNot Nothing Then
                For Each item As RiskAssessment In e.NewItems
                    AddHandler item.PropertyChanged, AddressOf AssessmentChanged
                Next
            End If
            If e.OldItems IsNot Nothing Then
                For Each item As RiskAssessment In e.OldItems
                    RemoveHandler item.PropertyChanged, AddressOf AssessmentChanged
                Next

            End If
        End Sub

        ''' <summary>
        ''' Raised for every changed answer, so the tree or tree survey holding these answers is marked
        ''' changed and saved.
        ''' </summary>
        Public Event AnswerChanged As EventHandler
        ''' <summary>
        ''' When an HA answer changes, it is copied to every following item up to the next heading;
        ''' earlier items are not touched. Each copy raises PropertyChanged and comes back into this
        ''' handler.
        ''' </summary>
        Private Sub AssessmentChanged(sender As Object, e As PropertyChangedEventArgs)
            ' Example order: HA a, YN b, YN c, H d, YN e. Setting a to True sets b and c to True,
            ' stops at d and leaves e alone. Those copies come back here as non-HA changes, so
            ' AnswerChanged fires once for a and once each for b and c.
            Try
                Dim assessment As RiskAssessment = sender
                If assessment.isValidating Then Return
                If assessment.HandS.QuestionType.QuestionType = "HA" Then 'Propagate changes to any subs

                    Dim reached As Boolean = False

                    For Each item As RiskAssessment In Me
                        If item Is assessment Then
                            reached = True
                            Continue For
                        End If
                        If reached And (item.IsH1 Or item.IsHA) Then
                            reached = False
                            Exit For
                        End If
                        If reached Then item.IsChecked = assessment.IsChecked
                    Next

                End If
                OnPropertyChanged("summary")
                RaiseEvent AnswerChanged(Me, EventArgs.Empty)
            Catch ex As Exception
                EH.Log(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Lists complete, visible answers in collection order, one per line. A checked yes/no
        ''' answer shows as text "=Yes"; unchecked yes/no and empty text boxes are left out. Other
        ''' types show "=" and their Value. If nothing qualifies, the result is "No input".
        ''' </summary>
        Public ReadOnly Property Summary As String
            Get
                Dim sb As New System.Text.StringBuilder
                For Each a As RiskAssessment In Me
                    If a.IsComplete AndAlso a.IsVisible AndAlso Not (a.IsYN AndAlso Not a.IsChecked) AndAlso Not (a.IsTB And a.Value = "") Then
                        If sb.Length > 0 Then sb.Append(vbNewLine)
                        If a.IsYN Then
                            sb.Append(a.HandS.RiskAssessmentQuestion & "=Yes")


                        Else
                            sb.Append(a.HandS.RiskAssessmentQuestion & "=" & a.Value)
                        End If
                    End If
                Next
                If sb.Length = 0 Then Return "No input"
                Return sb.ToString
            End Get
        End Property

    End Class
End Class
