' Collects machine details through WMI queries: BIOS fields, fixed disk models with device IDs,
' and the operating system's name, serial, install date and paths. Each class has one constructor
' that queries WMI live and one that takes stored values, so a snapshot can be rebuilt without
' querying. The integer level argument changes what is gathered and how it is normalised. Higher
' levels skip disk enumeration and several OS fields, shorten the OS name and upper-case text.
' Above level 2, BiosInfo falls back to the baseboard serial. InstallDateParser turns the WMI
' install timestamp into a DateTime for OperatingSystemInfo.
Imports System.Management

Namespace CreditorClaims

    Class BiosInfo
        Private _name As String = String.Empty
        Private _caption As String = String.Empty
        Private _serialNumber As String = String.Empty
        Private _smbiosBiosVersion As String = String.Empty
        Private _smbiosMajorVersion As String = String.Empty
        Private _smbiosMinorVersion As String = String.Empty
        Private _version As String = String.Empty
        ''' <summary>
        ''' Fields keep their empty defaults when WMI returns Nothing for a property. With several
        ''' Win32_BIOS instances, each non-null value from a later one overwrites the earlier one.
        ''' </summary>
        Public Sub New(ByVal level As Integer)

            Dim ObjSearch As New ManagementObjectSearcher("SELECT * FROM Win32_BIOS")

            Dim BIOSinfo As ManagementObject

            For Each BIOSinfo In ObjSearch.Get()

                If BIOSinfo("Name") IsNot Nothing Then Me._name = BIOSinfo("Name").ToString()

                If BIOSinfo("Caption") IsNot Nothing Then Me._caption = BIOSinfo("Caption").ToString()

                If BIOSinfo("SerialNumber") IsNot Nothing Then Me._serialNumber = BIOSinfo("SerialNumber").ToString()

                If BIOSinfo("SMBIOSBIOSVersion") IsNot Nothing Then Me._smbiosBiosVersion = BIOSinfo("SMBIOSBIOSVersion").ToString()

                If BIOSinfo("SMBIOSMajorVersion") IsNot Nothing Then Me._smbiosMajorVersion = BIOSinfo("SMBIOSMajorVersion").ToString()

                If BIOSinfo("SMBIOSMinorVersion") IsNot Nothing Then Me._smbiosMinorVersion = BIOSinfo("SMBIOSMinorVersion").ToString()

                If BIOSinfo("Version") IsNot Nothing Then Me._version = BIOSinfo("Version").ToString()
            Next

            ' Only above level 2, and only when the BIOS serial is empty or equals the placeholder
            ' text, is the baseboard serial tried instead.
            If level > 2 Then
                If (String.IsNullOrEmpty(_serialNumber)) Or (Me._serialNumber = "System Serial Number") Then
                    ObjSearch = New ManagementObjectSearcher("SELECT * FROM Win32_BaseBoard")

                    For Each BIOSinfo In ObjSearch.Get()

                        If (BIOSinfo("SerialNumber") IsNot Nothing) Then
                            ' Rechecked for each board, so the first usable serial is kept, while
                            ' an empty or placeholder value taken from one board can still be
                            ' replaced by a later board.
                            If (String.IsNullOrEmpty(_serialNumber)) Or (Me._serialNumber = "System Serial Number") Then
                                Me._serialNumber = BIOSinfo("SerialNumber").ToString()
                            End If
                        End If

                    Next

                End If

            End If

        End Sub

        ''' <summary>
        ''' Restores a snapshot from stored values without touching WMI; no argument is checked.
        ''' </summary>
        Public Sub New(ByVal nameText As String, ByVal captionText As String, ByVal serialText As String, ByVal smbiosVersionText As String, ByVal majorText As String, ByVal minorText As String, ByVal versionText As String)
            Me._name = nameText
            Me._caption = captionText
            Me._serialNumber = serialText
            Me._smbiosBiosVersion = smbiosVersionText
            Me._smbiosMajorVersion = majorText
            Me._smbiosMinorVersion = minorText
            Me._version = versionText
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return Me._name
            End Get
        End Property

        Public ReadOnly Property Caption() As String
            Get
                Return Me._caption
            End Get
        End Property

        Public ReadOnly Property SerialNumber() As String
            Get
                Return Me._serialNumber
            End Get
        End Property

        Public ReadOnly Property SMBIOSBIOSVersion() As String
            Get
                Return Me._smbiosBiosVersion
            End Get
        End Property

        Public ReadOnly Property SMBIOSMajorVersion() As String
            Get
                Return Me._smbiosMajorVersion
            End Get
        End Property

        Public ReadOnly Property SMBIOSMinorVersion() As String
            Get
                Return Me._smbiosMinorVersion
            End Get
        End Property

        Public ReadOnly Property Version() As String
            Get
                Return Me._version
            End Get
        End Property

    End Class

    Class DiskDriveList

        Private _models As New ArrayList()
        Private _deviceIds As New ArrayList()

        Public Sub New(ByVal level As Integer)
            ' At level 3 and above nothing is queried and both lists stay empty, so DiskDriveCount
            ' is 0. Otherwise only drives whose MediaType text contains "Fixed" are considered.
            If level < 3 Then
                Dim ObjSearch As New ManagementObjectSearcher("SELECT * FROM Win32_DiskDrive")
                For Each DiskDrive As ManagementObject In ObjSearch.Get()
                    If DiskDrive("MediaType") IsNot Nothing AndAlso _
                       DiskDrive("MediaType").ToString().IndexOf("Fixed") >= 0 Then

                        ' From level 1, models containing "USB" or "Removable" are skipped, and a
                        ' missing model is stored as an empty string; at level 0 each fixed
                        ' drive's model is added without filtering.
                        If level >= 1 Then
                            Dim diskModel As Object = DiskDrive("Model")
                            If diskModel IsNot Nothing Then
                                If (diskModel.ToString().IndexOf("USB") = -1 AndAlso diskModel.ToString().IndexOf("Removable") = -1) Then 'исключаем флешки
                                    Me._models.Add(diskModel.ToString())
                                End If
                            Else
                                Me._models.Add(String.Empty)
                            End If
                        Else
                            Me._models.Add(IIf(DiskDrive("Model") IsNot Nothing, DiskDrive("Model").ToString(), String.Empty))
                        End If

                        ' The device ID is added for each fixed drive, whichever branch handled
                        ' its model.
                        Me._deviceIds.Add(IIf(DiskDrive("DeviceID") IsNot Nothing, DiskDrive("DeviceID").ToString(), String.Empty))
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Copies the elements into this instance's own lists, so later changes to the argument
        ''' lists don't reach it.
        ''' </summary>
        Public Sub New(ByVal models As ArrayList, ByVal deviceIds As ArrayList)
            Me._models.AddRange(models)
            Me._deviceIds.AddRange(deviceIds)
        End Sub

        ''' <summary>
        ''' An index outside the device ID list throws ArgumentOutOfRangeException; the Object item
        ''' is converted to String implicitly.
        ''' </summary>
        Public Function GetDeviceId(ByVal index As Integer) As String
            Return Me._deviceIds.Item(index)
        End Function

        ''' <summary>
        ''' Counts models, not device IDs.
        ''' </summary>
        Public ReadOnly Property DiskDriveCount() As Integer
            Get
                Return Me._models.Count
            End Get
        End Property

        ''' <summary>
        ''' Default property, so list(i) returns the model at position i.
        ''' </summary>
        Default Public ReadOnly Property Model(ByVal index As Integer) As String
            Get
                Return _models.Item(index)
            End Get
        End Property

    End Class

    Class OperatingSystemInfo

        Private _bootDevice As String = String.Empty, _name As String = String.Empty
        Private _installDate As DateTime
        Private _registeredUser As String = String.Empty, _serialNumber As String = String.Empty, _systemDirectory As String = String.Empty

        Public Sub New(ByVal level As Integer)
            Dim ObjSearch As New ManagementObjectSearcher("SELECT * FROM Win32_OperatingSystem")

            ' When WMI returns several instances, each one overwrites the fields in turn.
            For Each objFind As ManagementObject In ObjSearch.Get()
                If objFind("Name") IsNot Nothing Then Me._name = objFind("Name").ToString()

                ' A non-empty service pack string is inserted before the first bar with a space,
                ' e.g. "A|B" with "SP1" gives "A SP1|B". A name with no bar is left unchanged.
                If objFind("CSDVersion") IsNot Nothing AndAlso objFind("CSDVersion").ToString() <> String.Empty Then
                    Dim di As Integer = Me._name.IndexOf("|"c)
                    If di > -1 Then Me._name = Me._name.Insert(di, " " + objFind("CSDVersion").ToString())
                End If

                ' From level 1 the name is cut at its second bar, so "A|B|C" becomes "A|B". A name
                ' with one bar, or a bar only at the end, stays unchanged.
                If level >= 1 Then
                    Dim indexOfS As Integer = Me._name.IndexOf("|"c)
                    If indexOfS > -1 Then
                        If (indexOfS + 1) < Me._name.Length Then
                            Dim ind1 As Integer = Me._name.IndexOf("|"c, (indexOfS + 1))
                            If ind1 > -1 Then Me._name = Me._name.Substring(0, ind1)
                        End If
                    End If
                End If

                If objFind("SerialNumber") IsNot Nothing Then Me._serialNumber = objFind("SerialNumber").ToString()

                ' Level 3 and above skip this block, so registered user and system directory stay
                ' empty and the install date keeps DateTime's default value.
                If level < 3 Then
                    If objFind("BootDevice") IsNot Nothing Then
                        ' The boot device is kept only at level 0, even though the block runs up
                        ' to level 2.
                        If level < 1 Then Me._bootDevice = objFind("BootDevice").ToString()
                    End If

                    ' Needs InstallDate to be present and at least 14 characters long; see
                    ' ParseInstallDate.
                    Me._installDate = InstallDateParser.ParseInstallDate(objFind("InstallDate").ToString())
                    If objFind("RegisteredUser") IsNot Nothing Then Me._registeredUser = objFind("RegisteredUser").ToString()

                    If objFind("SystemDirectory") IsNot Nothing Then Me._systemDirectory = objFind("SystemDirectory").ToString()
                End If

                ' From level 2, name, serial and system directory are upper-cased, while
                ' registered user and boot device keep their case.
                If level >= 2 Then
                    Me._name = Me._name.ToUpper()
                    Me._serialNumber = Me._serialNumber.ToUpper()
                    Me._systemDirectory = Me._systemDirectory.ToUpper()
                End If
            Next
        End Sub

        ''' <summary>
        ''' Rebuilds a snapshot from stored values with no WMI access.
        ''' </summary>
        Public Sub New(ByVal bootDeviceText As String, ByVal nameText As String, ByVal installDateValue As DateTime, ByVal registeredUserText As String, ByVal serialText As String, ByVal systemDirectoryText As String)
            Me._bootDevice = bootDeviceText
            Me._name = nameText
            Me._installDate = installDateValue
            Me._registeredUser = registeredUserText
            Me._serialNumber = serialText
            Me._systemDirectory = systemDirectoryText
        End Sub

        Public ReadOnly Property BootDevice() As String
            Get
                Return Me._bootDevice
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return Me._name
            End Get
        End Property

        Public ReadOnly Property InstallDate() As DateTime
            Get
                Return Me._installDate
            End Get
        End Property

        Public ReadOnly Property RegisteredUser() As String
            Get
                Return Me._registeredUser
            End Get
        End Property

        Public ReadOnly Property SerialNumber() As String
            Get
                Return Me._serialNumber
            End Get
        End Property

        Public ReadOnly Property SystemDirectory() As String
            Get
                Return Me._systemDirectory
            End Get
        End Property

    End Class

    Module InstallDateParser

        ''' <summary>
        ''' Reads the first 14 characters as year, month, day, hour, minute and second with no
        ''' separators. Anything after them, such as the fraction and offset in WMI datetime text,
        ''' is dropped. A shorter string throws ArgumentOutOfRangeException, and text that doesn't
        ''' match the pattern throws FormatException.
        ''' </summary>
        Public Function ParseInstallDate(ByVal value As String) As DateTime
            Return DateTime.ParseExact(value.Substring(0, 14), "yyyyMMddHHmmss", Nothing)
        End Function

    End Module

End Namespace
