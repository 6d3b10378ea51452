' Declares an IUnknown-based COM interface, matched by its GUID, with one focus-tracking method.
Imports System.Runtime.InteropServices

<InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
<Guid("41C81592-514C-48BD-A22E-E6AF638521A6")>
Public Interface IInputPanelConfiguration
  Function EnableFocusTracking() As Integer
End Interface
