''' <summary>
''' A setting item that also carries a command and label for an action button.
''' </summary>
Public Class GPSSettingItem
  Inherits SettingItem


  Public Sub New(settings As aESettings, propertyName As String, description As String, buttonCommand As RelayCommand, buttonText As String)
    MyBase.New(settings, propertyName, description)
    ' Assigning the auto-property backing fields lets these read-only properties be set once,
    ' here.
    _ButtonCommand = buttonCommand
    _ButtonText = buttonText
  End Sub

  Public ReadOnly Property ButtonCommand As RelayCommand


  Public ReadOnly Property ButtonText As String
End Class
