' Captures a machine description made of BIOS, disk drive and operating system details, and
' converts it to and from a compact XML string. The infoLevel constructor gathers the parts
' through BiosInfo, DiskDriveList and OperatingSystemInfo, while the string constructor rebuilds
' them from XML. ToString writes a root mi element holding bi, dd and os children in that order.
' LoadFromXml reads the same layout back and sends each child to a parser that replaces the
' matching field. Parsing is strict: any unexpected element name or node type raises an exception.
Imports System.Xml

Namespace CreditorClaims
Friend Class SystemInfo

#Region "Fields"

  ''' <summary>
  ''' Shared by AppendOperatingSystem and ParseOperatingSystem, so the install date that is written
  ''' out parses back with the same pattern.
  ''' </summary>
  Private Const DateTimeFormat As String = "yyyyMMdd hh:mm:ss"

#End Region

#Region "Constructors"

  Public Sub New( _
      ByVal infoLevel As Integer)
    Me.Bios = New BiosInfo(infoLevel)
    Me.DiskDrives = New DiskDriveList(infoLevel)
    Me.OperatingSystem = New OperatingSystemInfo(infoLevel)
  End Sub

  ''' <summary>
  ''' Any section missing from the XML leaves its field at Nothing, because LoadFromXml sets only
  ''' the sections it finds.
  ''' </summary>
  Public Sub New( _
      ByVal xml As String)
    Me.LoadFromXml(xml)
  End Sub

#End Region

#Region "Parsing"

  ''' <summary>
  ''' Children may come in any order. A repeated section replaces the earlier one, because each
  ''' parser assigns its field anew.
  ''' </summary>
  Public Sub LoadFromXml( _
      ByVal xml As String)
    Dim document As New XmlDocument
    document.PreserveWhitespace = True
    document.LoadXml(xml)

    If document.DocumentElement.Name = "mi" Then
      For Each element As XmlElement In document.DocumentElement
        If element.NodeType = XmlNodeType.Element Then
          Select Case element.Name
            Case "bi"
              Me.ParseBiosInfo(element)

            Case "dd"
              Me.ParseDiskDrives(element)

            Case "os"
              Me.ParseOperatingSystem(element)

            Case Else
              Throw New System.Exception("Failed to parse system information: unknown element """ + element.Name + """")
          End Select
        Else
          Throw New System.Exception("Failed to parse system information: invalid element type """ + element.NodeType.ToString() + """")
        End If
      Next element
    Else
      Throw New System.Exception("Failed to parse system information: invalid root element """ + document.DocumentElement.Name + """")
    End If
  End Sub

#End Region

#Region "Serialization"

  ''' <summary>
  ''' Reads all three fields, so an instance loaded from XML that lacks a section throws here.
  ''' </summary>
  Public Overrides Function ToString() As String
    Dim document As New XmlDocument
    Dim element As XmlElement = document.CreateElement("mi")
    document.AppendChild(element)

    Me.AppendBiosInfo(document, element)
    Me.AppendDiskDrives(document, element)
    Me.AppendOperatingSystem(document, element)

    Return document.OuterXml.ToString()
  End Function

#End Region

#Region "Private methods"

#Region "Motherboard BIOS information functions"

  Private Sub AppendBiosInfo( _
      ByVal document As XmlDocument, _
      ByVal rootElement As XmlElement)
    Dim biosInfoElement = document.CreateElement("bi")
    rootElement.AppendChild(biosInfoElement)
    With Me.Bios
      Me.AppendTextElement(document, biosInfoElement, "name", .Name)
      Me.AppendTextElement(document, biosInfoElement, "caption", .Caption)
      Me.AppendTextElement(document, biosInfoElement, "sernum", .SerialNumber)
      Me.AppendTextElement(document, biosInfoElement, "biosver", .SMBIOSBIOSVersion)
      Me.AppendTextElement(document, biosInfoElement, "biosmaj", .SMBIOSMajorVersion)
      Me.AppendTextElement(document, biosInfoElement, "biosmin", .SMBIOSMinorVersion)
      Me.AppendTextElement(document, biosInfoElement, "ver", .Version)
    End With
  End Sub

  ''' <summary>
  ''' With isXml set, the text is inserted as markup and must be well-formed; otherwise it is stored
  ''' as escaped character data.
  ''' </summary>
  Private Sub AppendTextElement( _
      ByVal document As XmlDocument, _
      ByVal rootElement As XmlElement, _
      ByVal elementName As String, _
      ByVal text As String, _
      Optional ByVal isXml As Boolean = False)
    Dim newElement = document.CreateElement(elementName)
    If isXml Then
      newElement.InnerXml = text
    Else
      newElement.InnerText = text
    End If
    rootElement.AppendChild(newElement)
  End Sub

  ''' <summary>
  ''' A missing child element leaves its value as an empty string, and a repeated one keeps the last
  ''' text seen.
  ''' </summary>
  Private Sub ParseBiosInfo(ByVal rootElement As XmlElement)
    Dim biosName As String = String.Empty
    Dim biosCaption As String = String.Empty
    Dim biosSerialNumber As String = String.Empty
    Dim biosSMBIOSBIOSVersion As String = String.Empty
    Dim biosSMBIOSMajorVersion As String = String.Empty
    Dim biosSMBIOSMinorVersion As String = String.Empty
    Dim biosVersion As String = String.Empty

    For Each element As XmlElement In rootElement
      If element.NodeType = XmlNodeType.Element Then
        Select Case element.Name
          Case "name"
            biosName = element.InnerText

          Case "caption"
            biosCaption = element.InnerText

          Case "sernum"
            biosSerialNumber = element.InnerText

          Case "biosver"
            biosSMBIOSBIOSVersion = element.InnerText

          Case "biosmaj"
            biosSMBIOSMajorVersion = element.InnerText

          Case "biosmin"
            biosSMBIOSMinorVersion = element.InnerText

          Case "ver"
            biosVersion = element.InnerText

          Case Else
            Throw New System.Exception("Failed to parse BIOS information: unknown element """ & element.Name & """")
        End Select
      Else
        Throw New System.Exception("Failed to parse BIOS information: invalid element type """ & element.NodeType.ToString() & """")
      End If
    Next

    Me.Bios = New BiosInfo( _
        biosName, _
        biosCaption, _
        biosSerialNumber, _
        biosSMBIOSBIOSVersion, _
        biosSMBIOSMajorVersion, _
        biosSMBIOSMinorVersion, _
        biosVersion)
  End Sub

#End Region

#Region "Physical disk drive information functions"

  ''' <summary>
  ''' Writes one drive element per index, holding its device ID and model. Reassigning the ByVal
  ''' rootElement to each drive element does not affect the caller's element.
  ''' </summary>
  Private Sub AppendDiskDrives( _
      ByVal document As XmlDocument, _
      ByVal rootElement As XmlElement)
    Dim diskDrivesElement = document.CreateElement("dd")
    rootElement.AppendChild(diskDrivesElement)
    For index As Integer = 0 To Me.DiskDrives.DiskDriveCount - 1
      rootElement = document.CreateElement("drive")
      diskDrivesElement.AppendChild(rootElement)
      Me.AppendTextElement(document, rootElement, "devid", Me.DiskDrives.GetDeviceId(index))
      Me.AppendTextElement(document, rootElement, "mod", Me.DiskDrives(index))
    Next
  End Sub

  ''' <summary>
  ''' Device IDs and models are collected into two lists in the same order, so index n in one list
  ''' matches index n in the other when both are handed to DiskDriveList.
  ''' </summary>
  Private Sub ParseDiskDrives( _
      ByVal rootElement As XmlElement)
    Dim driveDeviceIDList As New ArrayList
    Dim driveModelList As New ArrayList

    For Each element As XmlElement In rootElement
      If element.NodeType = XmlNodeType.Element Then
        Select Case element.Name
          Case "drive"
            ' GetElementsByTagName searches all descendants, and each drive needs exactly one
            ' devid and exactly one mod; zero or several of either throw.
            Dim listElements = element.GetElementsByTagName("devid")
            If listElements.Count = 1 Then
              driveDeviceIDList.Add(listElements.Item(0).InnerText)
            Else
              Throw New System.Exception("Failed to parse Disk Drive information: no device ID")
            End If

            listElements = element.GetElementsByTagName("mod")
            If listElements.Count = 1 Then
              driveModelList.Add(listElements.Item(0).InnerText)
            Else
              Throw New System.Exception("Failed to parse Disk Drive information: no model")
            End If

          Case Else
            Throw New System.Exception("Failed to parse Disk Drives information: unknown element """ & element.Name & """")
        End Select
      Else
        Throw New System.Exception("Failed to parse Disk Drives information: invalid element type """ & element.NodeType.ToString() & """")
      End If
    Next

    Me.DiskDrives = New DiskDriveList( _
        driveModelList, _
        driveDeviceIDList)
  End Sub

#End Region

#Region "Operating system information functions"

  Private Sub AppendOperatingSystem( _
      ByVal document As XmlDocument, _
      ByVal rootElement As XmlElement)
    Dim osInfoElement = document.CreateElement("os")
    rootElement.AppendChild(osInfoElement)
    With Me.OperatingSystem
      Me.AppendTextElement(document, osInfoElement, "boot", .BootDevice)
      Me.AppendTextElement(document, osInfoElement, "name", .Name)
      Me.AppendTextElement(document, osInfoElement, "instd", .InstallDate.ToString(DateTimeFormat))
      Me.AppendTextElement(document, osInfoElement, "regu", .RegisteredUser)
      Me.AppendTextElement(document, osInfoElement, "sernum", .SerialNumber)
      Me.AppendTextElement(document, osInfoElement, "sysdir", .SystemDirectory)
    End With
  End Sub

  ''' <summary>
  ''' When the instd element is absent, the install date stays at the DateTime default value.
  ''' </summary>
  Private Sub ParseOperatingSystem( _
      ByVal rootElement As XmlElement)
    Dim osBootDevice As String = String.Empty
    Dim osName As String = String.Empty
    Dim osInstallDate As DateTime
    Dim osRegisteredUser As String = String.Empty
    Dim osSerialNumber As String = String.Empty
    Dim osSystemDirectory As String = String.Empty

    For Each element As XmlElement In rootElement
      If element.NodeType = XmlNodeType.Element Then
        Select Case element.Name
          Case "boot"
            osBootDevice = element.InnerText

          Case "name"
            osName = element.InnerText

          Case "instd"
            ' Passing Nothing as the format provider uses the current culture, and text that does
            ' not match DateTimeFormat throws a FormatException.
            osInstallDate = DateTime.ParseExact(element.InnerText, DateTimeFormat, Nothing)

          Case "regu"
            osRegisteredUser = element.InnerText

          Case "sernum"
            osSerialNumber = element.InnerText

          Case "sysdir"
            osSystemDirectory = element.InnerText

          Case Else
            Throw New System.Exception("Failed to parse OS information: unknown element """ & element.Name & """")
        End Select
      Else
        Throw New System.Exception("Failed to parse OS information: invalid element type """ & element.NodeType.ToString() & """")
      End If
    Next

    Me.OperatingSystem = New OperatingSystemInfo( _
        osBootDevice, _
        osName, _
        osInstallDate, _
        osRegisteredUser, _
        osSerialNumber, _
        osSystemDirectory)
  End Sub

#End Region

#End Region

  ''' <summary>
  ''' The parsers replace these three sections wholesale, and the Append methods read them.
  ''' </summary>
  Protected Bios As BiosInfo

  Protected DiskDrives As DiskDriveList

  Protected OperatingSystem As OperatingSystemInfo

End Class
End Namespace
