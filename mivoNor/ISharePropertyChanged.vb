''' <summary>
''' Lets callers raise a change notification on an implementer by passing the property name.
''' </summary>
Public Interface ISharePropertyChanged
  Sub OnPropertyChanged(propertyName As String)
End Interface
