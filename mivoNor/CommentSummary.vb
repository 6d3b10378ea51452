' Adds four lookup-backed properties to a comment summary record. Each property is linked to one
' of the static lists in aEStatic.ArbStaticData through an IQItem.ReferenceValue field, which also
' names the ID column to use. The properties read and write only through those fields and pass
' their own property name as the second argument. Description and Key are stubbed out, so the
' record has no text label or key of its own.
Imports System.Collections.ObjectModel
Imports System.Linq.Enumerable
Imports System.ComponentModel

Public Class CommentSummary
    Inherits DBClasses.DBC_CommentSummary

    Public Overrides ReadOnly Property XMLGroupName As String = "CommentSummaries"
    ''' <summary>
    ''' Always returns an empty string and ignores assignments, so every summary shows a blank
    ''' description.
    ''' </summary>
    Public Overrides Property Description As String
        Get
            Return ""
        End Get
        Set(value As String)
        End Set
    End Property

    Public Overrides ReadOnly Property Prefix As String = "CS"
    ''' <summary>
    ''' Like Description, the key is always empty and writes are dropped.
    ''' </summary>
    Public Overrides Property Key As String
        Get
            Return ""
        End Get
        Set(value As String)
        End Set
    End Property

    Public Class Collection
        Inherits DBClasses.DBC_CommentSummary.Collection


    End Class

    ''' <summary>
    ''' Field initializers run at construction with Me as owner, so each reference is bound to this
    ''' record before any property is read.
    ''' </summary>
    Private _CulturalValue As New IQItem.ReferenceValue(Of CulturalValue)(Me, aEStatic.ArbStaticData.CulturalValues, "CulturalValueID")
    Public Property CulturalValue As CulturalValue
        Get
            Return _CulturalValue("CulturalValue")
        End Get
        Set(value As CulturalValue)
            Dim oldval As CulturalValue = _CulturalValue("CulturalValue")
            _CulturalValue.SetValue(value, "CulturalValue")
        End Set
    End Property

    Private _LandscapeValue As New IQItem.ReferenceValue(Of LandscapeValue)(Me, aEStatic.ArbStaticData.LandscapeValues, "LandscapeValueID")
    Public Property LandscapeValue As LandscapeValue
        Get
            Return _LandscapeValue("LandscapeValue")
        End Get
        Set(value As LandscapeValue)
            _LandscapeValue.SetValue(value, "LandscapeValue")
        End Set
    End Property

    Private _quality As New IQItem.ReferenceValue(Of Quality)(Me, aEStatic.ArbStaticData.Qualities, "QualityID")
    Public Property Quality As Quality
        Get
            Return _quality("Quality")
        End Get
        Set(value As Quality)
            _quality.SetValue(value, "Quality")
        End Set
    End Property

    Private _Potential As New IQItem.ReferenceValue(Of Potential)(Me, aEStatic.ArbStaticData.Potentials, "PotentialID")
    Public Property Potential As Potential
        Get
            Return _Potential("Potential")
        End Get
        Set(value As Potential)
            _Potential.SetValue(value, "Potential")
        End Set
    End Property

End Class
