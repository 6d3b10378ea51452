' Builds a shared list of release notes, each entry holding a dotted version, a title and notes
' text. The list is filled once, when the class is first used, and keeps only entries whose
' version is not below the LastHistory value stored in settings. An instance acts as the data
' source for showing that list. Its DontShowAgain flag can reload the full list when nothing is
' pending, and its close command may record EH.AppVersion as the new threshold before emptying the
' list. The shared collection and the IncludeEverything flag are the state that links these steps,
' so the list must be empty before the flag can trigger a reload.
Imports mivoNor

''' <summary>
''' Each instance is one release-note entry, while the shared members hold the whole list that every
''' instance sees.
''' </summary>
Public Class History
    Inherits ACBaseObject

    ''' <summary>
    ''' While False, Add skips entries older than LastHistory. The DontShowAgain setter switches it
    ''' to True so that a repopulation loads every entry, and nothing here switches it back for the
    ''' rest of the process.
    ''' </summary>
    Private Shared IncludeEverything As Boolean = False
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Runs once, before the first use of any History member, so VersionHistory is already filled
    ''' by the time anything reads it. The shared initialisers for IncludeEverything and
    ''' VersionHistory run before this body.
    ''' </summary>
    Shared Sub New()
        PopulateHistory()
    End Sub

    ''' <summary>
    ''' Appends entries in the order they are written here and never sorts them, so the display
    ''' order is the call order. It adds to whatever the collection already holds, which is why the
    ''' DontShowAgain setter calls it only when the list is empty.
    ''' </summary>
    Public Shared Sub PopulateHistory()
        'Add version history here

        Add("1-25-1010-1", "GPS", "Improved GPS handling")
        ' Several entries may share one version string, and each one passes or fails the version
        ' filter on its own.
        Add("1-25-1003-1", "Plan", "Added options to not output canopy, RPA and/or shadow when a tree is 'dead'")
        Add("1-25-1003-1", "Tree Input", "Optional checking of input for dead trees, e.g. if age is 'dead' check that physiology is also 'dead'")
        Add("1-25-1003-1", "Tree List Filtering", "There is now a Filtered option on the map display options that will hide any trees that have been filtered out via the header filters on the tree list screen")
        Add("1-25-0822-1", "Group Canopy Hatching", "Added setting 'Use separate layers for group canopy hatching' to put group canopy onto separate layers to tree canopy and option to show/hide group canopy on drawing")
        Add("1-25-0625-1", "Pests & Diseases", "Added new pest and diseases input field")
        ' A string literal may span source lines, and the line break and any leading spaces on the
        ' continuation line become part of the notes text. This is how several points appear under
        ' one title.
        Add("1-24-1211-1", "Excel Templates", "Added new WorksOnly option to exclude dates.
Added settings options to display text when no works have been noted or to append to works when works all completed or tree removed.")
        Add("1-24-0923-1", "Application", "Added ruler to map screen to measure distance between two points")
        Add("1-24-0923-1", "Application", "Added built in camera to simplify taking photos")
        Add("1-24-0923-1", "Plan", "Added optional display for RAG (red, amber, green) colouring of trees based on work or inspection priorities or both")
        Add("1-23-1018-1", "Application", "Added 'are you sure' when closing app on tablet to avoid accidentally closing")
        Add("1-23-0414-1", "Plan", "Added setting to highlight points which will add a cross on top of any points on the drawing so that they are easier to see
Added option to show only tag numbers on a plan")
        Add("1-23-0315-1", "Plan", "Added colour coding on hazard/risk survey plans instead of BS5837 colours")
        Add("1-23-0208-1", "Excel Templates", "Template editor added to simplify adding fields into Excel template")
        Add("1-23-0208-1", "What3Words", "What3Words address output option added for Excel templates")
        Add("1-22-1116-1", "Re-inspections", "Added filter buttons to only show trees due inspection and/or trees with works")
        Add("1-22-1116-1", "Survey", "Moved Import, Merge and Renumber buttons to second page of survey screen")
        Add("1-22-1111-1", "Input", "Adjusted common site species to show more species on small screen
Following feedback, on-screen keyboard is now slightly smaller and includes a large space bar
Toolbar buttons show more clearly when selected")
        Add("1-22-1031-1", "Location", "Added distance to building target to work with existing distance to building allowing for input of distance in metres and building desciption, e.g. house")
        Add("1-22-1013-1", "Company Logo", "Added ability to display your corporate logo on the arbEvolve back screen - save your logo as logo.png in the applicaiton folder and it should display")
        Add("1-22-1011-1", "Renumbering", "Improved renumbering to allow for leaving a gap in the numbers at the start")
        Add("1-22-0923-1", "GPS Plotting", "Improved experience when plotting with GPS, button should be more responsive")
        Add("1-22-0428-1", "Survey saving bug", "Fixed bug where survey wouldn't save if the site name ended with a space")
        Add("1-22-0422-1", "Sub-category", "Fixed bug where sub-category not mandatory for Cat U trees if input not allowed")
        Add("1-22-0329-1", "Input", "Added setting ""Allow species to be added from within tree survey screen"" to allow adding a species from the tree survey screen
Added setting ""Enter trunk diameters in centimetres (cm) instead of millimetres (mm)"" to input DBH in centimetres")
        Add("1-22-0206-1", "Settings", "Added search box to find specific settings")
        Add("1-21-1110-1", "Exporting", "Added TreeSize as a field that can be output to Excel as an indication of tree size/area based on height and estimated average diameter")
        Add("1-21-1005-1", "Locations", "Added ability to change tree numbers on locations within ranges of trees and to convert a group to a range of trees")
        Add("1-21-0805-1", "Numbering", "Added button to renumber trees when there is a gap in numbering")
        Add("1-21-0618-1", "Plan", "Added ability to display common hatching
Added ability to hide both arbEvolve and plan hatching - hiding hatching is likely to improve performance on a tablet")
        Add("1-21-0607-1", "Plan", "Added planted and removed date field as part of tree status field
Added ability to show or hide removed trees on plan
Added ability to use a default plan for all new surveys - can be used on sites with reinspections")
        Add("1-21-0516-1", "THREATS", "Improved support for THREATS risk surveys including full tree inspection record")
        Add("1-21-0419-1", "Drawing Output", "Added option to hide tag numbers in CAD output")
        Add("1-21-0419-1", "Attributes", "Added attributes. You can create custom attributes in settings, assign one or more attributes to any tree and display these in the CAD drawing")
        Add("1-21-0311-1", "Input", "Added the ability to change the labels for input fields")
        Add("1-21-0309-1", "Tree numbers", "Updated the initial survey summary information to show the number of trees including ranges of trees")
        Add("1-21-0309-1", "Tree numbers", "Added the ability to record a tree as only part of a group where it will not count in the total and no fields will be manadatory for input. This will allow for adding things like RPA on notable trees within a group.")
        Add("1-21-0309-1", "Other Information", "Added new tree data and survey data which could be customised to record various background information.")
        Add("1-21-0309-1", "Location", "Added new GPS offset field to record approximate distance to the tree from the GPS co-ordinates")
        Add("1-21-0215-1", "Importing", "Added ability to import extra details for trees. Importing existing tree numbers will now add the details imported to a tree.")
        Add("1-21-0215-1", "Field Settings", "Added search box to make it easier to find relevant fields to change settings")
        Add("1-21-0127-1", "Reinspections", "Added red/amber colour coding on trees due a reinspection")
        Add("1-21-0126-1", "Sub-category", "Added validation to ensure sub-category was input")
        Add("1-20-1214-1", "Reference Data", "Improved checking for duplicated reference data")
        Add("1-20-1123-1", "Importing", "Improved ability to import data from an Excel survey to re-survey")
        Add("1-20-1013-1", "Tree Locations", "Added the ability to record a manual tree location, e.g. 10m from road as well as a plotted lat/lon position")
        Add("1-20-0917-1", "CAVAT Value", "The default CAVAT value has been amended to the current £16.26")
        Add("1-20-0915-1", "Move to first/last tree", "The move next and previous buttons on the toolbar can now be right-clicked (or click and hold on a tablet) to move to the first/last tree in the survey")
        Add("1-20-0915-1", "Comments", "We have added an all option on the comments so that you can search through all the different comment types if you need to")
        Add("1-20-0720-1", "Importing from Excel", "Improved importing of surveys from Excel")
        ' Here the lines are joined with vbCrLf instead, which gives the same multi-line notes
        ' without picking up source indentation.
        Add("1-20-0622-1", "Plot with points", "Added ability to plot with a single reference point. Tree position will be specified metres from reference point in direction of second click." & vbCrLf &
"Added ability to plot a specified number of metres from a straight line. Tree position will be specified metres from reference line perpendicular to second click." & vbCrLf &
"Reference information and method used to plot a tree will be recorded with the tree location." & vbCrLf &
"Added ability to save a reference point used for plotting trees so that it could be re-used for plotting other trees.")
        Add("1-20-0607-1", "Online Help", "Added online help with search functionality. Search from the main screen or toolbar")
        Add("1-20-0606-1", "Quick input", "Added button to toggle quick input off on main screen to allow for detailed input on specific trees")
        Add("1-20-0606-1", "Setup button", "Made the setup button available on the main tree input screen")
        Add("1-20-0605-1", "Drawing Update", "Updated to latest CAD drawing tools which offer better support for DWG files and improved performance")
        Add("1-20-0605-1", "Group Plotting as Trees", "Added setting Draw group as a cloud/polyline - unticking this allows each point of the group plot to be drawn as a separate tree")
        Add("1-20-0521-1", "Drawing Validation", "Fixed issue where arbEvolve wouldn't load drawing with elements sized to infinity")
        Add("1-20-0512-1", "Automatic update", "Bug fix for error when trying to update when offline")
        Add("1-20-0428-1", "Quick input", "Further enhancements to the automatic tab quick input functionality")
        Add("1-20-0427-1", "Automatic update", "arbEvolve will now check for any updates when started and offer the chance to update automatically if an update is available")
        Add("1-20-0228-1", "Faster drawing on large surveys", "The process for updating the drawing has been updated so that it is quicker - this will be more noticable on larger surveys")
        Add("1-20-0118-1", "Quick input", "A new ""Automatically tab to next control after dropdown box selection"" setting will allow you to automatically move to the next field during input")
        Add("1-20-0118-1", "Various Enhancements", "Moved Text To be offset from edge Of trunk, Not centre of tree
                            Added Species font height")
        ' This entry sits among newer ones. Add tests each version separately rather than stopping
        ' at the first older entry, so its position does not change whether it is kept.
        Add("1-19-0314-1", "Input Circumference", "Added ability to enter circumference instead of diameter")
        Add("1-19-0911-1", "Re-survey", "If you re-open an old survey arbEvolve will suggest that you re-survey rather than editing the survey. A re-survey allows you to keep the dated original survey measurements and comments and to re-inspect the trees recording new measurements and comments with the current date. You can see both historic and current survey results for each tree." & vbCrLf &
"This feature is controlled by two settings:" & vbCrLf &
"'Age of a survey (in days) to suggest re-inspection When opening a survey' and " & vbCrLf &
"Age of a survey (in days) to force re-inspection when opening a survey")
        Add("1-19-0911-1", "Various Enhancements", "Added option to enter decimal tree numbers to allow retrospectively inserting tree numbers
                            Added option to select text in textbox when entering control
                            Fixed sorting order on dropdowns And hiding deleted items
                            Added Tree renumbering option
                            Added re - Number button to survey")
    End Sub
    ''' <summary>
    ''' Filters and stores one entry, turning dashes into dots before both the comparison and the
    ''' stored Version, e.g. 1-24-0923-1 becomes 1.24.0923.1.
    ''' </summary>
    Private Shared Sub Add(version As String, title As String, notes As String)
        'This will not add updates older than previous version
        version = version.Replace("-", ".")
        ' Only entries strictly below LastHistory are skipped, so an entry equal to it is kept.
        ' With LastHistory set to 1.24.0923.1, the three 1.24.0923.1 entries and every 1.25 entry
        ' are added while 1.23.1018.1 is skipped. The fixed-width segments keep the dotted text in
        ' date order. When IncludeEverything is True, no entry is skipped.
        If version < My.Settings.LastHistory And Not IncludeEverything Then Exit Sub
        ' Adding to an ObservableCollection raises its collection-changed notification, so a bound
        ' list shows each entry as it arrives.
        VersionHistory.Add(New History With {.Version = version, .Title = title, .Notes = notes})
    End Sub
    ''' <summary>
    ''' Plain auto-properties with no change notification, set once by the object initialiser in
    ''' Add, with Version already in dotted form.
    ''' </summary>
    Public Property Version As String
    Public Property Title As String
    Public Property Notes As String

    ''' <summary>
    ''' Shared by every instance, so each History object used for display sees the same list. Add
    ''' fills it and the close command empties it.
    ''' </summary>
    Public Shared ReadOnly Property VersionHistory As New ObjectModel.ObservableCollection(Of History)

    Private _DontShowAgain As Boolean
    ''' <summary>
    ''' The setter raises the change notification first. If the value is turned off while the list
    ''' is empty, it then reloads the full history.
    ''' </summary>
    Public Property DontShowAgain As Boolean
        Get
            Return _DontShowAgain
        End Get
        Set(value As Boolean)
            _DontShowAgain = value
            OnPropertyChanged("DontShowAgain")
            ' Count = 0 means either the close command has already cleared the list or the version
            ' filter left nothing pending. In both cases the full list is loaded rather than left
            ' empty. And evaluates both sides here, which is harmless because neither side has
            ' side effects.
            If value = False And VersionHistory.Count = 0 Then
                ' Set before PopulateHistory so the version filter in Add is bypassed for every
                ' entry in the reload.
                IncludeEverything = True
                PopulateHistory()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Created once per instance by the property initialiser. The lambda reads this instance's
    ''' DontShowAgain when the command executes, not when it is created.
    ''' </summary>
    Public ReadOnly Property CloseHistoryCommand As New RelayCommand(Sub()
                                                                         If DontShowAgain Then
                                                                             ' The value of EH.AppVersion becomes the new
                                                                             ' LastHistory threshold, and Save persists it so the
                                                                             ' next start skips every entry below it. For
                                                                             ' example, a stored 1.25.1003.1 would keep only the
                                                                             ' 1.25.1003.1 and 1.25.1010.1 entries.
                                                                             My.Settings.LastHistory = EH.AppVersion
                                                                             My.Settings.Save()
                                                                         End If
                                                                         ' The list is cleared whether or not DontShowAgain
                                                                         ' is set, so the shared history empties for the rest
                                                                         ' of this session. An empty list is also the
                                                                         ' condition under which the DontShowAgain setter
                                                                         ' reloads everything.
                                                                         VersionHistory.Clear()
                                                                     End Sub)
End Class
