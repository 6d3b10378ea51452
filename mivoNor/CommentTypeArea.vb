''' <summary>
''' Sorts comments into an area such as risk, inspection or works, and gives a live filtered view of
''' the shared ArbStaticData.Comments list. The constructor turns the area name into a
''' Comment.CommentAreas value, and both flag properties and the Comments filter work from that
''' value. Comments builds a new collection from the shared list on each read, keeping those whose
''' area matches and whose types overlap CommentTypes. Edits made to that returned collection are
''' copied back into the shared list. A shared list of key comments, built once, supplies fixed
''' choices whose keys are the constants at the end.
''' </summary>
Public Class CommentTypeArea

    Public Sub New(ByVal area As String)
        CommentTypes = New CommentType.Collection
        Me.Area = area
        ' The name is matched case-insensitively, so "RISK" and "Risk" both give Risk, and any
        ' unknown or empty name falls to General. A null name fails at ToLower.
        Select Case area.ToLower
            Case "risk" : _CommentArea = Comment.CommentAreas.Risk
            Case "inspection" : _CommentArea = Comment.CommentAreas.Inspection
            Case "works" : _CommentArea = Comment.CommentAreas.Works
            Case Else : _CommentArea = Comment.CommentAreas.General
        End Select
    End Sub

    Private _CommentArea As Comment.CommentAreas
    Public ReadOnly Property CommentArea() As Comment.CommentAreas
        Get
            Return _CommentArea
        End Get
    End Property
    Public Property Area As String
    Public Property CommentTypes As CommentType.Collection

    ''' <summary>
    ''' False only for Inspection, or for any value outside the three listed areas.
    ''' </summary>
    Public ReadOnly Property IsMultipleCommentTypes As Boolean
        Get
            Select Case CommentArea
                Case Is = Comment.CommentAreas.Risk : Return True
                Case Is = Comment.CommentAreas.General : Return True
                Case Is = Comment.CommentAreas.Works : Return True
                Case Else : Return False
            End Select
        End Get
    End Property

    ''' <summary>
    ''' True only for Risk and General, so Works allows several comment types but not several survey
    ''' types.
    ''' </summary>
    Public ReadOnly Property IsMultipleSurveyTypes As Boolean
        Get
            Select Case CommentArea
                Case Is = Comment.CommentAreas.Risk : Return True
                Case Is = Comment.CommentAreas.General : Return True
                Case Is = Comment.CommentAreas.Works : Return False
                Case Else : Return False
            End Select
        End Get
    End Property

    ''' <summary>
    ''' A comment is kept when its area equals this one and either its CommentTypes text is blank or
    ''' its parsed list contains one of this area's types. With types {A, B}, a comment listing only
    ''' B matches on the second pass. Exit For stops after the first match, so no comment is added
    ''' twice. If CommentTypes is empty the inner loop never runs, and nothing is returned, not even
    ''' blank-typed comments.
    ''' </summary>
    Public ReadOnly Property Comments() As Comment.Collection
        Get
            Dim retVal As New Comment.Collection
            For Each cmt As Comment In ArbStaticData.Comments
                For Each [cType] As CommentType In CommentTypes
                    If cmt.CommentArea = Me.CommentArea Then
                        If String.IsNullOrWhiteSpace(cmt.CommentTypes) OrElse (cmt.ListCommentTypes.Contains([cType])) Then
                            retVal.Add(cmt)
                            Exit For
                        End If
                    End If
                Next
            Next

            ' The handler belongs to this fresh collection only, so edits must be made on the
            ' instance that was returned. Later changes to ArbStaticData.Comments do not reach it.
            AddHandler retVal.CollectionChanged,
                Sub(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
                    If e.NewItems IsNot Nothing Then
                        For Each cmt As Comment In e.NewItems
                            If Not ArbStaticData.Comments.Contains(cmt) Then
                                ArbStaticData.Comments.Add(cmt)
                            End If
                            ' Runs even when the comment was already in the shared list, so adding
                            ' it here moves it into this area.
                            cmt.CommentArea = Me.CommentArea
                        Next
                    End If
                    If e.OldItems IsNot Nothing Then
                        For Each cmt As Comment In e.OldItems
                            If ArbStaticData.Comments.Contains(cmt) Then
                                ArbStaticData.Comments.Remove(cmt)
                            End If
                        Next
                    End If
                End Sub

            Return retVal
        End Get
    End Property

    ''' <summary>
    ''' Key/description pair for the fixed choices. ToString returns the description so list
    ''' controls show readable text.
    ''' </summary>
    Public Class KeyComment
        Public Property Key As String
        Public Property Description As String
        Public Overrides Function ToString() As String
            Return Description
        End Function
    End Class

    Private Shared _KeyComments As List(Of KeyComment)
    Public Shared ReadOnly Property KeyComments() As List(Of KeyComment)
        Get
            ' Built on first access and then reused by every instance. Changes to the returned
            ' list affect all callers. The first entry, with an empty key, stands for the blank
            ' choice.
            If _KeyComments Is Nothing Then
                _KeyComments = New List(Of KeyComment)
                _KeyComments.Add(New KeyComment() With {.Key = "", .Description = ""})
                _KeyComments.Add(New KeyComment() With {.Key = KEY_COMMENT_OFFSITE, .Description = "Offsite"})
                _KeyComments.Add(New KeyComment() With {.Key = KEY_COMMENT_ETIOLATED, .Description = "Etiolated"})
                _KeyComments.Add(New KeyComment() With {.Key = KEY_COMMENT_JUSTIFIABLEREMOVAL, .Description = "Justifiable removal"})
                _KeyComments.Add(New KeyComment() With {.Key = KEY_COMMENT_RESTRICTEDROOTING, .Description = "Restricted rooting"})
                _KeyComments.Add(New KeyComment() With {.Key = KEY_COMMENT_KEYARBFEATURE, .Description = "Key Arb Feature"})
            End If
            Return _KeyComments
        End Get
    End Property

    Public Const KEY_COMMENT_OFFSITE As String = "Ofst"
    Public Const KEY_COMMENT_ETIOLATED As String = "Gt50"
    Public Const KEY_COMMENT_JUSTIFIABLEREMOVAL As String = "JR"
    Public Const KEY_COMMENT_RESTRICTEDROOTING As String = "RR"
    Public Const KEY_COMMENT_KEYARBFEATURE As String = "KeyA"

End Class
