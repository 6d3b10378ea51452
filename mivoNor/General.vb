' Reads app settings with a fallback and turns database field values into dates, strings and
' numbers, mapping DBNull to a default.
Imports System.Configuration

Public Module General

  Public Function DynamicProperty(ByVal Key As String) As String
    Return DynamicProperty(Key, "")
  End Function

  ''' <summary>
  ''' A missing key gives Nothing from AppSettings and so the default; a key that is present with
  ''' empty text returns that empty text.
  ''' </summary>
  Public Function DynamicProperty(ByVal Key As String, ByVal DefaultValue As String) As String

    Dim _setting As String = ConfigurationManager.AppSettings(Key)
    If _setting IsNot Nothing Then
      Return _setting
    Else
      Return DefaultValue
    End If

  End Function

  Public Function NzDate(ByVal data As Object) As Date?
    If IsDBNull(data) Then Return Nothing
    Return CDate(data)
  End Function

  Public Function NzString(ByVal data As Object) As String
    If IsDBNull(data) Then Return ""
    Return data.ToString
  End Function

  Public Function NzInteger(ByVal data As Object) As Integer
    If IsDBNull(data) Then Return 0
    If data.ToString = "" Then Return 0
    ' Every "m" or "M" is removed before conversion, so "12M" gives 12.
    Return CInt(data.ToString.ToLower.Replace("m", ""))
  End Function

  Public Function NzDouble(ByVal data As Object) As Double
    If IsDBNull(data) Then Return 0.0#
    If data.ToString = "" Then Return 0.0#
    If data.ToString = "-" Then Return 0.0#

    Return CDbl(data.ToString.ToLower.Replace("m", ""))
  End Function

End Module
