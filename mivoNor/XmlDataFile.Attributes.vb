' Reads and writes values kept as XML attributes on survey nodes, converting them to and from
' doubles, GUIDs, dates, time spans, compass bearings, check states and reference-data items.
' Every typed SetAttribute overload reduces its value to a string and passes it to the string
' overload, which removes attributes whose value is empty and stamps the node with
' XML_TREE_TIMESTAMP whenever it changes a value. Reference items go out as their ID when it is
' non-zero and otherwise as their Key, and GetValue resolves that text back against a survey
' collection and a main collection. The file also finds local Dropbox and OneDrive folders.
Option Explicit On

Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports Newtonsoft.Json.Linq

Partial Public Class XmlDataFile

  Public Shared Function GetAttributeDoubleNullable(node As XmlNode, attribute As String) As Double?

    ' A missing attribute and a non-numeric value both give Nothing; CDbl converts using the
    ' current culture, the same rules IsNumeric checks.
    Dim aString As String = GetAttribute(node, attribute)
    If aString = "" Then
      Return Nothing
    ElseIf Not IsNumeric(aString) Then
      Return Nothing
    Else
      Dim returnValue As Double = CDbl(aString)
      Return returnValue
    End If

  End Function

  ''' <summary>
  ''' A missing node, attribute collection or attribute gives Guid.Empty; Guid.Parse throws on text
  ''' that is present but not a GUID.
  ''' </summary>
  Public Shared Function GetAttributeGuid(node As XmlNode, attribute As String) As Guid

    If node Is Nothing Then Return System.Guid.Empty
    If node.Attributes Is Nothing Then Return System.Guid.Empty
    Dim xa As XmlAttribute = node.Attributes(attribute)
    If xa Is Nothing Then Return System.Guid.Empty
    Dim aValue As String = xa.Value
    ' Reading an empty attribute also removes it from the node, so this getter can change the
    ' document.
    If String.IsNullOrEmpty(aValue) Then
      node.Attributes.Remove(xa)
      Return System.Guid.Empty
    End If

    Return System.Guid.Parse(aValue)

  End Function


  Public Shared Function GetAttributeTS(node As XmlNode) As Byte()

    ' Builds the attribute name that the byte-array SetAttribute overload also writes to.
    Dim attribute As String = "TS" & "x"

    If node Is Nothing Then Return Nothing
    If node.Attributes Is Nothing Then Return Nothing
    Dim xa As XmlAttribute = node.Attributes(attribute)
    If xa Is Nothing Then Return Nothing
    Dim aValue As String = xa.Value
    If String.IsNullOrEmpty(aValue) Then
      node.Attributes.Remove(xa)
      Return Nothing
    End If

    Return ByteToFromText(aValue)

  End Function

  ''' <summary>
  ''' Wraps the attribute text in a new element named after the attribute; the element belongs to
  ''' the node's document but is not attached to it.
  ''' </summary>
  Public Shared Function GetAttributeNode(node As XmlNode, attribute As String) As XmlNode

    If node Is Nothing Then Return Nothing
    If node.Attributes Is Nothing Then Return Nothing
    Dim xa As XmlAttribute = node.Attributes(attribute)
    If xa Is Nothing Then Return Nothing
    Dim aText As String = xa.Value
    If String.IsNullOrEmpty(aText) Then
      node.Attributes.Remove(xa)
      Return Nothing
    End If
    ' rebuild from the string
    Dim nd As XmlElement = node.OwnerDocument.CreateElement(attribute)
    nd.InnerText = aText
    Return nd
  End Function

  ''' <summary>
  ''' Returning Nothing from a Date function gives Date.MinValue, the same value the Date
  ''' SetAttribute overload treats as empty.
  ''' </summary>
  Public Shared Function GetAttributeDate(node As XmlNode, Attribute As String) As Date

    If node Is Nothing Then Return Nothing
    Dim xa As XmlAttribute = node.Attributes(Attribute)
    If xa IsNot Nothing Then
      ' The string comparison is true for any non-empty value; CDate then parses it with the
      ' current culture, matching the dd-MMM-yyyy text written below.
      If xa.Value > "" Then
        Return CDate(xa.Value)
      End If
    End If
    Return Nothing

  End Function

  Public Shared Function GetAttributeDateNullable(node As XmlNode, Attribute As String) As Date?

    If node Is Nothing Then Return Nothing

    Dim xa As XmlAttribute = node.Attributes(Attribute)
    If xa IsNot Nothing Then
      If xa.Value > "" Then
        Dim returnValue As Date = CDate(xa.Value)
        Return returnValue
      End If
    End If
    Return Nothing

  End Function

  Public Shared Function GetAttributeTimeSpan(node As XmlNode, Attribute As String) As TimeSpan

    If node Is Nothing Then Return Nothing
    Dim xa As XmlAttribute = node.Attributes(Attribute)
    If xa IsNot Nothing Then
      ' A missing attribute gives TimeSpan.Zero; a present value must be text TimeSpan.Parse
      ' accepts, such as 01:30:00.
      Return TimeSpan.Parse(xa.Value)
    Else
      Return Nothing
    End If

  End Function

  Public Class MissingStaticException
    Inherits ApplicationException
    Public Sub New(message As String)
      MyBase.New(message)
    End Sub
  End Class

#Region "getting and saving values"

  ''' <summary>
  ''' Resolves an attribute holding an ID or Key into an item of type T. A missing node always gives
  ''' a new T, even when isNullable is set. A missing attribute gives Nothing only when isNullable
  ''' is set.
  ''' </summary>
  Public Shared Function GetAttribute(Of T As {New, IQStaticItem})(node As XmlNode, attribute As String, col As IQStaticItem.Collection(Of T), colLive As IQStaticItem.Collection(Of T), errors As List(Of String), Optional isNullable As Boolean = False) As T

    If node Is Nothing Then Return New T

    If col Is Nothing Then Throw New ArgumentNullException("col")

    If node.Attributes Is Nothing Then
      If isNullable Then
        Return Nothing
      Else
        Return New T
      End If
    End If
    Dim xa As XmlAttribute = node.Attributes(attribute)

    If xa IsNot Nothing Then
      Return GetValue(xa.Value, col, colLive, errors, isNullable)
    Else
      If isNullable Then
        Return Nothing
      Else
        Return New T
      End If
    End If
  End Function

  ''' <summary>
  ''' Looks the id up in surveyRefData, and when found there and the two collections differ, maps it
  ''' to a matching item in mainRefData, creating one if none matches. Every unresolved reference is
  ''' written to errors once, since duplicates are skipped.
  ''' </summary>
  Private Shared Function GetValue(Of T As {New, IQStaticItem})(id As String,
                                                        surveyRefData As IQStaticItem.Collection(Of T),
                                                        mainRefData As IQStaticItem.Collection(Of T),
                                                        errors As List(Of String),
                                                        Optional isNullable As Boolean = False) As T

    Dim fromSurvey As T = Nothing
    ' Numeric text is matched by ID and other text by Key, mirroring the IQStaticItem SetAttribute
    ' overload, which writes the ID when non-zero and the Key otherwise.
    If IsNumeric(id) Then
      fromSurvey = surveyRefData.ItemByID(CInt(id))
      If fromSurvey Is Nothing Then
        ' An id of 0 or less is treated as no reference and records no error.
        If CInt(id) > 0 Then
          Dim staticError As String = TypeName(New T) & " from attribute " & CStr(id)
          If errors IsNot Nothing Then
            If Not errors.Contains(staticError) Then errors.Add(staticError)
          End If
        End If
      End If
    Else
      fromSurvey = surveyRefData.ItemByKey(id)
      If fromSurvey Is Nothing Then
        If id > "" Then
          Dim staticError As String = TypeName(New T) & " from attribute " & CStr(id)
          If errors IsNot Nothing Then
            If Not errors.Contains(staticError) Then errors.Add(staticError)
          End If
        End If
      End If
    End If

    ' When both collections are the same object the survey item is returned as found.
    If fromSurvey IsNot Nothing AndAlso surveyRefData IsNot mainRefData Then
      ' do a check here to see if it snould be a different item. For example for species
      ' if the english name matches
      ' but if not then fall through to the rest of the code.
      For Each item In mainRefData
        ' Matching ignores case, spaces, hyphens, underscores and slashes, so "Silver Birch" and
        ' "silver-birch" both become "silverbirch" and match.
        If RawText(item.ToString) = RawText(fromSurvey.ToString) Then Return item
        If TypeOf item Is Species AndAlso RawText(CType(CObj(item), Species).SpeciesEnglish) = RawText(CType(CObj(fromSurvey), Species).SpeciesEnglish) Then Return item
      Next
      ' Reaching here means no main item matched, so the copy created below is also reported in
      ' errors.
      Dim staticError As String = TypeName(New T) & " from attribute " & CStr(id) & " (" & fromSurvey.ToString & ")"
      If errors IsNot Nothing Then
        If Not errors.Contains(staticError) Then errors.Add(staticError)
      End If
      Dim newItem As New T
      ' need to map the default value from the survey table to the default in the main table.
      Dim propertyInfos() As PropertyInfo = newItem.GetType().GetProperties()
      For Each pi In propertyInfos
        ' Identity, audit, state and command properties are skipped so the new item gets its own
        ' values for them rather than the survey item's.
        If Not pi.CanWrite Then
        ElseIf pi.Name = "ID" Then
        ElseIf pi.Name = "Key" Then
        ElseIf pi.Name = "xmlNode" Then
        ElseIf pi.Name = "IsDeleted" Then
        ElseIf pi.Name = "Description" Then
        ElseIf pi.Name = XML_TREE_TIMESTAMP Then
        ElseIf pi.Name = "CreatedDate" Then
        ElseIf pi.Name = "ModifiedDate" Then
        ElseIf pi.Name = "CreatedByUserID" Then
        ElseIf pi.Name = "ModifiedByUserID" Then
        ElseIf pi.Name = "IsDefault" Then
        ElseIf pi.Name = "ReferenceCollection" Then
        ElseIf pi.Name = "IsNew" Then
        ElseIf pi.Name = "IsEditMode" Then
        ElseIf pi.Name = "SetEditMode" Then
        ElseIf pi.Name = "IsCurrentItem" Then
        ElseIf pi.Name = "DeleteCommand" Then
        ElseIf pi.Name = "SetEditModeCommand" Then
        Else
          Dim v As Object = pi.GetValue(fromSurvey)
          ' Values whose text equals the survey item's Key are not copied, so that key text does
          ' not carry into the new item.
          If v IsNot Nothing AndAlso v.ToString <> fromSurvey.Key Then
            pi.SetValue(newItem, v)
          End If
        End If
      Next
      SaveStaticKey(newItem, mainRefData)
      ' The new item is added to mainRefData, so later lookups of the same survey item match it by
      ' text in the loop above instead of creating another.
      mainRefData.Add(newItem)
      fromSurvey = newItem
    End If

    If fromSurvey Is Nothing And Not isNullable Then fromSurvey = New T
    Return fromSurvey

  End Function

  Private Shared Function RawText(data As String) As String

    If String.IsNullOrEmpty(data) Then Return ""
    ' Strips the characters that differ between otherwise equal names, e.g. "Oak_Tree/A" becomes
    ' "oaktreea".
    Return data.Replace(" ", "").Replace("-", "").Replace("_", "").Replace("\", "").Replace("/", "").ToLower

  End Function

#End Region

  ''' <summary>
  ''' Parses text in the form written by the TreeCompass SetAttribute overload, e.g. "=5/N=3/E=2"
  ''' gives O=5, N=3 and E=2; a missing node or attribute gives an empty TreeCompass.
  ''' </summary>
  Shared Function GetAttributeCompass(tree As TreeSurvey, node As XmlNode, attribute As String, propertyName As String) As TreeCompass

    If node Is Nothing Then Return New TreeCompass(tree, propertyName)
    If node.Attributes Is Nothing Then Return New TreeCompass(tree, propertyName)
    Dim xa As XmlAttribute = node.Attributes(attribute)
    If xa Is Nothing Then Return New TreeCompass(tree, propertyName)

    Dim bearings As New TreeCompass(tree, propertyName)
    Dim aText() As String = xa.Value.Split("/"c)
    For Each ln In aText
      ' Each "/"-separated segment must contain "=", or Substring gets a length of -1 and throws.
      Dim key As String = ln.Substring(0, ln.IndexOf("="))
      Dim value As String = ln.Substring(ln.IndexOf("=") + 1)
      ' A named direction with no value, such as "N=", counts as 0, but an empty unnamed segment,
      ' as in "=/N=3", leaves O untouched.
      If CStr(value) = "" And CStr(key) > "" Then value = "0"
      If CStr(value) > "" Then

        Select Case key
          Case ""
            bearings.O = CDbl(value)
          Case "N"
            bearings.N = CDbl(value)
          Case "NE"
            bearings.NE = CDbl(value)
          Case "E"
            bearings.E = CDbl(value)
          Case "SE"
            bearings.SE = CDbl(value)
          Case "S"
            bearings.S = CDbl(value)
          Case "SW"
            bearings.SW = CDbl(value)
          Case "W"
            bearings.W = CDbl(value)
          Case "NW"
            bearings.NW = CDbl(value)
        End Select
      End If
    Next
    ' A 0 for O with two or more points becomes -1, which the writer below omits because it writes
    ' only values of 0 or more.
    If bearings.O = 0 And bearings.NumberOfPoints >= 2 Then bearings.O = -1
    Return bearings
  End Function

#Region "set attributes"

  Public Shared Sub SetAttribute(nd As XmlNode, Name As String, value As IQStaticItem)

    If value Is Nothing Then
      SetAttribute(nd, Name, "")
    ElseIf value.ID Then
      SetAttribute(nd, Name, value.ID.ToString)
    Else
      SetAttribute(nd, Name, value.Key)
    End If

  End Sub

  ''' <summary>
  ''' The node must be an XmlElement or the cast throws. An empty value removes the attribute
  ''' instead of storing "". The timestamp is written only when an attribute is added, changed or
  ''' removed.
  ''' </summary>
  Public Shared Sub SetAttribute(nd As XmlNode, Name As String, Value As String)

    Dim a As XmlAttribute = Nothing
    If CType(nd, XmlElement).HasAttribute(Name) Then
      a = nd.Attributes(Name)
    End If

    ' These defaults are stored as no attribute, so IsDeleted of False and SortOrder of 0 leave
    ' nothing on the node.
    If Name = "IsDeleted" And Value = "False" Then
      Value = ""
    ElseIf Name = "SortOrder" And Value = "0" Then
      Value = ""
    End If

    If Not String.IsNullOrEmpty(Value) Then
      ' Trim runs only when the value ends in a space, and it then also drops leading spaces.
      If Value.EndsWith(" ") Then Value = Value.Trim
    End If
    ' When the stored value already matches, the method exits before the timestamp code, so
    ' unchanged writes leave the timestamp alone.
    If GetAttribute(nd, Name) = Value Then
      ' is the same - see if we need to remove an attribute
      If Value = "" AndAlso a IsNot Nothing Then
        nd.Attributes.Remove(a)
      End If
      Exit Sub
    Else
      ' not the same. check if we need to remove
      If Value = "" AndAlso a Is Nothing Then
        Exit Sub
      ElseIf Value = "" AndAlso a IsNot Nothing Then
        nd.Attributes.Remove(a)
      Else

        If a Is Nothing Then

          'add an attribute, value and save  
          a = nd.OwnerDocument.CreateAttribute(Name)
          nd.Attributes.SetNamedItem(a)

        End If
        a.Value = Value
      End If
    End If

    'Set the time stamp
    a = nd.Attributes(XML_TREE_TIMESTAMP)
    If a Is Nothing Then
      a = nd.OwnerDocument.CreateAttribute(XML_TREE_TIMESTAMP)
      nd.Attributes.SetNamedItem(a)
    End If
    ' Writes day, month, two-digit year, hour, minute and second as twelve digits with no
    ' separators.
    a.Value = Now.ToString("ddMMyyHHmmss")

  End Sub

  Public Shared Sub SetAttribute(nd As XmlNode, Name As String, Value As Boolean)

    ' False is stored as no attribute, so it reads back the same as missing.
    If Value = True Then
      SetAttribute(nd, Name, "1")
    Else
      SetAttribute(nd, Name, "")
    End If
  End Sub

  Public Shared Sub SetAttribute(nd As XmlNode, Name As String, Value As Boolean?)

    ' Unlike the Boolean overload, False is written as "0" here so that it stays distinct from
    ' Nothing.
    If Not Value.HasValue Then
      SetAttribute(nd, Name, "")
    ElseIf Value = True Then
      SetAttribute(nd, Name, "1")
    Else
      SetAttribute(nd, Name, "0")
    End If
  End Sub

  Public Shared Sub SetAttribute(nd As XmlNode, Name As String, Value As Double?, Optional ignoreZero As Boolean = False)

    If Value Is Nothing Then
      SetAttribute(nd, Name, "")
    ElseIf ignoreZero AndAlso Value = 0 Then
      SetAttribute(nd, Name, "")
    Else
      SetAttribute(nd, Name, Value.ToString)
    End If
  End Sub

  Public Shared Sub SetAttribute(nd As XmlNode, Name As String, Value As Integer)

    ' Zero is stored as no attribute, while the Integer? overload below writes 0 as "0".
    If Value = 0 Then
      SetAttribute(nd, Name, "")
    Else
      SetAttribute(nd, Name, Value.ToString)
    End If
  End Sub

  Public Shared Sub SetAttribute(nd As XmlNode, Name As String, Value As Integer?)

    If Value Is Nothing Then
      SetAttribute(nd, Name, "")
    Else
      SetAttribute(nd, Name, Value.ToString)
    End If
  End Sub

  Public Shared Sub SetAttribute(nd As XmlNode, Name As String, Value As Double?)

    If Value Is Nothing Then
      SetAttribute(nd, Name, "")
    Else
      SetAttribute(nd, Name, Value.ToString)
    End If
  End Sub

  Public Shared Sub SetAttribute(nd As XmlNode, Name As String, Value As Date)

    If Value = Nothing Then
      SetAttribute(nd, Name, "")
    ElseIf Value <> Value.Date Then
      SetAttribute(nd, Name, Value.ToString("dd-MMM-yyyy HH:mm:ss"))
    Else
      SetAttribute(nd, Name, Value.ToString("dd-MMM-yyyy"))
    End If

  End Sub

  Public Shared Sub SetAttribute(nd As XmlNode, Name As String, Value As Date?)

    If Value Is Nothing Then
      SetAttribute(nd, Name, "")
    ElseIf Value.Value = Nothing Then
      SetAttribute(nd, Name, "")
    ElseIf Value <> Value.Value.Date Then
      SetAttribute(nd, Name, Value.Value.ToString("dd-MMM-yyyy HH:mm:ss"))
    Else
      SetAttribute(nd, Name, Value.Value.ToString("dd-MMM-yyyy"))
    End If

  End Sub

  Private Shared Sub SetAttribute(nd As XmlNode, Name As String, Value As TimeSpan)

    ' Only Hours, Minutes and Seconds are written, so whole days are dropped, e.g. one day and two
    ' hours is stored as "02:00:00".
    If Value.TotalSeconds = 0 Then
      SetAttribute(nd, Name, "")
    Else
      ' for some unknown reason when getting the timespan using TimeSpan.Parse Second part of the timespan is one second less.
      SetAttribute(nd, Name, Value.Hours.ToString("00") & ":" & Value.Minutes.ToString("00") & ":" & Value.Seconds.ToString("00"))
    End If

  End Sub

  Private Shared Sub SetAttribute(nd As XmlNode, Name As String, value As Guid?)

    If value Is Nothing Then
      SetAttribute(nd, Name, "")
    ElseIf value = Nothing Then
      SetAttribute(nd, Name, "")
    Else
      SetAttribute(nd, Name, value.ToString)
    End If
  End Sub

  Private Shared Sub SetAttribute(nd As XmlNode, Value() As Byte)
    Dim attribute As String = "TS" & "x"
    If Value Is Nothing Then
      SetAttribute(nd, attribute, "")
    Else
      SetAttribute(nd, attribute, ByteToFromText(Value))
    End If
  End Sub


  ''' <summary>
  ''' Stores the collection as a child element named by attribute rather than as an attribute. A
  ''' null or empty collection removes the element. The loop keeps the last child with that name
  ''' when there are several.
  ''' </summary>
  Public Shared Sub SetAttribute(node As XmlNode, attribute As String, value As RiskAssessment.Collection)
    If node Is Nothing Then Exit Sub
    Dim x As XmlNode = Nothing
    For Each n As XmlNode In node.ChildNodes
      If n.Name = attribute Then x = n
    Next
    If value Is Nothing OrElse value.Count = 0 Then
      If x IsNot Nothing Then node.RemoveChild(x)
    Else
      If x Is Nothing Then
        x = node.OwnerDocument.CreateElement(attribute)
        node.AppendChild(x)
      End If
      value.SaveToNode(x)
    End If
  End Sub

  Private Shared Sub SetAttribute(nd As XmlNode, Name As String, Value As TreeCompass)

    If Value Is Nothing Then
      SetAttribute(nd, Name, "")
      Exit Sub
    End If

    Dim b As New Text.StringBuilder
    b.Append("=")
    ' Negative values are left out, so a compass with every value negative writes only "=" and the
    ' attribute is removed.
    If Value.O >= 0 Then b.Append(Value.O.ToString)
    If Value.N >= 0 Then b.Append("/N=" & Value.N.ToString)
    If Value.NE >= 0 Then b.Append("/NE=" & Value.NE.ToString)
    If Value.E >= 0 Then b.Append("/E=" & Value.E.ToString)
    If Value.SE >= 0 Then b.Append("/SE=" & Value.SE.ToString)
    If Value.S >= 0 Then b.Append("/S=" & Value.S.ToString)
    If Value.SW >= 0 Then b.Append("/SW=" & Value.SW.ToString)
    If Value.W >= 0 Then b.Append("/W=" & Value.W.ToString)
    If Value.NW >= 0 Then b.Append("/NW=" & Value.NW.ToString)

    If b.ToString = "=" Then SetAttribute(nd, Name, "") Else SetAttribute(nd, Name, b.ToString)

  End Sub

#End Region

#Region "Check boxes"

  Private Shared Property AttributeState(nd As XmlNode, attribute As String) As Survey.CheckState
    Get
      ' A missing attribute and any value other than "1" or "-1" read as Indeterminate, so the "0"
      ' the setter writes for Indeterminate round-trips.
      If nd.Attributes(attribute) Is Nothing Then
        Return Survey.CheckState.Indeterminate
      End If
      Dim value As String = nd.Attributes(attribute).Value
      Select Case value.ToLower
        Case "1"
          Return Survey.CheckState.Checked
        Case "-1"
          Return Survey.CheckState.Unchecked
        Case Else
          Return Survey.CheckState.Indeterminate
      End Select
    End Get
    Set(value As Survey.CheckState)
      Select Case value
        Case Survey.CheckState.Checked
          SetAttribute(nd, attribute, "1")
        Case Survey.CheckState.Unchecked
          SetAttribute(nd, attribute, "-1")
        Case Survey.CheckState.Indeterminate
          SetAttribute(nd, attribute, "0")
      End Select
    End Set
  End Property
#End Region

#Region "cloud share properties"

  ''' <summary>
  ''' Returns the Dropbox folder path, or "" when none of the config files is found.
  ''' </summary>
  Shared Function DropboxFolder() As String

    ' extract the full path to Dropbox from the dropbox config file.

    Dim appData As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
    Dim jsonFile As String = IO.Path.Combine(appData, "Dropbox\info.json")

    If File.Exists(jsonFile) Then

      Dim json As JObject = JObject.Parse(IO.File.ReadAllText(jsonFile))
      Dim properties As List(Of JToken) = json.Children.ToList
      ' Looks for the top-level "personal" object in info.json and returns its "path" value.
      For Each [property] As JProperty In properties
        Dim any = [property].CreateReader

        If [property].Name = "personal" Then

          For Each innerProperty As JProperty In [property].Values
            If innerProperty.Name = "path" Then
              Return innerProperty.Value.ToString
            End If
          Next

        End If

      Next
    End If

    ' Falls back to host.db, first under roaming and then under local application data.
    jsonFile = IO.Path.Combine(appData, "Dropbox\host.db")
    If Not File.Exists(jsonFile) Then
      appData = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
      jsonFile = IO.Path.Combine(appData, "Dropbox\host.db")
    End If

    If Not File.Exists(jsonFile) Then Return ""

    Dim lines As String() = System.IO.File.ReadAllLines(jsonFile)
    ' The second line of host.db is base64-decoded as ASCII and returned as the path; a file with
    ' fewer than two lines makes the index throw.
    Dim base64EncodedBytes As Byte() = System.Convert.FromBase64String(lines(1))
    Dim theDropboxFolder As String = System.Text.Encoding.ASCII.GetString(base64EncodedBytes)

    Return theDropboxFolder

  End Function

  Public Shared Function OneDriveFolder() As String

    ' GetValue returns Nothing when the registry key is missing and the "" default when only the
    ' value is missing, so both cases return "".
    Dim userFolder As Object = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\OneDrive\Accounts\Personal", "UserFolder", "")
    If userFolder Is Nothing Then Return ""
    Return userFolder.ToString

  End Function

#End Region

  ''' <summary>
  ''' Pairs an XML attribute name with the name of the property it maps to.
  ''' </summary>
  Public Class XMLProperty

    Public Property AttributeName As String
    Public Property PropertyName As String

    Public Class Collection
      Inherits List(Of XMLProperty)

      Public Function Add(attributeName As String) As XMLProperty
        ' Uses the same name for both the attribute and the property.
        Return Add(attributeName, attributeName)
      End Function

      Public Function Add(attributeName As String, propertyName As String) As XMLProperty
        For Each item As XMLProperty In Me
          ' When EH.IsAccordPC is true, an attribute name already in the list, compared
          ' case-insensitively, hits Stop; the new entry is added either way.
          If EH.IsAccordPC Then
            If item.AttributeName.ToLower = attributeName.ToLower Then
              Stop
            End If
          End If
        Next

        Dim newItem As New XMLProperty With {.AttributeName = attributeName, .PropertyName = propertyName}
        MyBase.Add(newItem)
        Return newItem
      End Function

    End Class

  End Class


End Class
