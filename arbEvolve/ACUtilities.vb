Imports System.Windows

''' <summary>
''' Restores and keeps a window's size, position and state in settings.
''' </summary>
Public Class ACUtilities

    ''' <summary>
    ''' A saved size of 0,0 means nothing was saved yet, so the window keeps its own size and place.
    ''' </summary>
    Public Shared Sub LoadForm(window As Window, size As Size, location As Point, state As WindowState)
        If size.Width > 0 AndAlso size.Height > 0 Then
            window.WindowStartupLocation = WindowStartupLocation.Manual
            window.Width = size.Width
            window.Height = size.Height
            window.Left = location.X
            window.Top = location.Y
        End If
        window.WindowState = state
    End Sub

    ''' <summary>
    ''' The normal (restored) bounds are saved, so a maximised window comes back to them. A
    ''' minimised window is saved as normal.
    ''' </summary>
    Public Shared Sub SaveForm(window As Window, ByRef size As Size, ByRef location As Point, ByRef state As WindowState)
        Dim r = window.RestoreBounds
        If Not r.IsEmpty Then
            size = r.Size
            location = r.Location
        End If
        state = If(window.WindowState = WindowState.Minimized, WindowState.Normal, window.WindowState)
    End Sub

End Class
