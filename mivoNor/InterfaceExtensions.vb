Imports System.Runtime.CompilerServices

''' <summary>
''' Extension methods shared across the library.
''' </summary>
Public Module InterfaceExtensions
    ''' <summary>Logs the exception through EH.Log, as ex.Log.</summary>
    <Extension()>
    Public Sub Log(ex As Exception)
        EH.Log(ex)
    End Sub
End Module
