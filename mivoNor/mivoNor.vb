' Declares two display-mode enumerations and a set of thin subclasses, each inheriting a DBC_ base
' class and nesting a Collection that inherits the base's Collection. The subclasses add no
' members, giving project code its own names, such as AgingCode and AgingCode.Collection, for the
' inherited behaviour.
Imports mivoNor.DBClasses

''' <summary>
''' Values are explicit, so the stored numbers 0 to 2 stay fixed if members are reordered.
''' </summary>
Public Enum DaylightModes
    Standard = 0
    Bright = 1
    Battery = 2
End Enum
''' <summary>
''' Only Standard is numbered; the rest count up from it, so Works is 1 and WorksInspectionsStatus
''' is 5, and inserting a member shifts every value after it.
''' </summary>
Public Enum DisplayStyles
    Standard = 0
    Works
    WorksStatus
    Inspections
    InspectionsStatus
    WorksInspectionsStatus
End Enum
    Public Class AgingCode
        Inherits DBC_AgingCode

        ''' <summary>
        ''' Nesting the collection lets callers write AgingCode.Collection; the same pattern repeats
        ''' for every class below.
        ''' </summary>
        Public Class Collection
            Inherits DBC_AgingCode.Collection
        End Class

    End Class
    Public Class ArbEvolveSettingKey
        Inherits DBC_ArbEvolveSettingKey

        Public Class Collection
            Inherits DBC_ArbEvolveSettingKey.Collection
        End Class

    End Class
    Public Class Enquiry
        Inherits DBC_Enquiry

        Public Class Collection
            Inherits DBC_Enquiry.Collection
        End Class

    End Class
    Public Class EnquiryResponse
        Inherits DBC_EnquiryResponse

        Public Class Collection
            Inherits DBC_EnquiryResponse.Collection
        End Class

    End Class
Namespace DBClasses
    ''' <summary>
    ''' File alone is declared inside the DBClasses namespace, so code without that namespace
    ''' imported must write DBClasses.File.
    ''' </summary>
    Public Class File
        Inherits DBC_File

        Public Class Collection
            Inherits DBC_File.Collection
        End Class

    End Class
End Namespace
    ''' <summary>
    ''' MetaData and the classes after it are back outside DBClasses, beside the earlier wrappers.
    ''' </summary>
    Public Class MetaData
        Inherits DBC_MetaData

        Public Class Collection
            Inherits DBC_MetaData.Collection
        End Class

    End Class
    Public Class OrganisationContact
        Inherits DBC_OrganisationContact

        Public Class Collection
            Inherits DBC_OrganisationContact.Collection
        End Class

    End Class
    Public Class OrganisationTypeFlag
        Inherits DBC_OrganisationTypeFlag

        Public Class Collection
            Inherits DBC_OrganisationTypeFlag.Collection
        End Class

    End Class
    Public Class SecurityGroupReport
        Inherits DBC_SecurityGroupReport

        Public Class Collection
            Inherits DBC_SecurityGroupReport.Collection
        End Class

    End Class
    Public Class SecurityGroup
        Inherits DBC_SecurityGroup

        Public Class Collection
            Inherits DBC_SecurityGroup.Collection
        End Class

    End Class
    Public Class SecurityGroupUser
        Inherits DBC_SecurityGroupUser

        Public Class Collection
            Inherits DBC_SecurityGroupUser.Collection
        End Class

    End Class
    Public Class SiteVisitDocument
        Inherits DBC_SiteVisitDocument

        Public Class Collection
            Inherits DBC_SiteVisitDocument.Collection
        End Class

    End Class
    Public Class SpeciesAttribute
        Inherits DBC_SpeciesAttribute

        Public Class Collection
            Inherits DBC_SpeciesAttribute.Collection
        End Class

    End Class
    Public Class TreeWorkRiskAssessment
        Inherits DBC_TreeWorkRiskAssessment

        Public Class Collection
            Inherits DBC_TreeWorkRiskAssessment.Collection
        End Class

    End Class
    Public Class UserProfile
        Inherits DBC_UserProfile

        Public Class Collection
            Inherits DBC_UserProfile.Collection
        End Class

    End Class
    ''' <summary>
    ''' WorkRiskAssessment and TreeWorkRiskAssessment are separate wrappers over separate DBC_
    ''' bases.
    ''' </summary>
    Public Class WorkRiskAssessment
        Inherits DBC_WorkRiskAssessment

        Public Class Collection
            Inherits DBC_WorkRiskAssessment.Collection
        End Class

    End Class
