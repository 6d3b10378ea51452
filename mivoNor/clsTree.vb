Imports mivoNor.ModelDefs
Imports mivoNor.DBClasses.DBC_Tree
Imports devDept.Geometry
Imports mivoNor.ModelReportDataDefs
Imports System.ComponentModel
Imports System.Reflection
Imports mivoNor.DBClasses
Imports mivoNor.DBClasses.DBC_TreeLocation
Imports what3words.dotnet.wrapper
Imports System.Resources
Imports System.Threading.Tasks
Imports System.Collections.ObjectModel
Imports Telerik.Windows.Controls

Partial Public Class Tree
   Inherits mivoNor.DBClasses.DBC_Tree
   Implements IDataErrorInfo
   Implements IDisposable

#Region "Row Level Validation - Background and Foreground checking"

#Region "--> (Enum) Background validation status - ValidationStatus"

   ''' <summary>
   ''' With no explicit values, members are numbered 0 to 3 in declaration order, so reordering them
   ''' changes their integer values.
   ''' </summary>
   Private Enum ValidationStatus As Integer
      Pending
      Processing
      Dirty
      Complete
   End Enum

#End Region

#Region "--> (Delegate/Event) Tree property set - TreeInputsSet"

   'Tree property set delegate
   Private Delegate Sub TreeInputsSetEventHandler(sender As Object, e As System.EventArgs)

#End Region

#End Region

#Region "Replot Tree event"
   Public Delegate Sub RePlotEventHandler(sender As Object, e As RePlotEventArgs)
#End Region

#Region "Events: Tree Dead"
   ''' <summary>
   ''' Delegate for the event raised when the tree dies or gets harvested
   ''' </summary>
   ''' <param name="sender"></param>
   ''' <param name="e"></param>
   ''' <remarks></remarks>
   Public Delegate Sub TreeDeadEventHandler(sender As Object, e As System.EventArgs)
#End Region

#Region "Hazard rating change"
   Public Delegate Sub HazardRatingChangedEventHandler(sender As Object, e As System.EventArgs)
#End Region

End Class


Public Class RePlotEventArgs
   ''' <summary>
   ''' Actions to be taken on plotting
   ''' </summary>
   ''' <remarks></remarks>
   Public Enum PlotArgs
      RePlot   'Delete selected trees - Redraw all trees
      RePlotOnly  'Delete selected trees - Replot but do not redraw
      IsSelected  'Set visibility to back
      PlotSelected 'Delete selected trees - Replot, redraw and mark as selected
      ZoomToTree
   End Enum


   ''' <summary>
   ''' An unset Plot reads as RePlot, the first enum member (value 0).
   ''' </summary>
   Public Property Plot As PlotArgs

End Class

#Region "Collection: DBC_Tree.Collection overrides"

Partial Public Class Tree
   Inherits mivoNor.DBClasses.DBC_Tree

   Partial Public Class Collection
      Inherits DBC_Tree.Collection

#Region "-----> (Nested class) - TableColumnCollection - used for gridding fields"

      ''' <summary>
      ''' Collection of table columns
      ''' </summary>
      ''' <remarks></remarks>
      Private Class TableColumnCollection
         Inherits List(Of TableColumn)

         Public Overloads Sub Add(fieldKey As FieldKeys, type As String, header As String, propertyInfo As PropertyInfo)
            MyBase.Add(New TableColumn(fieldKey, type, header, propertyInfo))
         End Sub

      End Class

#End Region

   End Class

End Class
#End Region

#Region "-->(Function:Async) Initialise What3Words"
Partial Public Class Tree
   Inherits mivoNor.DBClasses.DBC_Tree

   ''' <summary>
   ''' Load the w3w Id from the website of make sure it is up to date
   ''' </summary>
   ''' <remarks></remarks>
   Public Async Function InitialiseWhat3WordsAsync() As Task
      ' Any failure, including a failed conversion or web request, is logged and swallowed, so
      ' awaiting callers never see an exception and the lookup can simply be retried.
      Try
         If MissingWhat3Words Then

            'Check that we have a valid location we can get w3w from
            Dim location As TreeLocation = PrimaryWGS84Location
            ' The WGS84 location is preferred because it needs no conversion; the primary location
            ' is the fallback.
            If location Is Nothing Then location = PrimaryLocation
            'If we are still nothing then discard
            If location Is Nothing Then Exit Function

            'otherwise we can continue

            'Convert the location to Lat Lon, if necessary WGS84 and OS GB36 can be considered the same. There is a 90m difference between them but this is not significant for this purpose
            Dim osLatLon As LatLon
            Dim w3wCoordinates As what3words.dotnet.wrapper.models.Coordinates
            ' Without WGS84 values, LocationX and LocationY are treated as British grid easting
            ' and northing and converted to latitude and longitude first.
            If Not location.IsWGS84Set Then
               osLatLon = LatLonConversions.ConvertOSToLatLon(location.LocationX.Value, location.LocationY.Value)
               w3wCoordinates = New what3words.dotnet.wrapper.models.Coordinates(osLatLon.Latitude, osLatLon.Longitude)
            Else
               w3wCoordinates = New what3words.dotnet.wrapper.models.Coordinates(location.LatitudeWGS84.Value, location.LongitudeWGS84.Value)
            End If


            ' The client is created only on the first lookup and reused by later calls on this
            ' tree.
            If W3W Is Nothing Then W3W = New What3WordsV3("YOUR_W3W_API_KEY")
            ' The response is kept in a field, so it stays available after this call returns.
            Me.w3wResponse = Await W3W.ConvertTo3WA(w3wCoordinates).RequestAsync()

            ' An unsuccessful response leaves What3Words unchanged rather than clearing it.
            If w3wResponse.IsSuccessful Then What3Words = w3wResponse.Data.Words

         End If

      Catch ex As Exception
         'Failure is not significant as the W3W can be loaded later - e.g. each time the tree is shown 
         EH.Log(ex, EH.eErrorLogging.LogAccord)
      End Try
   End Function
End Class
#End Region
