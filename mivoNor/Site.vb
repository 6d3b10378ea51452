' Extends the generated Site record with behaviour for WPF screens, and gives Age and AgeCategory
' their key and description mappings. Site joins its address parts into one text, exposes
' combo-box lookups that ReferenceValue wrappers resolve against lists in the shared
' aEStatic.ArbStaticData, and reports field warnings through IDataErrorInfo by calling CheckInput.
' Copies are made by a round trip through the API model. Site.Collection merges API records by
' name, sorts in place and offers a filtered view. Each Site instance reads ArbStaticData while
' its field initialisers run, so that shared object is created before any Site can finish
' constructing.
Imports System.ComponentModel
Imports mivoNor.DBClasses
Imports TelerikDBGrid.Helper
Imports System.Xml.XPath
Imports System.Windows.Data
Imports mivoNor.webApi

Partial Public Class Site
    Inherits DBC_Site
    Implements IDataErrorInfo, IUniqueKey

#Region "Safe Constructors and destructors"

    Sub New()



    End Sub

    ''' <summary>
    ''' Runs once for the type, before its first use, and pairs each of the five address-part
    ''' property names with the composed Address property name.
    ''' </summary>
    Shared Sub New()
        IQItem.AddLink(New System.Diagnostics.StackFrame, "Address1", "Address")
        IQItem.AddLink(New System.Diagnostics.StackFrame, "Address2", "Address")
        IQItem.AddLink(New System.Diagnostics.StackFrame, "Address3", "Address")
        IQItem.AddLink(New System.Diagnostics.StackFrame, "Address4", "Address")
        IQItem.AddLink(New System.Diagnostics.StackFrame, "PostCode", "Address")
    End Sub

#End Region
#Region "Addresses - provides accumulation of address data in case the need to store multi-line addresses form"
    ''' <summary>
    ''' Address1 is always the first line, even when it is empty; each later part is added only when
    ''' non-empty, so no blank lines appear between parts. For example, Address1 "1 High St",
    ''' Address2 empty and PostCode "AB1 2CD" give "1 High St" and "AB1 2CD" separated by a CR/LF.
    ''' </summary>
    Public ReadOnly Property Address As String
        Get
            Dim st As String = Me.Address1

            If Not String.IsNullOrEmpty(Address2) Then
                st += vbCrLf & Me.Address2
            End If
            If Not String.IsNullOrEmpty(Address3) Then
                st += vbCrLf & Me.Address3
            End If
            If Not String.IsNullOrEmpty(Address4) Then
                st += vbCrLf & Me.Address4
            End If

            If Not String.IsNullOrEmpty(PostCode) Then
                st += vbCrLf & PostCode
            End If
            Return st

        End Get
    End Property

#End Region
#Region "Areas - the areas covered by teh site"

    ''' <summary>
    ''' Each Site gets its own empty Areas list when it is constructed.
    ''' </summary>
    Public Property Areas As New Area.Collection

#End Region
    Private _Trees As Tree.Collection
    ''' <summary>
    ''' The tree list is created on first read, so this never returns Nothing.
    ''' </summary>
    Public ReadOnly Property Trees As Tree.Collection
        Get
            If _Trees Is Nothing Then
                _Trees = New Tree.Collection
            End If
            Return _Trees
        End Get
    End Property
    ''' <summary>
    ''' These lists are given this Site as their owner when they are created; Areas and Surveys are
    ''' not.
    ''' </summary>
    Public Property TPOs As New TPO.Collection(Me)
    Public Property ConservationAreas As New ConservationArea.Collection(Me)
   Public Property Surveys As New Survey.Collection

    ''' <summary>
    ''' Reading this property changes the data: if Areas is empty, a blank Area is added first, so
    ''' any binding to MainArea leaves the site with at least one area.
    ''' </summary>
    Public ReadOnly Property MainArea As Area
        Get
            If Areas.Count = 0 Then
                Areas.Add(New Area)
            End If
            Return Areas.Item(0)
        End Get
    End Property

#Region "Organisation - Combobox support"
    ''' <summary>
    ''' Each ReferenceValue is given the matching list from the shared static data and the name of
    ''' the ID column that holds the reference.
    ''' </summary>
    Private _Organisation As New ReferenceValue(Of Organisation)(Me, aEStatic.ArbStaticData.Organisations, "OrganisationID")
    Public Property Organisation As Organisation
        Get
            Return _Organisation("Organisation")
        End Get
        Set(value As Organisation)
            _Organisation.SetValue(value, "Organisation")
        End Set
    End Property

    Public ReadOnly Property Organisations As ICollectionView
        Get
            Return aEStatic.ArbStaticData.Organisations.Recent(Me.Organisation)
        End Get
    End Property

    Public Property OrganisationName As String
        Get
            If Me.Organisation Is Nothing Then Return Nothing
            Return Me.Organisation.OrganisationName
        End Get
        Set(value As String)
            ' The match ignores case and is made against each organisation's Description. The
            ' first match is assigned and the setter returns at once, so the notifications at the
            ' end are not raised on this path.
            For Each row In aEStatic.ArbStaticData.Organisations
                If row.Description.ToLower = value.ToLower Then
                    Me.Organisation = row
                    Return
                End If
            Next
            ' For strings, "> """ holds for any non-empty value. An empty value skips creation and
            ' only raises the two notifications.
            If value > "" Then
                ' If the user answers No, the setter exits without raising change notifications,
                ' so Organisation keeps its previous value.
                If EH.MsgBox("Do you want to set up '" & value & "'" & vbCrLf & "As a new organisation/client?", System.Windows.MessageBoxButton.YesNo, System.Windows.MessageBoxImage.Question) = System.Windows.MessageBoxResult.No Then
                    Exit Property
                End If
                ' The key is a fresh Organisation's Prefix, then the list count plus one padded to
                ' three digits, then the current millisecond. With 12 organisations at millisecond
                ' 47, the prefix is followed by "013" and "47".
                Organisation = New Organisation With {.Description = value, .Key = New Organisation().Prefix & (1 + aEStatic.ArbStaticData.Organisations.Count).ToString("000") & Now.Millisecond.ToString}
                aEStatic.ArbStaticData.Organisations.Add(Organisation)
                ' The new organisation is written to the static XML file straight away, not when
                ' the site is saved.
                XmlDataFile.SaveStatic(ArbStaticData)
            End If
            OnPropertyChanged("OrganisationName")
            OnPropertyChanged("Organisation")
        End Set
    End Property

#End Region

#Region "Responsible Team - combo box"
    Private _ResponsibleTeam As New ReferenceValue(Of ResponsibleTeam)(Me, aEStatic.ArbStaticData.ResponsibleTeams, "ResponsibleTeamID")
    Public Property ResponsibleTeam As ResponsibleTeam
        Get
            Return _ResponsibleTeam("ResponsibleTeam")
        End Get
        Set(value As ResponsibleTeam)
            _ResponsibleTeam.SetValue(value, "ResponsibleTeam")
        End Set
    End Property
    Public ReadOnly Property ResponsibleTeams As ICollectionView
        Get
            Return aEStatic.ArbStaticData.ResponsibleTeams.Recent(Me.ResponsibleTeam)
        End Get
    End Property

#End Region
#Region "Rsik combo box"
    Private _RiskRating As New ReferenceValue(Of RiskRating)(Me, aEStatic.ArbStaticData.RiskRatings, "RiskRatingID")
    Public Property RiskRating As RiskRating
        Get
            Return _RiskRating("RiskRating")
        End Get
        Set(value As RiskRating)
            _RiskRating.SetValue(value, "RiskRating")
        End Set
    End Property
    Public ReadOnly Property RiskRatings As ICollectionView
        Get
            Return aEStatic.ArbStaticData.RiskRatings.Recent(Me.RiskRating)
        End Get
    End Property

#End Region
#Region "Soil Type combe box"

    Private _SoilType As New ReferenceValue(Of SoilType)(Me, aEStatic.ArbStaticData.SoilTypes, "SoilTypeID")
    Public Property SoilType As SoilType
        Get
            Return _SoilType("SoilType")
        End Get
        Set(value As SoilType)
            _SoilType.SetValue(value, "SoilType")
        End Set
    End Property
    Public ReadOnly Property SoilTypes As ICollectionView
        Get
            Return aEStatic.ArbStaticData.SoilTypes.Recent(Me.SoilType)
        End Get
    End Property

#End Region
#Region "Map drawing manipulation"

    ''' <summary>
    ''' An empty path from Survey.SelectMapFile leaves MapFileName as it was. Any other path is
    ''' turned into a relative path by Survey.GetMapRelativePath before it is stored.
    ''' </summary>
    Public ReadOnly Property SelectMapFileCommand As New RelayCommand(Sub()
                                                                          Dim st As String = Survey.SelectMapFile

                                                                          If Not String.IsNullOrEmpty(st) Then
                                                                              MapFileName = Survey.GetMapRelativePath(st)
                                                                          End If
                                                                      End Sub)

#End Region
#Region "Error checking"

    ''' <summary>
    ''' Maps a bound property name to the warning from CheckInput for its field ID. The reference
    ''' properties and their ID columns map to the same check, so a binding to either name shows the
    ''' same message.
    ''' </summary>
    Public ReadOnly Property Item(columnName As String) As String Implements IDataErrorInfo.Item
        Get
            Select Case columnName
                Case "SiteName"
                    Return CheckInput(Field.SiteName.ID, Me.SiteName).Warning
                Case "ResponsibleTeam", "ResponsibleTeamID"
                    Return CheckInput(Field.ResponsibleTeam.ID, Me.ResponsibleTeam).Warning
                Case "Organisation", "OrganisationID"
                    Return CheckInput(Field.Organisation.ID, Me.Organisation).Warning
                Case "RiskRating", "RiskRatingID"
                    Return CheckInput(Field.SiteRiskRating.ID, Me.RiskRating).Warning
                Case "SoilType", "SoilTypeID"
                    Return CheckInput(Field.SoilType.ID, Me.SoilType).Warning
                Case "Address1"
                    Return CheckInput(Field.Address1.ID, Me.Address1).Warning
                Case "Address2"
                    Return CheckInput(Field.Address2.ID, Me.Address2).Warning
                Case "Address3"
                    Return CheckInput(Field.Address3.ID, Me.Address3).Warning
                Case "Address4"
                    Return CheckInput(Field.Address4.ID, Me.Address4).Warning
                Case "PostCode"
                    Return CheckInput(Field.PostCode.ID, Me.PostCode).Warning
                Case "Location"
                    Return CheckInput(Field.SiteLocation.ID, Me.Location).Warning
                Case "LocationNotes"
                    Return CheckInput(Field.SiteLocationNotes.ID, Me.LocationNotes).Warning
                ' The names listed from here down have no check and fall through to the empty
                ' result, as does any name not listed at all.
                Case "IsConservationArea"
                Case "CTIRating"
                Case "IsDeleted", "CreatedDate", "CreatedByUserID", "ModifiedDate", "ModifiedByUserID"
                Case "Score", "Areas", "Surveys", "MainArea", "Item", "Error", "XMLGroupName", "XMLKey", "Prefix", "Key", "Description", "XMLItemName", "XLDesc", "IsDefault", "DoNotSave", "IsEmpty", "SortOrder"
            End Select
            Return ""
        End Get
    End Property


#End Region

    ''' <summary>
    ''' Set only by the parameterless Clone, which points it at the Site that was copied.
    ''' </summary>
    Public ReadOnly Property Original As Site

    ''' <summary>
    ''' Copies every API-model value from this Site into item. An ID of zero means the ID column
    ''' cannot carry the reference, so the referenced object itself is then assigned for each of the
    ''' four lookups.
    ''' </summary>
    Public Sub Clone(item As Site)
        Site.SetAPIModel(Me.GetAPIModel, item)

        If Me.RiskRatingID = 0 Then
            item.RiskRating = Me.RiskRating
        End If
        If Me.ResponsibleTeamID = 0 Then
            item.ResponsibleTeam = Me.ResponsibleTeam
        End If


        If Me.OrganisationID = 0 Then
            item.Organisation = Me.Organisation
        End If


        If Me.SoilTypeID = 0 Then
            item.SoilType = Me.SoilType
        End If
    End Sub

    ''' <summary>
    ''' Unlike the other overload, this one does not copy references whose ID is zero. It builds a
    ''' new Site from the API model and records this instance as its Original.
    ''' </summary>
    Public Function Clone() As Site
        Dim itm As Site = Site.SetAPIModel(Me.GetAPIModel)

        itm._Original = Me
        Return itm
    End Function

    ''' <summary>
    ''' Always empty; warnings are given per property through Item only.
    ''' </summary>
    Public ReadOnly Property [Error] As String Implements IDataErrorInfo.Error
        Get
            Return ""
        End Get
    End Property

    Public Property IsNewSite As Boolean
    ''' <summary>
    ''' A new site's text is "New site/area" followed directly by its name, with no separator added.
    ''' </summary>
    Public Overrides Function ToString() As String
        If Me.IsNewSite Then
            Return "New site/area" & Me.SiteName
        End If
        Return Me.SiteName
    End Function

    Public Class Collection
        Inherits DBC_Site.Collection

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Looks for an existing site with the same name, ignoring case. Only the first match is
        ''' updated in place; if there is none, a new Site built from the API values is appended.
        ''' </summary>
        Public Shadows Sub Merge(newItem As mivoNor.webApi.Site)
            For Each itm In Me
                If itm.SiteName.ToLower = newItem.siteName.ToLower Then
                    Call mivoNor.DBClasses.DBC_Site.SetAPIModel(newItem, itm)
                    Return
                End If
            Next
            Dim r As New Site()
            Call mivoNor.DBClasses.DBC_Site.SetAPIModel(newItem, r)
            Me.Add(r)
        End Sub

        ''' <summary>
        ''' Sorts in place so the same collection instance is kept. Non-deleted sites come first,
        ''' since False orders before True, then sites are ordered by name. OrderBy reads the whole
        ''' source on its first enumeration, so moving items inside the loop does not upset the
        ''' order. For [B, A]: A is found at index 1, not 0, so it is moved to 0, and B is then
        ''' already at 1.
        ''' </summary>
        Public Sub Sort()
            Dim st As IOrderedEnumerable(Of Site)
            st = From item As Site In Me Order By item.IsDeleted, item.SiteName
            Dim lp As Integer = 0

            For Each row In st
                If Me.IndexOf(row) <> lp Then
                    Me.Remove(row)
                    Me.Insert(lp, row)
                End If
                lp += 1
            Next
        End Sub

        Private _ShowDeleted As Boolean = False
        Public Property ShowDeleted As Boolean
            Get
                Return _ShowDeleted
            End Get
            Set(value As Boolean)
                _ShowDeleted = value
                ' Re-runs the view's filter so that deleted sites appear or disappear at once.
                View.Refresh()
            End Set
        End Property

        ''' <summary>
        ''' Works on the collection's default view. It hides deleted sites unless ShowDeleted is set
        ''' and sorts with the same keys as Sort, with deleted sites last and then by name. The
        ''' filter and sort descriptions are set on every read.
        ''' </summary>
        Public ReadOnly Property View As ICollectionView
            Get

                Dim dv As ICollectionView = CollectionViewSource.GetDefaultView(Me)

                dv.Filter = Function(item As Object) As Boolean

                                If Not ShowDeleted AndAlso (CType(item, Site).IsDeleted) Then Return False
                                Return True
                            End Function
                dv.SortDescriptions.Add(New System.ComponentModel.SortDescription("IsDeleted", ListSortDirection.Ascending))
                dv.SortDescriptions.Add(New System.ComponentModel.SortDescription("SiteName", ListSortDirection.Ascending))
                Return dv
            End Get
        End Property
        ''' <summary>
        ''' Flattens the trees of all areas of all sites into a new list. As it goes, it sets each
        ''' area's Site and each tree's Area, so after a call every listed tree can reach its area
        ''' and site.
        ''' </summary>
        Public Function Trees() As Tree.Collection
            Dim rv As New Tree.Collection

            For Each row As Site In Me
                For Each ar In row.Areas
                    ar.Site = row
                    For Each t In ar.Trees
                        t.Area = ar
                        rv.Add(t)
                    Next
                Next
            Next

            Return rv
        End Function
    End Class

#Region "+ IStaticItem"

    Public Overrides ReadOnly Property XMLGroupName As String = "Sites"
    Public Overrides ReadOnly Property XMLKey As String = "SiteName"
    Public Overrides ReadOnly Property Prefix As String = "Site"
    ''' <summary>
    ''' Key and Description both read and write SiteName, so setting either one renames the site.
    ''' Only the Description setter raises its own change notification.
    ''' </summary>
    Public Overrides Property Key As String
        Get
            Return SiteName
        End Get
        Set(value As String)
            SiteName = value
        End Set
    End Property

    Public Overrides Property Description As String
        Get
            Return SiteName
        End Get
        Set(value As String)
            SiteName = value
            OnPropertyChanged("Description")
        End Set
    End Property

#End Region

#Region "+ IUniqueKey"

    ''' <summary>
    ''' Resolves through Description to SiteName, the same value Merge matches on, though Merge
    ''' ignores case.
    ''' </summary>
    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property
#End Region

End Class

''' <summary>
''' Holds the single arbDBStatic instance that every lookup list and combo box in this code reads
''' from.
''' </summary>
Public Module aEStatic
    ReadOnly Property ArbStaticData As New arbDBStatic

End Module


Partial Public Class Age
    Inherits DBC_Age
    Implements IUniqueKey

    Public Overrides ReadOnly Property XMLGroupName As String = "Age"

    ''' <summary>
    ''' Maps the generic Description onto AgeDescription and raises a change notification for the
    ''' Description name as well.
    ''' </summary>
    Public Overrides Property Description As String
        Get
            Return AgeDescription
        End Get
        Set(value As String)
            AgeDescription = value
            OnPropertyChanged("Description")
        End Set
    End Property

    Public Overrides ReadOnly Property Prefix As String = "Ag"

    Public Overrides Property Key As String
        Get
            Return AgeKey
        End Get
        Set(value As String)
            AgeKey = value
        End Set
    End Property

    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property

    Public Class Collection
        Inherits mivoNor.DBClasses.DBC_Age.Collection

        ''' <summary>
        ''' Compares name, ignoring case, with each age's description first and then its short name.
        ''' The first age that matches either one is returned, or Nothing if none does.
        ''' </summary>
        Public Function ItemByName(name As String) As Age
            For Each itm As Age In Me
                If itm.AgeDescription.ToLower = name.ToLower Then
                    Return itm
                End If
                If itm.AgeShortName.ToLower = name.ToLower Then
                    Return itm
                End If
            Next
            Return Nothing
        End Function

    End Class


End Class
Partial Public Class AgeCategory
    Inherits DBC_AgeCategory
    Implements IUniqueKey

    Public Overrides ReadOnly Property XMLGroupName As String = "AgeCategory"

    ''' <summary>
    ''' Maps the generic Description onto AgeCategoryDescription and raises a change notification
    ''' for Description.
    ''' </summary>
    Public Overrides Property Description As String
        Get
            Return AgeCategoryDescription
        End Get
        Set(value As String)
            AgeCategoryDescription = value
            OnPropertyChanged("Description")
        End Set
    End Property
    Public Overrides ReadOnly Property Prefix As String
        Get
            Return "AC"
        End Get
    End Property

    ''' <summary>
    ''' Maps the generic Key onto AgeCategoryKey, in the same way Age maps it onto AgeKey.
    ''' </summary>
    Public Overrides Property Key As String
        Get
            Return AgeCategoryKey
        End Get
        Set(value As String)
            AgeCategoryKey = value
        End Set
    End Property

    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property

    Public Class Collection
        Inherits DBC_AgeCategory.Collection

    End Class

End Class
