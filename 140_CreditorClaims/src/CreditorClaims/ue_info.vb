' Builds and reads encrypted license exchanges. Outgoing requests are XML describing the product
' and machine, encrypted with TripleDES under the customer key and returned as Base64. Incoming
' responses are decrypted with DeveloperKeyTrial, or with DeveloperKey if that attempt throws, and
' parsed into a chain of LicenseResponse objects. Stored per-machine values are protected either
' by the machine-store DpapiProtector or by TripleDES, depending on the reported Windows version.
' LicenseEncryptor and LicenseDecryptor run CryptoStream over transforms built by the two factory
' classes, and ConfigItem is a separate string-backed name/value holder.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Xml.Serialization
Imports System.Xml
Imports System.Text
Imports OBVEVO.Common
Imports Microsoft.Win32


Namespace CreditorClaims
''' <summary>
''' Static entry point for all license cryptography. The constant properties below are read as UTF-8
''' bytes, so a TripleDES key must come to 16 or 24 bytes and an IV to 8 bytes, or the provider
''' rejects it.
''' </summary>
Friend Class LicenseKeys
    ''' <summary>
    ''' Used only by BuildSignedRequest, together with CustomerIV, so requests are encrypted under a
    ''' different key from the responses.
    ''' </summary>
    Protected Shared ReadOnly Property CustomerKey() As String
        Get
            Return "CUSTOMER_KEY_PLACEHOLDER"
        End Get
    End Property
    Protected Shared ReadOnly Property CustomerIV() As String
        Get
            Return "CUST_IV_"
        End Get
    End Property

    ''' <summary>
    ''' The fallback key in ParseLicense and VerifyLicense, and the key for EncryptWithDeveloperKey.
    ''' </summary>
    Protected Friend Shared ReadOnly Property DeveloperKey() As String
        Get
            Return "DEV_KEY_PLACEHOLDER_0001"
        End Get
    End Property

    ''' <summary>
    ''' Always tried before DeveloperKey, so data produced under this key never reaches the
    ''' fallback.
    ''' </summary>
    Private Shared ReadOnly Property DeveloperKeyTrial() As String
        Get
            Return "DEV_KEY_PLACEHOLDER_0002"
        End Get
    End Property

    ''' <summary>
    ''' Shared by DecryptText and EncryptWithDeveloperKey, which lets the two round-trip.
    ''' </summary>
    Private Shared ReadOnly Property DeveloperIV() As String
        Get
            Return "DEV_IV_1"
        End Get
    End Property

    ''' <summary>
    ''' Extra entropy handed to the machine-store protector, in the DecryptByWindowsVersion and
    ''' EncryptByWindowsVersion branches for versions 6 to 10.
    ''' </summary>
    Private Shared ReadOnly Property AdditionalEntropy() As String
        Get
            Return "ADDITIONAL_ENTROPY_PLACEHOLDER"
        End Get
    End Property

    ''' <summary>
    ''' Key and IV for the TripleDES branch that the Windows-version methods take when the reported
    ''' version is outside 6 to 10.
    ''' </summary>
    Private Shared ReadOnly Property EntropyKey() As String
        Get
            Return "ENT_KEY_PLACEHOLDER_0003"
        End Get
    End Property

    Private Shared ReadOnly Property EntropyIV() As String
        Get
            Return "ENT_IV_1"
        End Get
    End Property

    ''' <summary>
    ''' Passed to CreateSystemInfo when a request is built; the value 3 is used as it stands.
    ''' </summary>
    Private Shared ReadOnly Property MachineInfoLevel() As Integer
        Get
            Return 3
        End Get
    End Property


    ''' <summary>
    ''' Written as the v element of every request.
    ''' </summary>
    Private Shared ReadOnly Property RequestVersion() As Integer
        Get
            Return 10
        End Get
    End Property


    ''' <summary>
    ''' The first argument is Base64 ciphertext and the second is the key text. A wrong key or
    ''' corrupt input normally surfaces as a CryptographicException from the final padding check.
    ''' </summary>
    Public Shared Function DecryptText(ueInfoText As String, data As String) As String
        Dim td As New LicenseDecryptor(CipherAlgorithm.TripleDes)
        td.IV = Encoding.UTF8.GetBytes(DeveloperIV)

        Return Encoding.UTF8.GetString(td.Decrypt(Convert.FromBase64String(ueInfoText), Encoding.UTF8.GetBytes(data)))
    End Function


    ''' <summary>
    ''' Picks the decryption path from the integer version. For example, 10 goes through the
    ''' protector and 5 through TripleDES with EntropyKey. It must match the branch taken when the
    ''' value was encrypted on the same machine.
    ''' </summary>
    Public Shared Function DecryptByWindowsVersion(ueInfoText As String) As String
        Dim res As String
        Dim version As Integer = WinVersion.GetWindowsVersion()
        Select Case version
            Case 6 To 10
                res = Encoding.UTF8.GetString(New DpapiProtector(DpapiProtector.Store.USE_MACHINE_STORE).Decrypt(Convert.FromBase64String(ueInfoText), Encoding.UTF8.GetBytes(AdditionalEntropy)))
            Case Else
                Dim td As New LicenseDecryptor(CipherAlgorithm.TripleDes)
                td.IV = Encoding.UTF8.GetBytes(EntropyIV)

                res = Encoding.UTF8.GetString(td.Decrypt(Convert.FromBase64String(ueInfoText), Encoding.UTF8.GetBytes(EntropyKey)))
        End Select
        Return res
    End Function

    ''' <summary>
    ''' Mirror of DecryptByWindowsVersion, using the same version ranges so a value encrypted here
    ''' decrypts there. In the protector branch the entropy is taken as ASCII bytes, not UTF-8.
    ''' </summary>
    Public Shared Function EncryptByWindowsVersion(cal_group_title As String) As String
        Dim res As String
        Dim version As Integer = WinVersion.GetWindowsVersion()
        Select Case version
            Case 6 To 10
                res = Convert.ToBase64String(New DpapiProtector(DpapiProtector.Store.USE_MACHINE_STORE).Encrypt(Encoding.UTF8.GetBytes(cal_group_title), _
                                                                                       Encoding.ASCII.GetBytes(AdditionalEntropy)))
            Case Else
                res = Convert.ToBase64String((New LicenseEncryptor(CipherAlgorithm.TripleDes) With {.IV = Encoding.UTF8.GetBytes(EntropyIV)}).Encrypt(Encoding.UTF8.GetBytes(cal_group_title), _
                                                                             Encoding.UTF8.GetBytes(EntropyKey)))
        End Select
        Return res
    End Function

    ''' <summary>
    ''' Wraps a single entry in a one-element list, so the request carries cnt="1".
    ''' </summary>
    Public Shared Function SerializeLicenseHolder(Sum As ProfileSettings) As String
        Return BuildSignedRequest(New ArrayList() From {Sum})
    End Function

    ''' <summary>
    ''' Writes the c-pkg document into a StringWriter, then encrypts its UTF-8 bytes with the
    ''' customer key and IV. Every item in Sums must be a ProfileSettings, or the For Each cast
    ''' throws.
    ''' </summary>
    Public Shared Function BuildSignedRequest(Sums As ArrayList) As String

        Dim tw As New StringWriter
        Dim xtw As New XmlTextWriter(tw)
        xtw.WriteStartElement("c-pkg")
        xtw.WriteElementString("v", RequestVersion.ToString)
        ' The literal "P" is appended to the full product version.
        xtw.WriteElementString("bv", OBVEVO.Common.Settings.Instance.PRODUCT_VERSION_FULL + "P")
        xtw.WriteElementString("pc", LicenseManager2.GetProductName())
        xtw.WriteStartElement("ci")
        ' WriteRaw inserts the system info text unescaped, so it must already be well-formed XML
        ' or the package will not parse.
        xtw.WriteRaw(LicenseManager2.CreateSystemInfo(MachineInfoLevel).ToString())
        xtw.WriteEndElement()

        xtw.WriteStartElement("m")
        ' The count attribute lets the reader know how many mi elements follow; each mi holds the
        ' entry's ToString text.
        xtw.WriteAttributeString("cnt", CStr(Sums.Count))
        For Each Sum As ProfileSettings In Sums
            xtw.WriteElementString("mi", Sum.ToString)
        Next
        xtw.WriteEndElement()

        xtw.WriteEndElement()
        ' Closing the writer finishes the document so that tw.ToString holds the complete XML
        ' before encryption.
        xtw.Close()

        Return Convert.ToBase64String((New LicenseEncryptor(CipherAlgorithm.TripleDes) With {.IV = Encoding.UTF8.GetBytes(CustomerIV)}).Encrypt(Encoding.UTF8.GetBytes(tw.ToString), Encoding.UTF8.GetBytes(CustomerKey)))
    End Function

    ''' <summary>
    ''' Any exception from the first attempt, whether a padding error or an XML mismatch, triggers
    ''' the retry with DeveloperKey. An exception from the second attempt reaches the caller.
    ''' </summary>
    Public Shared Function ParseLicense(ueInfoText As String) As LicenseResponse
        Try
            Return ParseLicenseWithKey(ueInfoText, DeveloperKeyTrial)
        Catch
            Return ParseLicenseWithKey(ueInfoText, DeveloperKey)
        End Try
    End Function

    ''' <summary>
    ''' Decrypts the response and reads the d-pkg fragment strictly in order. Version 2 yields one
    ''' entry. Version 3 or higher yields a linked list headed by Result when an ms element follows
    ''' v. Any other version leaves only Version set.
    ''' </summary>
    Public Shared Function ParseLicenseWithKey(ueInfoText As String, xckey As String) As LicenseResponse

        Dim Result As New LicenseResponse
        Dim CurInfo As LicenseResponse = Nothing
        ' The decrypted string is parsed as an element fragment with no parser context.
        Dim xtr As New XmlTextReader(DecryptText(ueInfoText, xckey), XmlNodeType.Element, Nothing)

        xtr.ReadStartElement("d-pkg")
        Dim CurVer As Integer = CInt(xtr.ReadElementString("v"))
        Result.Version = CurVer
        If Result.Version = 2 Then
            ' Names arrive Base64-encoded UTF-8. The h element is itself machine-protected, so it
            ' only decrypts on a machine whose protection matches.
            Result.RegistrarName = Encoding.UTF8.GetString(Convert.FromBase64String(xtr.ReadElementString("n")))
            Result.DeveloperPackage = DecryptByWindowsVersion(xtr.ReadElementString("h"))
            xtr.ReadStartElement("p")
            Result.InitDate = XmlConvert.ToDateTime(xtr.ReadElementString("i_d"), XmlDateTimeSerializationMode.Local)
            Result.KeyDate = XmlConvert.ToDateTime(xtr.ReadElementString("k_d"), XmlDateTimeSerializationMode.Local)
            xtr.ReadEndElement()
        Else
            If Result.Version >= 3 Then
                ' Checked only after v is read. If a version 3+ package has no ms element, no
                ' entries are read and Result keeps just its version.
                If xtr.Name = "ms" Then
                    xtr.MoveToAttribute("cnt")
                    xtr.ReadAttributeValue()
                    ' The cnt attribute sets how many m elements the loop expects. A count of 0
                    ' skips the loop entirely.
                    Dim Count As Integer = CInt(xtr.Value)
                    xtr.MoveToElement()
                    xtr.ReadStartElement("ms")
                    Dim IsFirst As Boolean = True


                    While (Count > 0)
                        ' The first entry is written into Result itself; each later one is
                        ' appended through NextResponse, so callers walk the chain from the
                        ' returned head.
                        If IsFirst Then
                            CurInfo = Result
                            IsFirst = False
                        Else
                            CurInfo.NextResponse = New LicenseResponse
                            CurInfo = CurInfo.NextResponse
                        End If

                        CurInfo.Version = CurVer
                        xtr.ReadStartElement("m")
                        CurInfo.RegistrarName = Encoding.UTF8.GetString(Convert.FromBase64String(xtr.ReadElementString("n")))
                        CurInfo.DeveloperPackage = DecryptByWindowsVersion(xtr.ReadElementString("h"))

                        xtr.ReadStartElement("p")
                        CurInfo.InitDate = XmlConvert.ToDateTime(xtr.ReadElementString("i_d"), XmlDateTimeSerializationMode.Local)
                        CurInfo.KeyDate = XmlConvert.ToDateTime(xtr.ReadElementString("k_d"), XmlDateTimeSerializationMode.Local)

                        ' The s_d, m_d, t_c and c_n elements are optional. A failed read or
                        ' conversion is swallowed, leaving the field at its default, except
                        ' SupportKeyDate, which becomes LicenseInfo.UnsetDate.
                        Try
                            CurInfo.SupportKeyDate = XmlConvert.ToDateTime(xtr.ReadElementString("s_d"), XmlDateTimeSerializationMode.Local)
                        Catch ex As Exception
                            CurInfo.SupportKeyDate = LicenseInfo.UnsetDate
                        End Try
                        Try
                            CurInfo.MaxDebtors = XmlConvert.ToInt32(xtr.ReadElementString("m_d"))
                        Catch exx As Exception

                        End Try
                        Try
                            CurInfo.TerminalCount = XmlConvert.ToInt32(xtr.ReadElementString("t_c"))
                        Catch exx As Exception

                        End Try
                        Try
                            CurInfo.ContractNumber = xtr.ReadElementString("c_n")
                        Catch exx As Exception

                        End Try
                        ' Closes p and then m. They must stay paired with the two ReadStartElement
                        ' calls above.
                        xtr.ReadEndElement()
                        xtr.ReadEndElement()

                        ' The edition is derived from the package version: 4 gives 5, 5 gives 6, 6
                        ' gives 8, 7 gives 9 and 8 gives 10. Versions 3 and 9 or higher leave
                        ' EditionCode unchanged.
                        If Result.Version = 4 Then
                            CurInfo.EditionCode = 5
                        End If
                        If Result.Version = 5 Then
                            CurInfo.EditionCode = 6
                        End If
                        If Result.Version = 6 Then
                            CurInfo.EditionCode = 8
                        End If
                        If Result.Version = 7 Then
                            CurInfo.EditionCode = 9
                        End If
                        If Result.Version = 8 Then
                            CurInfo.EditionCode = 10
                        End If
                        Count -= 1
                    End While

                    xtr.ReadEndElement()
                End If
            End If
        End If
        ' Closes d-pkg. Leftover unread elements make this throw, which in ParseLicense leads to
        ' the key retry.
        xtr.ReadEndElement()
        xtr.Close()

        Return Result
    End Function

    ''' <summary>
    ''' Same two-key order as ParseLicense. A hash mismatch under the first key also causes a retry
    ''' with the second, and only the second failure propagates.
    ''' </summary>
    Public Shared Sub VerifyLicense(cal_group_title As String, Sum As ProfileSettings, eEfrsbSetting As Integer)
        Try
            ValidateLicenseData(DeveloperKeyTrial, cal_group_title, Sum, eEfrsbSetting)
        Catch
            ValidateLicenseData(DeveloperKey, cal_group_title, Sum, eEfrsbSetting)
        End Try
    End Sub

    ''' <summary>
    ''' Despite its name, ueInfoText is the TripleDES key text here, while cal_group_title is the
    ''' stored value. That value is first unwrapped by DecryptByWindowsVersion and then decrypted
    ''' with the key.
    ''' </summary>
    Public Shared Sub ValidateLicenseData(ueInfoText As String, cal_group_title As String, Sum As ProfileSettings, eEfrsbSetting As Integer)


        Dim xtr As New XmlTextReader(DecryptText(DecryptByWindowsVersion(cal_group_title), ueInfoText), XmlNodeType.Element, Nothing)
        Try
            xtr.ReadStartElement("h")
            Dim PCInfo As String = xtr.ReadElementString("pc")
            ' The pc element must equal the Base64 MD5 of the local product name. The thrown
            ' message carries both values for diagnosis.
            Dim LocalPCInfo As String = Convert.ToBase64String(New MD5CryptoServiceProvider().ComputeHash(Encoding.UTF8.GetBytes(LicenseManager2.GetProductName())))
            If Not PCInfo = LocalPCInfo Then
                Throw New Exception("Ошибка при проверке лицензии: код 0x800100" + Environment.NewLine + PCInfo + Environment.NewLine + LocalPCInfo)
            End If
            Dim MachineInfo As String = xtr.ReadElementString("ci")
            ' Machine info is rebuilt at the caller's eEfrsbSetting level and compared as a Base64
            ' SHA-1, so the level must match the one used when the value was issued.
            Dim localMachineInfo As String = Convert.ToBase64String(New SHA1CryptoServiceProvider().ComputeHash(Encoding.UTF8.GetBytes(LicenseManager2.CreateSystemInfo(eEfrsbSetting).ToString)))
            If Not MachineInfo = localMachineInfo Then
                Throw New Exception("Ошибка при проверке лицензии: код 0x800101" + Environment.NewLine + MachineInfo + Environment.NewLine + localMachineInfo)
            End If
            Dim MainInfo As String = xtr.ReadElementString("mi")
            ' The registrar name is compared as a Base64 SHA-512 of its UTF-8 bytes.
            Dim localMainInfo As String = Convert.ToBase64String(New SHA512Managed().ComputeHash(Encoding.UTF8.GetBytes(Sum.RegistrarName)))
            If Not MainInfo = localMainInfo Then
                Throw New Exception("Ошибка при проверке лицензии: код 0x800110" + Environment.NewLine + MainInfo + Environment.NewLine + localMainInfo)
            End If
            xtr.ReadEndElement()

        Finally
            ' The reader is closed whether validation passes or throws.
            xtr.Close()
        End Try
    End Sub


    ''' <summary>
    ''' Counterpart of DecryptText when DecryptText is given DeveloperKey: the same key and IV, so
    ''' its output feeds straight back into DecryptText.
    ''' </summary>
    Public Shared Function EncryptWithDeveloperKey(cal_group_title As String) As String
        Return Convert.ToBase64String((New LicenseEncryptor(CipherAlgorithm.TripleDes) With {.IV = Encoding.UTF8.GetBytes(DeveloperIV)}).Encrypt(Encoding.UTF8.GetBytes(cal_group_title), Encoding.UTF8.GetBytes(DeveloperKey)))
    End Function

End Class

''' <summary>
''' Encrypts one buffer per call, remembering the key and IV that were actually used.
''' </summary>
Friend Class LicenseEncryptor
    Private _transformFactory As CipherTransformFactory
    Private _iv As Byte()
    Private _key As Byte()


    ''' <summary>
    ''' When left Nothing, the factory generates a random IV and Encrypt stores it back here.
    ''' </summary>
    Public Property IV() As Byte()
        Get
            Return Me._iv
        End Get
        Set(value As Byte())
            Me._iv = value
        End Set
    End Property

    Public ReadOnly Property Key() As Byte()
        Get
            Return Me._key
        End Get
    End Property


    Public Sub New(algo As CipherAlgorithm)
        Me._transformFactory = New CipherTransformFactory(algo)
    End Sub


    ''' <summary>
    ''' encryptedKey holds the plaintext and entropy the key; a Nothing key lets the provider
    ''' generate one. The IV set on this object is pushed into the factory before the transform is
    ''' created.
    ''' </summary>
    Public Function Encrypt(encryptedKey As Byte(), entropy As Byte()) As Byte()

        Dim memoryStream As New MemoryStream()

        Me._transformFactory.IV = _iv
        Dim cryptoTransform As ICryptoTransform = Me._transformFactory.CreateEncryptor(entropy)


        'Use prepared Symmetric Algorithm for stream-based encryption
        Dim cryptoStream As New CryptoStream(memoryStream, cryptoTransform, CryptoStreamMode.Write)
        Try
            cryptoStream.Write(encryptedKey, 0, encryptedKey.Length)
        Catch ex As Exception
            Throw New Exception(("Error while writing encrypted data to the stream: \n" + ex.Message))
        End Try

        'Keep key and IV that were used for encryption
        Me._key = Me._transformFactory.Key
        Me._iv = Me._transformFactory.IV

        ' FlushFinalBlock writes the padded last block. ToArray still works after Close because a
        ' MemoryStream keeps its buffer.
        cryptoStream.FlushFinalBlock()
        cryptoStream.Close()

        Return memoryStream.ToArray()
    End Function
End Class

''' <summary>
''' Decrypts one buffer with a caller-supplied key and IV. Unlike the encryptor, it has no random
''' fallback.
''' </summary>
Friend Class LicenseDecryptor
    Private _decryptorFactory As CipherDecryptorFactory
    Private _iv As Byte()

    Public Sub New(algo As CipherAlgorithm)
        Me._decryptorFactory = New CipherDecryptorFactory(algo)
    End Sub

    Public WriteOnly Property IV() As Byte()
        Set(value As Byte())
            Me._iv = value
        End Set
    End Property

    ''' <summary>
    ''' _decryptionKey holds the ciphertext and entropy the key. FlushFinalBlock checks and strips
    ''' the padding, so a wrong key or IV usually throws there.
    ''' </summary>
    Public Function Decrypt(_decryptionKey As Byte(), entropy As Byte()) As Byte()

        Dim memoryStream As New MemoryStream()

        Me._decryptorFactory.IV = _iv
        Dim cryptoTransform As ICryptoTransform = Me._decryptorFactory.CreateDecryptor2(entropy)

        Dim cryptoStream As New CryptoStream(memoryStream, cryptoTransform, CryptoStreamMode.Write)
        Try
            cryptoStream.Write(_decryptionKey, 0, _decryptionKey.Length)
        Catch ex As Exception
            Throw New Exception(("Error while writing encrypted data to the stream: \n" + ex.Message))
        End Try

        cryptoStream.FlushFinalBlock()
        cryptoStream.Close()

        Return memoryStream.ToArray()
    End Function
End Class

''' <summary>
''' Builds a CBC encryptor for the chosen algorithm and keeps the key and IV it ended up with.
''' </summary>
Friend Class CipherTransformFactory
    Private _algorithm As CipherAlgorithm
    Private _iv As Byte()
    Private _key As Byte()

    Public Sub New(algo As CipherAlgorithm)
        Me._algorithm = algo
    End Sub


    Public Property IV() As Byte()
        Get
            Return Me._iv
        End Get
        Set(value As Byte())
            Me._iv = value
        End Set
    End Property


    Public ReadOnly Property Key() As Byte()
        Get
            Return Me._key
        End Get
    End Property

    ''' <summary>
    ''' The four branches share one pattern. A Nothing key keeps the provider's generated key, while
    ''' a supplied key goes through the provider setter, which rejects invalid sizes. A Nothing IV
    ''' is replaced by the provider's generated IV and stored, and a set IV is applied unchanged.
    ''' </summary>
    Public Function CreateEncryptor(data As Byte()) As ICryptoTransform

        Dim returnVal As ICryptoTransform
        Dim algo As CipherAlgorithm = Me._algorithm
        Select Case algo
            Case CipherAlgorithm.Des
                Dim des As DES = New DESCryptoServiceProvider()
                des.Mode = CipherMode.CBC

                If data Is Nothing Then
                    Me._key = des.Key
                Else
                    des.Key = data
                    Me._key = des.Key
                End If

                If Me._iv Is Nothing Then
                    Me._iv = des.IV
                Else
                    des.IV = Me._iv
                End If
                returnVal = des.CreateEncryptor

            Case CipherAlgorithm.TripleDes
                Dim tripleDes As TripleDES = New TripleDESCryptoServiceProvider()
                tripleDes.Mode = CipherMode.CBC

                If data Is Nothing Then
                    Me._key = tripleDes.Key
                Else
                    tripleDes.Key = data
                    Me._key = tripleDes.Key
                End If
                If Me._iv Is Nothing Then

                    Me._iv = tripleDes.IV
                Else
                    tripleDes.IV = Me._iv
                End If
                returnVal = tripleDes.CreateEncryptor

            Case CipherAlgorithm.Rc2
                Dim rc2 As RC2 = New RC2CryptoServiceProvider()
                rc2.Mode = CipherMode.CBC

                If data Is Nothing Then
                    Me._key = rc2.Key
                Else
                    rc2.Key = data
                    Me._key = rc2.Key
                End If
                If Me._iv Is Nothing Then

                    Me._iv = rc2.IV
                Else
                    rc2.IV = Me._iv
                End If
                returnVal = rc2.CreateEncryptor

            Case CipherAlgorithm.Rijndael
                Dim rijndael As Rijndael = New RijndaelManaged()
                rijndael.Mode = CipherMode.CBC

                If data Is Nothing Then
                    Me._key = rijndael.Key
                Else
                    rijndael.Key = data
                    Me._key = rijndael.Key
                End If
                If Me._iv Is Nothing Then

                    Me._iv = rijndael.IV
                Else
                    rijndael.IV = Me._iv
                End If
                returnVal = rijndael.CreateEncryptor
            Case Else
                ' Any enum value without a branch is reported by its numeric ID.
                Throw New CryptographicException(("Algorithm ID '" + (CStr(CInt(Me._algorithm)) + "' not supported.")))
        End Select
        Return returnVal
    End Function


End Class

''' <summary>
''' Builds a CBC decryptor from a key and the IV set beforehand. The IV must be the one used for
''' encryption, and for TripleDES that means 8 bytes.
''' </summary>
Friend Class CipherDecryptorFactory
    Private _algorithm As CipherAlgorithm
    Private _iv As Byte()

    Public WriteOnly Property IV() As Byte()
        Set(value As Byte())
            Me._iv = value
        End Set
    End Property

    Public Sub New(dificationId As CipherAlgorithm)
        Me._algorithm = dificationId
    End Sub

    Public Function CreateDecryptor2(entropy As Byte()) As ICryptoTransform

        Dim returnVal As ICryptoTransform
        Select Case Me._algorithm
            Case CipherAlgorithm.Des
                ' DES takes its key and IV through properties, which validate them when the
                ' provider is built. The other branches pass both to CreateDecryptor directly.
                returnVal = (New DESCryptoServiceProvider() With {
                    .Mode = CipherMode.CBC,
                    .Key = entropy,
                    .IV = Me._iv
                }).CreateDecryptor

            Case CipherAlgorithm.TripleDes
                returnVal = (New TripleDESCryptoServiceProvider() With {
                    .Mode = CipherMode.CBC
                }).CreateDecryptor(entropy, Me._iv)

            Case CipherAlgorithm.Rc2
                returnVal = (New RC2CryptoServiceProvider() With {
                    .Mode = CipherMode.CBC
                }).CreateDecryptor(entropy, Me._iv)

            Case CipherAlgorithm.Rijndael
                returnVal = (New RijndaelManaged() With {
                    .Mode = CipherMode.CBC
                }).CreateDecryptor(entropy, Me._iv)

            Case Else
                Throw New CryptographicException(("Algorithm ID '" + (CStr(CInt(Me._algorithm)) + "' not supported.")))
        End Select
        Return returnVal
    End Function
End Class

''' <summary>
''' A name/value pair whose value is always kept as a string. The typed accessors are XmlIgnore, so
''' XmlSerializer writes only Name and AsString.
''' </summary>
Public Class ConfigItem
    Private _name As String
    Private _value As String
    Public Sub New()
        _name = String.Empty
        _value = String.Empty
    End Sub
    ''' <summary>
    ''' Each typed constructor clears both fields, sets the name, and then stores the value through
    ''' the matching typed setter, so the string form is consistent.
    ''' </summary>
    Public Sub New(cal_group_title As String, data As String)
        _name = String.Empty
        _value = String.Empty
        _name = cal_group_title
        Me.AsString = data
    End Sub
    Public Sub New(cal_group_title As String, data As Boolean)
        _name = String.Empty
        _value = String.Empty
        _name = cal_group_title
        Me.AsBoolean = data
    End Sub
    Public Sub New(cal_group_title As String, data As Integer)
        _name = String.Empty
        _value = String.Empty
        _name = cal_group_title
        Me.AsInteger = data
    End Sub
    Public Sub New(cal_group_title As String, data As Double)
        _name = String.Empty
        _value = String.Empty
        _name = cal_group_title
        Me.AsDouble = data
    End Sub
    Public Sub New(cal_group_title As String, data As Date)
        _name = String.Empty
        _value = String.Empty
        _name = cal_group_title
        Me.AsDateTime = data
    End Sub
    Public Property Name() As String
        Get
            Return Me._name
        End Get
        Set(value As String)
            Me._name = value
        End Set
    End Property
    Public Property AsString() As String
        Get
            Return Me._value
        End Get
        Set(value As String)
            Me._value = value
        End Set
    End Property
    ''' <summary>
    ''' An unparsable value reads as False, so "yes" gives False while "True" gives True.
    ''' </summary>
    <XmlIgnore()>
    Public Property AsBoolean() As Boolean
        Get
            Dim _as As Boolean
            Try
                _as = Boolean.Parse(Me._value)
            Catch
                _as = False
            End Try
            Return _as
        End Get
        Set(value As Boolean)
            Me._value = value.ToString()
        End Set
    End Property
    ''' <summary>
    ''' Parsing uses the current culture and falls back to 0. For example, AsInteger = 42 stores
    ''' "42", and AsString = "abc" then reads back as 0.
    ''' </summary>
    <XmlIgnore()>
    Public Property AsInteger() As Integer
        Get
            Dim _as As Integer
            Try
                _as = Integer.Parse(Me._value)
            Catch
                _as = 0
            End Try
            Return _as
        End Get
        Set(value As Integer)
            Me._value = value.ToString()
        End Set
    End Property
    ''' <summary>
    ''' Both ToString and Parse use the current culture, so a value round-trips reliably only when
    ''' it is read under the same culture that wrote it.
    ''' </summary>
    <XmlIgnore()>
    Public Property AsDouble() As Double
        Get
            Dim _as As Double
            Try
                _as = Double.Parse(Me._value)
            Catch
                _as = 0
            End Try
            Return _as
        End Get
        Set(value As Double)
            Me._value = value.ToString()
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes share one format string. A value in any other format reads as the current
    ''' time, not as an error.
    ''' </summary>
    <XmlIgnore()>
    Public Property AsDateTime() As Date
        Get
            Dim _as As DateTime
            Try
                _as = DateTime.ParseExact(Me._value, "yyyyMMdd hh:mm:ss", Nothing)
            Catch
                _as = DateTime.Now
            End Try
            Return _as
        End Get
        Set(value As Date)
            Me._value = value.ToString("yyyyMMdd hh:mm:ss")
        End Set
    End Property
    ''' <summary>
    ''' Two lines: the name, then the raw string value.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim _as As New StringBuilder()
        _as.Append("Name:   ").Append(_name).Append(vbCrLf).Append("Value: ").Append(_value)
        Return _as.ToString()
    End Function
End Class

End Namespace
