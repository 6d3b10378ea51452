' Work lookups and the records hung on a tree work.
Namespace webApi
''' <summary>
''' WorkPriority, WorkPurpose, WorkRecommendedStart, WorkRepeatOption and WorkStatus share the same
''' pattern. Each has name, description and key strings, isDefault and isDeleted flags, a tS Byte
''' array, and audit fields whose dates read Date.MinValue and user IDs 0 until set.
''' </summary>
Public Class WorkPriority : Inherits IQItem
    Public Property workPriorityShortName As String
    Public Property workPriorityDescription As String
    Public Property workPriorityKey As String
    ''' <summary>
    ''' The time unit is a free string and the quantity an Integer that reads 0 until set. The class
    ''' does not combine or check them.
    ''' </summary>
    Public Property workPriorityTimeUnit As String
    Public Property workPriorityTimeQuantity As Integer
    ''' <summary>
    ''' redStatusDays and amberStatusDays are set independently, and nothing orders one against the
    ''' other.
    ''' </summary>
    Public Property redStatusDays As Integer
    Public Property amberStatusDays As Integer
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of WorkPriority) : End Class
End Class
Public Class WorkPurpose : Inherits IQItem
    Public Property workPurposeShortName As String
    Public Property workPurposeDescription As String
    Public Property workPurposeKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of WorkPurpose) : End Class
End Class
Public Class WorkRecommendedStart : Inherits IQItem
    Public Property workRecommendedStartShortName As String
    Public Property workRecommendedStartDescription As String
    Public Property workRecommendedStartKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of WorkRecommendedStart) : End Class
End Class
Public Class WorkRepeatOption : Inherits IQItem
    Public Property workRepeatShortName As String
    Public Property workRepeatDescription As String
    Public Property workRepeatKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of WorkRepeatOption) : End Class
End Class
''' <summary>
''' Unlike the other lookups here, this one has only a short name and a description, with no key,
''' flags or audit fields.
''' </summary>
Public Class WorkRiskAssessment : Inherits IQItem
    Public Property workRiskAssessmentShortName As String
    Public Property workRiskAssessmentDescription As String
End Class
Public Class WorkStatus : Inherits IQItem
    Public Property workStatusShortName As String
    Public Property workStatusDescription As String
    Public Property workStatusKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of WorkStatus) : End Class
End Class
Public Class WorkSubOption : Inherits IQItem
    ''' <summary>
    ''' workOptionID is non-nullable, so a sub-option with no option set reads 0 rather than
    ''' Nothing.
    ''' </summary>
    Public Property workOptionID As Integer
    Public Property workSubOptionShortName As String
    Public Property workSubOptionDescription As String
    Public Property workSubOptionInput As String
    Public Property workSubOptionKey As String
    ''' <summary>
    ''' subOptionIndex is a plain Integer that reads 0 until set. The class does not check it
    ''' against TreeWork's workSubOption1ID or workSubOption2ID.
    ''' </summary>
    Public Property subOptionIndex As Integer
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    ''' <summary>
    ''' Like the nested Collection classes elsewhere, it adds no members to IQItem.Collection(Of
    ''' WorkSubOption).
    ''' </summary>
    Public Class Collection : Inherits IQItem.Collection(Of WorkSubOption) : End Class
End Class
''' <summary>
''' TreeWork's constructor creates an empty TreeWorkComment.Collection for its comments property, so
''' these records are what that list holds.
''' </summary>
Public Class TreeWorkComment : Inherits IQItem
    ''' <summary>
    ''' treeWorkID is Integer?, so a comment can be held with no tree work ID set.
    ''' </summary>
    Public Property treeWorkID As Integer?
    Public Property treeNo As Double?
    Public Property commentID As Integer?
    Public Property comment As String
    Public Property commentTypeID As Integer?
    Public Property treeWorkCommentGUID As Guid?
    Public Class Collection : Inherits IQItem.Collection(Of TreeWorkComment) : End Class
End Class
''' <summary>
''' This holds two non-nullable IDs that read 0 until assigned. Nothing in the class stops the same
''' pair from being stored twice.
''' </summary>
Public Class TreeWorkRiskAssessment : Inherits IQItem
    Public Property treeWorkID As Integer
    Public Property workRiskAssessmentID As Integer
End Class
End Namespace
