' Declares delegate signatures for the saving event, for loading an IQStaticItem type from an
' XmlNode, and for saving one back with its collection.
Imports System.Collections.ObjectModel
Imports System.Device.Location
Imports System.Windows.Controls
Imports System.Xml

Partial Public Class XmlDataFile

    Public Delegate Sub SavingEventHandler(sender As Object, e As EventArgs)
    Private Delegate Function dfLoadStatic(Of T As {New, IQStaticItem})(ByVal ref As arbDBStatic, ByVal node As XmlNode) As T
    Private Delegate Sub dsSaveStatic(Of T As {New, IQStaticItem})(ByVal node As XmlNode, ByVal itm As T, ByVal col As IQStaticItem.Collection(Of T))

End Class
