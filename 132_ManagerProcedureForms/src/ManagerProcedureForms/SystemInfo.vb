' Gathers BIOS, disk drive and operating system details into three holder objects and converts
' them to and from one XML string. The integer constructor fills the holders from an info level,
' while the string constructor leaves them to Load, which replaces each holder from its section of
' an "mi" document. ToString writes the same element names that the Load_ methods accept, so its
' output can be fed back to Load, and an unknown element makes Load throw. The install date passes
' through DATETIMEFORMAT in both directions.
Namespace ManagerProcedureForms
Friend Class SystemInfo

#Region "Constants"
    ''' <summary>
    ''' Shared by Create_OS_Nodes and Load_OS_Info; since ParseExact accepts only this layout,
    ''' changing it stops strings written with the old pattern from loading.
    ''' </summary>
    Private Const DATETIMEFORMAT As String = "yyyyMMdd hh:mm:ss"
#End Region

#Region "Declarations"
    ''' <summary>
    ''' Each field is set either by the integer constructor or by its Load_ method; ToString reads
    ''' all three, so each must be set before ToString runs.
    ''' </summary>
    Protected _biosInfo As BiosInfo
    Protected _diskDriveInfo As DiskDriveInfo
    Protected _osInfo As OsInfo
#End Region

#Region "Constructors"
    Public Sub New(ByVal infoLevel As Integer)
        _biosInfo = New BiosInfo(infoLevel)
        _diskDriveInfo = New DiskDriveInfo(infoLevel)
        _osInfo = New OsInfo(infoLevel)
    End Sub

    ''' <summary>
    ''' Only the sections present in the XML are loaded; a document without a "dd" element leaves
    ''' _diskDriveInfo as Nothing.
    ''' </summary>
    Public Sub New(ByVal xmlText As String)
        Me.Load(xmlText)
    End Sub
#End Region


#Region "Public methods"
    ''' <summary>
    ''' Load Machine Info from XML string
    ''' </summary>
    ''' <param name="xmlText">XML string</param>
    Public Sub Load(ByVal xmlText As String)
        Dim xmlDoc As New System.Xml.XmlDocument
        xmlDoc.PreserveWhitespace = True
        ' LoadXml throws XmlException on malformed text before any section is read, so no field
        ' changes in that case.
        xmlDoc.LoadXml(xmlText)

        If xmlDoc.DocumentElement.Name = "mi" Then
            ' Sections are replaced in document order, so an error in a later section leaves
            ' earlier sections already loaded.
            For Each xmlRootChild As System.Xml.XmlElement In xmlDoc.DocumentElement
                If xmlRootChild.NodeType = System.Xml.XmlNodeType.Element Then
                    ' A section that appears twice is loaded twice and the later one wins, because
                    ' each Load_ method replaces its field outright.
                    Select Case xmlRootChild.Name
                        Case "bi"
                            Load_Bioos_Info(xmlRootChild)
                        Case "dd"
                            Load_DiskDrive_Info(xmlRootChild)
                        Case "os"
                            Load_OS_Info(xmlRootChild)
                        Case Else
                            Throw New Exception("Failed to parse system information: unknown element """ & xmlRootChild.Name & """")
                    End Select
                Else
                    Throw New Exception("Failed to parse system information: invalid element type """ & xmlRootChild.NodeType.ToString() & """")
                End If
            Next
        Else
            Throw New Exception("Failed to parse system information: invalid root element """ & xmlDoc.DocumentElement.Name & """")
        End If
    End Sub

    ''' <summary>
    ''' Get Machine Info in XML string format 
    ''' </summary>
    ''' <returns>XML string</returns>
    Public Overrides Function ToString() As String
        ' The "mi" element gets "bi", "dd" and "os" children in that order; Load accepts these
        ' sections in any order. No XML declaration is added, so OuterXml starts at the root
        ' element.
        Dim xmlDoc As New System.Xml.XmlDocument
        Dim rmiXmlElement As System.Xml.XmlElement = xmlDoc.CreateElement("mi") 'machine info element
        xmlDoc.AppendChild(rmiXmlElement)

        Create_BiosInfo_Nodes(xmlDoc, rmiXmlElement)
        Create_DiskDrive_Nodes(xmlDoc, rmiXmlElement)
        Create_OS_Nodes(xmlDoc, rmiXmlElement)

        Return xmlDoc.OuterXml.ToString
    End Function
#End Region

#Region "Private methods"
#Region "Create_ ..."
    ''' <summary>
    ''' Create BIOS nodes. Add it to parent node
    ''' </summary>
    ''' <param name="document">Owner XML document</param>
    ''' <param name="parentElement">Parent element</param>
    Private Sub Create_BiosInfo_Nodes(ByVal document As System.Xml.XmlDocument, ByVal parentElement As System.Xml.XmlElement)
        Dim biosElem As System.Xml.XmlElement = document.CreateElement("bi")
        parentElement.AppendChild(biosElem)

        With _biosInfo
            Create_Node(document, biosElem, "name", .Name)
            Create_Node(document, biosElem, "caption", .Caption)
            Create_Node(document, biosElem, "sernum", .SerialNumber)
            Create_Node(document, biosElem, "biosver", .SMBIOSBIOSVersion)
            Create_Node(document, biosElem, "biosmaj", .SMBIOSMajorVersion)
            Create_Node(document, biosElem, "biosmin", .SMBIOSMinorVersion)
            Create_Node(document, biosElem, "ver", .Version)
        End With
    End Sub

    ''' <summary>
    ''' Create Drive nodes. Add it to parent node
    ''' </summary>
    ''' <param name="document">Owner XML document</param>
    ''' <param name="parentElement">Parent element</param>
    Private Sub Create_DiskDrive_Nodes(ByVal document As System.Xml.XmlDocument, ByVal parentElement As System.Xml.XmlElement)
        Dim diskDriveElem As System.Xml.XmlElement = document.CreateElement("dd")
        parentElement.AppendChild(diskDriveElem)

        ' Each drive element pairs GetDeviceId(i) with the default indexer's value at the same i,
        ' so both must index drives alike; with no drives the "dd" element stays empty.
        For i As Integer = 0 To _diskDriveInfo.DiskDriveCount - 1 Step 1
            Dim driveElem As System.Xml.XmlElement = document.CreateElement("drive")
            diskDriveElem.AppendChild(driveElem)
            Create_Node(document, driveElem, "devid", _diskDriveInfo.GetDeviceId(i))
            Create_Node(document, driveElem, "mod", _diskDriveInfo(i))
        Next
    End Sub

    ''' <summary>
    ''' Create OS nodes. Add it to parent node
    ''' </summary>
    ''' <param name="document">Owner XML document</param>
    ''' <param name="parentElement">Parent element</param>
    Private Sub Create_OS_Nodes(ByVal document As System.Xml.XmlDocument, ByVal parentElement As System.Xml.XmlElement)
        Dim osElem As System.Xml.XmlElement = document.CreateElement("os")
        parentElement.AppendChild(osElem)

        With _osInfo
            Create_Node(document, osElem, "boot", .BootDevice)
            Create_Node(document, osElem, "name", .Name)
            Create_Node(document, osElem, "instd", .InstallDate.ToString(DATETIMEFORMAT))
            Create_Node(document, osElem, "regu", .RegisteredUser)
            Create_Node(document, osElem, "sernum", .SerialNumber)
            Create_Node(document, osElem, "sysdir", .SystemDirectory)
        End With
    End Sub


    ''' <summary>
    ''' With asXml the value is parsed as markup and must be well-formed; otherwise InnerText
    ''' escapes it, so a value such as "A&lt;B" is stored as text and comes back unchanged through
    ''' InnerText on load.
    ''' </summary>
    Private Sub Create_Node(ByVal document As System.Xml.XmlDocument, _
                            ByVal parentElement As System.Xml.XmlElement, _
                            ByVal elementName As String, _
                            ByVal value As String, _
                            Optional ByVal asXml As Boolean = False)

        Dim rnXmlElement As System.Xml.XmlElement = document.CreateElement(elementName)

        If asXml = True Then
            rnXmlElement.InnerXml = value
        Else
            rnXmlElement.InnerText = value
        End If

        parentElement.AppendChild(rnXmlElement)
    End Sub
#End Region

#Region "Load_ ..."
    ''' <summary>
    ''' Every child is optional and starts as String.Empty, so a missing element loads as empty text
    ''' and a repeated one keeps its last value. The holder is rebuilt only after all children
    ''' parse, so an exception leaves the previous _biosInfo in place.
    ''' </summary>
    Private Sub Load_Bioos_Info(ByVal parentElement As System.Xml.XmlElement)
        Dim biosName As String = String.Empty
        Dim biosCaption As String = String.Empty
        Dim serialNumber As String = String.Empty
        Dim smbiosBiosVersion As String = String.Empty
        Dim smbiosMajorVersion As String = String.Empty
        Dim smbiosMinorVersion As String = String.Empty
        Dim biosVersion As String = String.Empty

        For Each biosElement As System.Xml.XmlElement In parentElement
            If biosElement.NodeType = System.Xml.XmlNodeType.Element Then
                Select Case biosElement.Name
                    Case "name"
                        biosName = biosElement.InnerText
                    Case "caption"
                        biosCaption = biosElement.InnerText
                    Case "sernum"
                        serialNumber = biosElement.InnerText
                    Case "biosver"
                        smbiosBiosVersion = biosElement.InnerText
                    Case "biosmaj"
                        smbiosMajorVersion = biosElement.InnerText
                    Case "biosmin"
                        smbiosMinorVersion = biosElement.InnerText
                    Case "ver"
                        biosVersion = biosElement.InnerText
                    Case Else
                        Throw New Exception("Failed to parse BIOS information: unknown element """ & biosElement.Name & """")
                End Select
            Else
                Throw New Exception("Failed to parse BIOS information: invalid element type """ & biosElement.NodeType.ToString & """")
            End If
        Next

        _biosInfo = New BiosInfo(biosName, biosCaption, serialNumber, smbiosBiosVersion, smbiosMajorVersion, smbiosMinorVersion, biosVersion)
    End Sub

    ''' <summary>
    ''' deviceIds and models each gain one entry per drive element, so index i in both lists refers
    ''' to the same drive, matching the pairing written by Create_DiskDrive_Nodes.
    ''' </summary>
    Private Sub Load_DiskDrive_Info(ByVal parentElement As System.Xml.XmlElement)
        Dim models As New ArrayList
        Dim deviceIds As New ArrayList
        Dim diskDriveElement As System.Xml.XmlElement

        For Each diskDriveElement In parentElement
            If diskDriveElement.NodeType = System.Xml.XmlNodeType.Element Then
                Select Case diskDriveElement.Name
                    Case "drive"
                        Dim driveNodes As System.Xml.XmlNodeList

                        ' GetElementsByTagName searches all descendants, so a "devid" nested
                        ' deeper inside the drive element also counts; anything other than exactly
                        ' one match throws.
                        driveNodes = diskDriveElement.GetElementsByTagName("devid")

                        If driveNodes.Count = 1 Then
                            deviceIds.Add(driveNodes.Item(0).InnerText)
                        Else
                            Throw New Exception("Failed to parse Disk Drive information: no device ID")
                        End If

                        driveNodes = diskDriveElement.GetElementsByTagName("mod")

                        If driveNodes.Count = 1 Then
                            models.Add(driveNodes.Item(0).InnerText)
                        Else
                            Throw New Exception("Failed to parse Disk Drive information: no model")
                        End If
                    Case Else
                        Throw New Exception("Failed to parse Disk Drives information: unknown element """ & diskDriveElement.Name & """")
                End Select
            Else
                Throw New Exception("Failed to parse Disk Drives information: invalid element type """ & diskDriveElement.NodeType.ToString & """")
            End If
        Next

        ' Arguments go models first, then device IDs, the reverse of the order each drive element
        ' is read in.
        _diskDriveInfo = New DiskDriveInfo(models, deviceIds)
    End Sub

    Private Sub Load_OS_Info(ByVal parentElement As System.Xml.XmlElement)
        ' Without an "instd" element installDate keeps the default Date value.
        Dim installDate As Date
        Dim bootDevice As String = String.Empty
        Dim osName As String = String.Empty
        Dim registeredUser As String = String.Empty
        Dim serialNumber As String = String.Empty
        Dim systemDirectory As String = String.Empty

        For Each osElement As System.Xml.XmlElement In parentElement
            If osElement.NodeType = System.Xml.XmlNodeType.Element Then
                Select Case osElement.Name
                    Case "boot"
                        bootDevice = osElement.InnerText

                    Case "name"
                        osName = osElement.InnerText
                    Case "instd"
                        ' ParseExact with a Nothing provider uses the current culture; text not in
                        ' the DATETIMEFORMAT layout raises FormatException, which propagates out
                        ' of Load.
                        installDate = Date.ParseExact( _
                                        osElement.InnerText, _
                                        DATETIMEFORMAT, _
                                        Nothing)
                    Case "regu"
                        registeredUser = osElement.InnerText
                    Case "sernum"
                        serialNumber = osElement.InnerText
                    Case "sysdir"
                        systemDirectory = osElement.InnerText

                    Case Else
                        Throw New Exception("Failed to parse OS information: unknown element """ & osElement.Name & """")
                End Select
            Else
                Throw New Exception("Failed to parse OS information: invalid element type """ & osElement.NodeType.ToString & """")
            End If
        Next

        _osInfo = New OsInfo(bootDevice, _
                        osName, _
                        installDate, _
                        registeredUser, _
                        serialNumber, _
                        systemDirectory)
    End Sub
#End Region
#End Region
End Class
End Namespace
