' Works out which survey folder, templates folder, static database XML file and logo file to use
' on a development machine for the current organisation or licence. ClientFolders returns Nothing
' unless the "DevelopmentFolders" dynamic property is "1" and EH.IsAccordPC is true. It then looks
' up the organisation key, then the licence key, and otherwise falls back to a default test
' folder. The constructors build every path by plain string concatenation, so a client folder
' passed in must end with a backslash. A file missing from the folder root is looked for in its
' Application subfolder.
Imports System.IO

Public Class TestingClientFolders
    ''' <summary>
    ''' Survey and templates folders are both the client folder itself. For a client folder "X\",
    ''' ArbStaticFile starts as "X\arbDBStatic.xml" and switches to "X\Application\arbDBStatic.xml"
    ''' only if the first is missing and the second exists. If neither exists, the root path is
    ''' kept.
    ''' </summary>
    Public Sub New(clientFolder As String)
        Me.SurveyFolder = clientFolder
        Me.TemplatesFolder = clientFolder
        Me.ArbStaticFile = clientFolder & "arbDBStatic.xml"
        If File.Exists(Me.ArbStaticFile) = False Then
            If File.Exists(clientFolder & "Application\arbDBStatic.xml") Then
                Me.ArbStaticFile = clientFolder & "Application\arbDBStatic.xml"
            End If
        End If
        ' The logo follows the same root-then-Application lookup as the static file.
        Me.LogoFile = clientFolder & "Logo.png"
        If File.Exists(Me.LogoFile) = False Then
            If File.Exists(clientFolder & "Application\Logo.png") Then
                Me.LogoFile = clientFolder & "Application\Logo.png"
            End If
        End If
    End Sub

    ''' <summary>
    ''' The templates argument is a subfolder name that gets a trailing backslash, so ("C:\A\",
    ''' "Templates") gives TemplatesFolder "C:\A\Templates\". LogoFile is not assigned here and
    ''' keeps its default of Nothing.
    ''' </summary>
    Public Sub New(clientFolder As String, templates As String)
        Me.SurveyFolder = clientFolder
        Me.TemplatesFolder = clientFolder & templates & "\"
        Me.ArbStaticFile = clientFolder & "arbDBStatic.xml"
        If File.Exists(Me.ArbStaticFile) = False Then
            If File.Exists(clientFolder & "Application\arbDBStatic.xml") Then
                Me.ArbStaticFile = clientFolder & "Application\arbDBStatic.xml"
            End If
        End If
    End Sub

    ''' <summary>
    ''' These properties are writable, so the With initialisers in ClientFolders can replace a path
    ''' after the constructor's file checks have run.
    ''' </summary>
    Public Property ArbStaticFile As String
    Public Property SurveyFolder As String
    Public Property TemplatesFolder As String
    Public Property LogoFile As String

    ''' <summary>
    ''' Returns Nothing when either gate fails, meaning no development mapping applies; otherwise it
    ''' always returns an instance, because the final fallback covers every unmatched key.
    ''' </summary>
    Public Shared Function ClientFolders() As TestingClientFolders
        If General.DynamicProperty("DevelopmentFolders", "") <> "1" Then Return Nothing
        If EH.IsAccordPC = False Then Return Nothing

        ' The organisation key is checked first and each match returns at once. A key mapped here
        ' therefore wins over any licence key mapping, even when the licence key also appears in
        ' the second list.
        Select Case XmlDataFile.OrganisationKey
            Case "ArunDC" : Return New TestingClientFolders("P:\Vendor\arbEvolve - Documents\Clients\Client01\", "Templates")
            Case "Babcock" : Return New TestingClientFolders("P:\Dropbox\Code\arbEvolve\Clients\Client02\")

            ' With initialisers run after the constructor, so this fixed static file path replaces
            ' whatever the existence checks chose, whether or not either file exists.
            Case "BordeHill" : Return New TestingClientFolders("P:\Dropbox\Code\VendorDev\ClientD\Site01\") With {.ArbStaticFile = "P:\Dropbox\Code\VendorDev\ClientD\Site01\Application\arbDBStatic.xml"}
            ' Only the templates folder is redirected; survey, static file and logo paths still
            ' come from the constructor's lookup.
            Case "DAA" : Return New TestingClientFolders("P:\Dropbox\Code\VendorDev\ClientD\arbEvolveTest\") With {.TemplatesFolder = "P:\Dropbox\Code\VendorDev\ClientD\Templates\"}
            Case "EastSussex" : Return New TestingClientFolders("P:\Dropbox\Code\VendorDev\ClientD\arbEvolve_CountyA\")
            Case "Reigate" : Return New TestingClientFolders("P:\Dropbox\Code\arbEvolve\Linx8A\Application\")
            Case "RHS" : Return New TestingClientFolders("P:\Vendor\arbEvolve - Documents\Clients\Society\")

            Case "RHSBridgewater" : Return New TestingClientFolders("P:\Dropbox\Society\GardenA\")
            ' The constructor receives the Application subfolder, so templates, static file and
            ' logo are resolved from there, while SurveyFolder is then reset to the parent folder.
            Case "RHSHarlowCarr" : Return New TestingClientFolders("P:\Dropbox\Society\GardenB\Application\") With {.SurveyFolder = "P:\Dropbox\Society\GardenB\"}
            Case "RHSHydeHall" : Return New TestingClientFolders("P:\Dropbox\Society\GardenC\")
            Case "RHSWisley" : Return New TestingClientFolders("P:\Dropbox\Society\GardenD\")
            Case "RHSRosemoor" : Return New TestingClientFolders("P:\Dropbox\Society\GardenE\")
            Case "Elmbridge" : Return New TestingClientFolders("P:\Dropbox\Code\arbEvolve\Linx8B\Application\")
            Case "TandridgeDC" : Return New TestingClientFolders("P:\Vendor\arbEvolve - Documents\Clients\Client03\")
            Case "Testing" : Return New TestingClientFolders("P:\Dropbox\Code\arbEvolve\Surveys\Surveys\20160511_Sample Road\") With {.ArbStaticFile = "P:\Dropbox\Code\arbEvolve\arbEvolve\ArbMobile\arbDBStatic.xml"}
            Case "CanaryWharf" : Return New TestingClientFolders("P:\Vendor\arbEvolve - Documents\Clients\Client04\")
        End Select

        ' This licence key lookup is reached only when no organisation key case matched.
        Select Case arbDBStatic.Settings.LicenseKey
            Case "ACSTrees" : Return New TestingClientFolders("P:\Vendor\arbEvolve - Documents\Clients\Client05\")
            Case "Arboreal" : Return New TestingClientFolders("P:\Vendor\arbEvolve - Documents\Clients\Client06\")
            Case "ArbTech" : Return New TestingClientFolders("P:\Vendor\arbEvolve - Documents\Clients\Client07\")
            Case "AspenTC" : Return New TestingClientFolders("P:\Vendor\arbEvolve - Documents\Clients\Client08\")
            Case "Aspect" : Return New TestingClientFolders("P:\Vendor\arbEvolve - Documents\Clients\Client09\")
            Case "Babcock" : Return New TestingClientFolders("P:\Vendor\arbEvolve - Documents\Clients\Client02\")
            Case "Barrell" : Return New TestingClientFolders("P:\Vendor\arbEvolve - Documents\Clients\Client10\")
            Case "CanaryWharf" : Return New TestingClientFolders("P:\Vendor\arbEvolve - Documents\Clients\Client04\")
            Case "Certhia" : Return New TestingClientFolders("P:\Vendor\arbEvolve - Documents\Clients\Client11\")
            Case "Challice" : Return New TestingClientFolders("P:\Vendor\arbEvolve - Documents\Clients\Client12\")
            Case "County Trees" : Return New TestingClientFolders("P:\Vendor\arbEvolve - Documents\Clients\Client13\")
            Case "Alex Example" : Return New TestingClientFolders("P:\Vendor\arbEvolve - Documents\Clients\Client14\")
            Case "Fulford-Dobson" : Return New TestingClientFolders("P:\Vendor\arbEvolve - Documents\Clients\Client15\")
            Case "GRSTrees" : Return New TestingClientFolders("P:\Vendor\arbEvolve - Documents\Clients\Client16\")
            ' Cases that pass "Templates" get a Templates subfolder as TemplatesFolder; the others
            ' use the client folder itself.
            Case "Greenwood" : Return New TestingClientFolders("P:\Vendor\arbEvolve - Documents\Clients\Client17\", "Templates")
            Case "Haydens" : Return New TestingClientFolders("P:\Vendor\arbEvolve - Documents\Clients\Client18\")
            Case "HDA Enviro" : Return New TestingClientFolders("P:\Vendor\arbEvolve - Documents\Clients\Client19\")
            Case "IndependentTS" : Return New TestingClientFolders("C:\Users\devuser\Downloads\arbEvolve.Client20\")
            Case "Ben Example" : Return New TestingClientFolders("P:\Vendor\arbEvolve - Documents\Clients\Client21\", "Templates")
            Case "LSDP" : Return New TestingClientFolders("P:\Vendor\arbEvolve - Documents\Clients\Client22\")
            Case "Chris Example" : Return New TestingClientFolders("P:\Vendor\arbEvolve - Documents\Clients\Client23\")
            Case "Maydencroft" : Return New TestingClientFolders("P:\Vendor\arbEvolve - Documents\Clients\Client24\")
            Case "Quaife" : Return New TestingClientFolders("P:\Vendor\arbEvolve - Documents\Clients\Client25\")
            Case "Dan Example" : Return New TestingClientFolders("P:\Vendor\arbEvolve - Documents\Clients\Client26\")
            Case "RMTreeConsultancy" : Return New TestingClientFolders("P:\Vendor\arbEvolve - Documents\Clients\Client27\")
            Case "SJA" : Return New TestingClientFolders("P:\Vendor\arbEvolve - Documents\Clients\Client28\", "Templates")
            Case "Savills" : Return New TestingClientFolders("P:\Vendor\arbEvolve - Documents\Clients\Client29\")
            Case "Eve Example" : Return New TestingClientFolders("P:\Vendor\arbEvolve - Documents\Clients\Client30\")
            Case "Tree Craft" : Return New TestingClientFolders("P:\Vendor\arbEvolve - Documents\Clients\Client31\")
            Case "Finn Example" : Return New TestingClientFolders("P:\Vendor\arbEvolve - Documents\Clients\Client32\", "Templates")
            Case "Waterman" : Return New TestingClientFolders("P:\Vendor\arbEvolve - Documents\Clients\Client33\")
            Case "Gus Example" : Return New TestingClientFolders("P:\Vendor\arbEvolve - Documents\Clients\Client34\")
            Case "Underhill" : Return New TestingClientFolders("P:\Vendor\arbEvolve - Documents\Clients\Client35\")
        End Select

        ' This is the fallback when neither key matches: a default test survey folder, with a
        ' fixed static file that overrides the constructor's lookup.
        Return New TestingClientFolders("P:\Dropbox\Code\arbEvolve\Surveys\Surveys\Tester\Test\") With {.ArbStaticFile = "P:\Dropbox\Code\arbEvolve\arbEvolve\ArbMobile\arbDBStatic.xml"}

    End Function

End Class
