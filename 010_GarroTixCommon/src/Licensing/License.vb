' Holds one license record and moves it between memory, an encrypted license file, a plain-text
' info file and the current user's registry. Both constructors fill the same private fields, the
' second by parsing XML through FromXml, and ToXml and FromXml are the only way the record is
' turned into text and back. Every file and registry read or write passes that XML through the
' TripleDES helper's Encrypt or Decrypt, and most persistence methods first compare a
' caller-supplied Guid with GetMagicGUID and do nothing when they differ. Register saves a
' re-dated Clone to the registry only after the username and serial match, and CompareWith checks
' such a registry copy against this instance field by field.
Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Imports System.Xml

Imports GarroTix.Orion.Core

Namespace Licensing
    ''' <summary>
    ''' GarroTix License file generator and validator
    ''' </summary>
    Public NotInheritable Class License
        ''' <summary>
        ''' The FIELD_ constants down to FIELD_VENDOR_INFO are XML element names shared by ToXml and
        ''' FromXml, so renaming one stops files and registry values already written from being read
        ''' back into that field.
        ''' </summary>
        Private Const FIELD_LICENSE_INFO As String = "LicenseInfo"
        Private Const FIELD_LICENSE_ID As String = "ID"
        Private Const FIELD_LICENSE_KEY As String = "Key"
        Private Const FIELD_LICENSE_MODE As String = "Mode"
        Private Const FIELD_LICENSE_PLATFORM As String = "Platform"
        Private Const FIELD_LICENSE_CREATION_DATE As String = "CreatedOn"
        Private Const FIELD_LICENSE_REGISTRATION_DATE As String = "RegisteredOn"
        Private Const FIELD_LICENSE_USER_MODE As String = "UserMode"
        Private Const FIELD_LICENSE_DURATION As String = "Duration"
        Private Const FIELD_LICENSE_CUSTOMER_NAME As String = "CustomerName"
        Private Const FIELD_PRODUCT_INFO As String = "ProductInfo"
        Private Const FIELD_VENDOR_INFO As String = "VendorInfo"
        ''' <summary>
        ''' Value names written under the caller's registry subkey. ReadFromRegistry reads back only
        ''' the license information value, while the others are written by SaveToRegistry alongside
        ''' it as readable text.
        ''' </summary>
        Private Const REGISTRY_KEY_LICENSE_TYPE As String = "License type"
        Private Const REGISTRY_KEY_LICENSE_MODE As String = "License mode"
        Private Const REGISTRY_KEY_PRODUCT_REGISTRATION_DATE As String = "Registration date"
        Private Const REGISTRY_KEY_PRODUCT_USERNAME As String = "Username"
        Private Const REGISTRY_KEY_PRODUCT_EDITION As String = "Product edition"
        Private Const REGISTRY_KEY_PRODUCT_LICENSE As String = "License information"
        ''' <summary>
        ''' Labels, each ending in " = ", that PrepareLicenseInfo places before the product name,
        ''' customer name and grouped serial key in the plain-text info file.
        ''' </summary>
        Private Const FIELD_PRODUCT_NAME As String = "Product name = "
        Private Const FIELD_USERNAME As String = "Username = "
        Private Const FIELD_SERIAL_KEY As String = "Serial key = "

        Private Const DEFAULT_LICENSE_USER_MODE As LicenseUserModeEnum = LicenseUserModeEnum.Unlimited
        Private Const DEFAULT_LICENSE_DURATION As LicenseDurationEnum = LicenseDurationEnum.Unlimited
        Private Const DEFAULT_PRODUCT_LEVEL As ProductLevelEnum = ProductLevelEnum.TrialEdition
        Private Const DEFAULT_LICENSE_CUSTOMER_NAME As String = ""

        ''' <summary>
        ''' Appended by LicenseFilename and LicenseInfoFilename after the platform suffix, so the
        ''' encrypted file and the info file share one base name and differ only in extension.
        ''' </summary>
        Private Const FILENAME_EXTENSION_LICENSE As String = ".license"
        Private Const FILENAME_EXTENSION_LICENSE_INFO As String = ".licenseInfo"

        ''' <summary>
        ''' This value represent number of characters of the serial number
        ''' </summary>
        Private Const SERIAL_NUMBER_LENGTH As Integer = 24

        ''' <summary>
        ''' This value represent numer of parts into which the serial number is broken during serialization
        ''' </summary>
        Private Const SERIAL_NUMBER_PARTS As Integer = 4

        ''' <summary>
        ''' ToXml removes this text from the start of its output when the decoded stream begins with
        ''' it, so that FromXml and readers of the saved file see the XML starting directly.
        ''' </summary>
        Private Const STREAM_START_DELIMITER_ASCII As String = "???"

        ''' <summary>
        ''' Each field maps to one XML element of the same record. mvarProduct and mvarVendor are
        ''' parsed and written by their own objects' FromXml and ToXml, and this class only places
        ''' their XML inside its root element.
        ''' </summary>
        Private mvarLicenseID As String
        Private mvarLicenseKey As String
        Private mvarLicenseUserMode As LicenseUserModeEnum
        Private mvarLicenseDuration As LicenseDurationEnum
        Private mvarLicenseCreationDate, mvarLicenseRegistrationDate As DateTime
        Private mvarLicenseCustomerName As String
        Private mvarLicenseMode As LicenseModeEnum
        Private mvarLicensePlatform As LicensePlatformEnum
        Private mvarProduct As LicenseProductInfo
        Private mvarVendor As LicenseVendorInfo

        ''' <summary>
        ''' Set only through the Aka setter. When it is True, the UserMode and CustomerName
        ''' properties return fixed values, while ExpirationDate, IsRegistered, IsValid and ToXml
        ''' still read the stored fields.
        ''' </summary>
        Private IsItFree As Boolean = False

        ''' <summary>
        ''' Backing value for Aka. Only the value 1 switches IsItFree on; any other value switches
        ''' it off.
        ''' </summary>
        Private mAka As Integer = 0
        ''' <summary>
        ''' Stores every argument as given, with no range or length checks. Callers can use IsValid
        ''' afterwards to check the key length, the enum ranges and the product and vendor objects.
        ''' </summary>
        Public Sub New(ByVal LicenseID As String, ByVal Key As String, ByVal LicenseMode As LicenseModeEnum, ByVal LicensePlatform As LicensePlatformEnum, ByVal UserMode As LicenseUserModeEnum, ByVal Duration As LicenseDurationEnum, ByVal CustomerName As String, ByVal CreationDate As DateTime, ByVal RegistrationDate As DateTime, ByVal ProductInfo As LicenseProductInfo, ByVal VendorInfo As LicenseVendorInfo)
            Me.mvarLicenseID = LicenseID
            Me.mvarLicenseKey = Key
            Me.mvarLicenseMode = LicenseMode
            Me.mvarLicensePlatform = LicensePlatform
            Me.mvarLicenseCreationDate = CreationDate
            Me.mvarLicenseRegistrationDate = RegistrationDate
            Me.mvarLicenseUserMode = UserMode
            Me.mvarLicenseDuration = Duration
            Me.mvarLicenseCustomerName = CustomerName
            Me.mvarProduct = ProductInfo
            Me.mvarVendor = VendorInfo
        End Sub
        ''' <summary>
        ''' Creates the product and vendor objects before parsing because FromXml hands their nested
        ''' elements to them. Fields whose elements are missing keep their default values, and
        ''' FromXml's Boolean result is not returned, so this constructor cannot report unreadable
        ''' XML.
        ''' </summary>
        Public Sub New(ByVal XmlString As String)
            Me.mvarProduct = New LicenseProductInfo
            Me.mvarVendor = New LicenseVendorInfo
            Me.FromXml(XmlString)
        End Sub
        Public ReadOnly Property LicenseID() As String
            Get
                Return Me.mvarLicenseID
            End Get
        End Property

        Public ReadOnly Property Key() As String
            Get
                Return Me.mvarLicenseKey
            End Get
        End Property

        ''' <summary>
        ''' Reports Unlimited while the free flag is set, regardless of the stored mode; Clone reads
        ''' this property, so the free mode is carried into any registry copy.
        ''' </summary>
        Public ReadOnly Property UserMode() As LicenseUserModeEnum
            Get
                If IsItFree Then
                    Return LicenseUserModeEnum.Unlimited
                Else
                    Return Me.mvarLicenseUserMode
                End If
            End Get
        End Property

        ''' <summary>
        ''' The setter re-derives IsItFree on every assignment. For example, setting 1 makes
        ''' UserMode return Unlimited, and then setting 2 restores the stored mode.
        ''' </summary>
        Public Property Aka() As Integer
            Get
                Return mAka
            End Get
            Set(ByVal Value As Integer)
                mAka = Value
                If mAka = 1 Then IsItFree = True Else IsItFree = False
            End Set
        End Property

        Public ReadOnly Property LicenseMode() As LicenseModeEnum
            Get
                Return Me.mvarLicenseMode
            End Get
        End Property

        Public ReadOnly Property LicensePlatform() As LicensePlatformEnum
            Get
                Return Me.mvarLicensePlatform
            End Get
        End Property

        Public ReadOnly Property Duration() As LicenseDurationEnum
            Get
                Return Me.mvarLicenseDuration
            End Get
        End Property

        Public ReadOnly Property CreationDate() As DateTime
            Get
                Return Me.mvarLicenseCreationDate
            End Get
        End Property

        Public ReadOnly Property RegistrationDate() As DateTime
            Get
                Return Me.mvarLicenseRegistrationDate
            End Get
        End Property

        ''' <summary>
        ''' Counts the licensed period from the registration date, not the creation date. It reads
        ''' the stored user mode, so the free flag does not change the result.
        ''' </summary>
        Public ReadOnly Property ExpirationDate() As DateTime
            Get
                Dim Res As DateTime
                Dim ex As Exception

                Try

                    Select Case Me.mvarLicenseUserMode
                        Case LicenseUserModeEnum.Trial, LicenseUserModeEnum.TimeLimited
                            ' Each duration adds its number of days to the registration date; for
                            ' example, Days_45 adds 45 days. Unlimited duration and the Unlimited
                            ' user mode both return the same fixed far-future date, and any
                            ' combination no Case covers returns DateTime's default value.
                            Select Case Me.mvarLicenseDuration
                                Case LicenseDurationEnum.Days_15
                                    Res = DateAdd(DateInterval.Day, 15, Me.mvarLicenseRegistrationDate)
                                Case LicenseDurationEnum.Days_30
                                    Res = DateAdd(DateInterval.Day, 30, Me.mvarLicenseRegistrationDate)
                                Case LicenseDurationEnum.Days_45
                                    Res = DateAdd(DateInterval.Day, 45, Me.mvarLicenseRegistrationDate)
                                Case LicenseDurationEnum.Days_60
                                    Res = DateAdd(DateInterval.Day, 60, Me.mvarLicenseRegistrationDate)
                                Case LicenseDurationEnum.Days_90
                                    Res = DateAdd(DateInterval.Day, 90, Me.mvarLicenseRegistrationDate)
                                Case LicenseDurationEnum.Days_180
                                    Res = DateAdd(DateInterval.Day, 180, Me.mvarLicenseRegistrationDate)
                                Case LicenseDurationEnum.Unlimited
                                    Res = New Date(2049, 12, 31)
                            End Select
                        Case LicenseUserModeEnum.Unlimited
                            Res = New Date(2049, 12, 31)
                    End Select

                Catch ex
                    ' An exception is shown to the user in a modal message box, and the property
                    ' then returns Res as it stood, which is the default DateTime if nothing had
                    ' been assigned.
                    MessageBox.Show("Expiration Date Error" & vbNewLine & ex.Message, "CubePlayer Licensing", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

                Return Res
            End Get
        End Property

        Public ReadOnly Property CustomerName() As String
            Get
                If IsItFree Then
                    Return "GarroTix Free Standard License"
                Else
                    Return Me.mvarLicenseCustomerName
                End If
            End Get
        End Property

        Public ReadOnly Property ProductInfo() As LicenseProductInfo
            Get
                Return Me.mvarProduct
            End Get
        End Property

        Public ReadOnly Property VendorInfo() As LicenseVendorInfo
            Get
                Return Me.mvarVendor
            End Get
        End Property

        ''' <summary>
        ''' The registration date compared here acts as a "never registered" marker. Any other date
        ''' counts as registered only when the stored customer name is also non-empty.
        ''' </summary>
        Public ReadOnly Property IsRegistered() As Boolean
            Get
                If Me.mvarLicenseRegistrationDate = New DateTime(1900, 1, 1) Then
                    Return False
                Else
                    Return (Me.mvarLicenseCustomerName.Length > 0)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Uses the non-short-circuiting And, so every check runs even after one has failed. The 0
        ''' to 2 and 0 to 6 bounds match the numeric values of LicenseUserModeEnum and
        ''' LicenseDurationEnum, and the key must be exactly SERIAL_NUMBER_LENGTH characters long,
        ''' which is the length GenerateKey produces.
        ''' </summary>
        Public ReadOnly Property IsValid() As Boolean
            Get
                Dim Res As Boolean

                Res = (Me.mvarLicenseID.Length > 0)
                Res = Res And (Me.mvarLicenseKey.Length = SERIAL_NUMBER_LENGTH)
                Res = Res And (Me.mvarLicenseUserMode >= 0 And Me.mvarLicenseUserMode <= 2)
                Res = Res And (Me.mvarLicenseDuration >= 0 And Me.mvarLicenseDuration <= 6)
                Res = Res And (Me.mvarLicenseCustomerName.Trim().Length > 0)
                Res = Res And (Me.mvarProduct.IsValid)
                Res = Res And (Me.mvarVendor.IsValid)

                Return Res
            End Get
        End Property

        ''' <summary>
        ''' For example, ID "ABC" on Platform64Bit gives "ABC (64-bit).license". Any platform value
        ''' other than Platform32Bit gets the 64-bit suffix.
        ''' </summary>
        Public ReadOnly Property LicenseFilename() As String
            Get
                If Me.LicensePlatform = LicensePlatformEnum.Platform32Bit Then
                    Return LicenseID & " (32-bit)" & FILENAME_EXTENSION_LICENSE
                Else
                    Return LicenseID & " (64-bit)" & FILENAME_EXTENSION_LICENSE
                End If
            End Get
        End Property

        ''' <summary>
        ''' Uses the same base name as LicenseFilename, so SaveToFile places the two files side by
        ''' side and they differ only in extension.
        ''' </summary>
        Public ReadOnly Property LicenseInfoFilename() As String
            Get
                If Me.LicensePlatform = LicensePlatformEnum.Platform32Bit Then
                    Return LicenseID & " (32-bit)" & FILENAME_EXTENSION_LICENSE_INFO
                Else
                    Return LicenseID & " (64-bit)" & FILENAME_EXTENSION_LICENSE_INFO
                End If
            End Get
        End Property

        ''' <summary>
        ''' Loads this instance from an encrypted license file: the file is read, decrypted and
        ''' parsed only when the Guid matches. Returns True only if all three steps succeed, and
        ''' fields FromXml set before a failure keep their new values.
        ''' </summary>
        Public Function ReadFromFile(ByVal Filename As String, ByVal MagicGUID As Guid) As Boolean
            Dim Res As Boolean = False
            Dim ErrMsg As String = ""
            Dim XML As String = ""
            Dim D3EX As New TripleDES

            If MagicGUID.Equals(GetMagicGUID()) Then
                ' FileHelper reports failure through ErrMsg rather than an exception, so the empty
                ' ErrMsg check and the non-empty content check together gate decryption.
                XML = FileHelper.ReadFile(Filename, ErrMsg)
                If ErrMsg = "" And XML.Length > 0 Then
                    XML = D3EX.Decrypt(XML, ErrMsg)
                    If ErrMsg = "" Then
                        If Me.FromXml(XML) Then
                            Res = True
                        End If
                    End If
                End If
            End If

            Return Res
        End Function

        ''' <summary>
        ''' Creates the folder if needed, writes the encrypted XML to LicenseFilename, then writes
        ''' the unencrypted summary to LicenseInfoFilename. The result reflects the second write
        ''' whenever the first succeeded, and the info file is written only after the license file.
        ''' </summary>
        Public Function SaveToFile(ByVal FolderName As String, ByVal MagicGUID As Guid) As Boolean
            Dim Res As Boolean = False
            Dim ErrMsg As String = ""
            Dim Filename As String
            Dim D3EX As TripleDES
            Dim XML As String = ""
            Dim DirInfo As New DirectoryInfo(FolderName)

            If Not DirInfo.Exists Then
                DirInfo.Create()
            End If
            If DirInfo.Exists Then
                ' Both branches build the same path, because the platform suffix already comes
                ' from LicenseFilename.
                If Me.LicensePlatform = LicensePlatformEnum.Platform32Bit Then
                    Filename = (FolderName & "\" & Me.LicenseFilename)
                Else
                    Filename = (FolderName & "\" & Me.LicenseFilename)
                End If
                D3EX = New TripleDES

                If MagicGUID.Equals(Me.GetMagicGUID()) Then
                    ' True asks ToXml to include the XML declaration, so the decrypted file is a
                    ' complete document for FromXml.
                    XML = Me.ToXml(True)
                    If XML.Length > 0 Then
                        XML = D3EX.Encrypt(XML, ErrMsg)
                        If ErrMsg = "" Then
                            Res = FileHelper.WriteFile(Filename, XML, ErrMsg)
                            If Res Then
                                If Me.LicensePlatform = LicensePlatformEnum.Platform32Bit Then
                                    Filename = (FolderName & "\" & Me.LicenseInfoFilename)
                                Else
                                    Filename = (FolderName & "\" & Me.LicenseInfoFilename)
                                End If
                                ' The summary from PrepareLicenseInfo is written as plain text
                                ' without encryption, and its key grouping expects a 24-character
                                ' key.
                                Res = FileHelper.WriteFile(Filename, Me.PrepareLicenseInfo(), ErrMsg)
                            End If
                        End If
                    End If
                End If
            End If
            DirInfo = Nothing

            Return Res
        End Function
        ''' <summary>
        ''' Opens the license dialog modally for this instance with the given image. Unlike
        ''' ShowLicenseInfoComplete, it does not check a Guid.
        ''' </summary>
        Public Sub ShowLicenseInfo(ByVal MyImage As System.Drawing.Image)
            Dim uiLicense As New LicenseInformation
            uiLicense.ctrlLicenseInfo.LicenceImage = MyImage
            uiLicense.License = Me
            uiLicense.ShowDialog()
        End Sub
        ''' <summary>
        ''' Shows the detailed dialog only when the Guid matches, and otherwise returns silently.
        ''' </summary>
        Public Sub ShowLicenseInfoComplete(ByVal MagicGUID As Guid)
            If MagicGUID.Equals(Me.GetMagicGUID) Then
                Dim uiLicense As New LicenseInformationComplete(Me)
                uiLicense.ShowDialog()
            End If
        End Sub

        ''' <summary>
        ''' Reads the encrypted value that SaveToRegistry writes last under the current user's hive
        ''' at the given subkey, then decrypts it and parses it into this instance. Returns False if
        ''' the Guid differs, the value is missing or empty, decryption reports an error, or parsing
        ''' fails.
        ''' </summary>
        Friend Function ReadFromRegistry(ByVal RegistrySubkey As String, ByVal MagicGUID As Guid) As Boolean
            Dim Res As Boolean = False
            Dim ErrMsg As String = ""
            Dim D3DX As TripleDES
            Dim XML As String = ""
            Dim RegistryValue As Object = Nothing

            D3DX = New TripleDES

            If MagicGUID.Equals(Me.GetMagicGUID) Then
                If RegistryHelper.ReadValue(Microsoft.Win32.Registry.CurrentUser, RegistrySubkey, REGISTRY_KEY_PRODUCT_LICENSE, RegistryValue) Then
                    XML = CStr(RegistryValue)
                    If XML.Length > 0 Then
                        XML = D3DX.Decrypt(XML, ErrMsg)
                        If ErrMsg = "" Then
                            If Me.FromXml(XML) Then
                                Res = True
                            End If
                        End If
                    End If
                End If
            End If

            Return Res
        End Function

        ''' <summary>
        ''' Checks the username first and the serial second, so a call with both wrong reports
        ''' BadUsername. ErrorCode is set on every path, and the return value is True only for
        ''' Success. Both comparisons use the properties, so with the free flag set the username
        ''' must equal the fixed free name.
        ''' </summary>
        Friend Function Register(ByVal Username As String, ByVal SerialKey As String, ByVal RegistrySubkey As String, ByRef ErrorCode As LicenseErrorEnum) As Boolean
            Dim ErrMsg As String = ""

            If Username = Me.CustomerName Then
                If SerialKey = Me.Key Then
                    ' Passes this instance's own Guid, so the check in SaveToRegistry always
                    ' passes from here. SaveToRegistry stores a Clone stamped with the current
                    ' time as its registration date.
                    If Me.SaveToRegistry(RegistrySubkey, Me.GetMagicGUID()) Then
                        ErrorCode = LicenseErrorEnum.Success
                    Else
                        ErrorCode = LicenseErrorEnum.RegistryError
                    End If
                Else
                    ErrorCode = LicenseErrorEnum.BadSerial
                End If
            Else
                ErrorCode = LicenseErrorEnum.BadUsername
            End If

            Return (ErrorCode = LicenseErrorEnum.Success)
        End Function

        ''' <summary>
        ''' An instance that is not registered returns True without deleting anything and leaves
        ''' ErrorCode at the caller's value. Otherwise the username and serial must match, in that
        ''' order, before the whole subkey is removed.
        ''' </summary>
        Friend Function Unregister(ByVal Username As String, ByVal SerialKey As String, ByVal RegistrySubkey As String, ByRef ErrorCode As LicenseErrorEnum) As Boolean
            Dim ErrMsg As String = ""
            Dim Res As Boolean = False

            If Me.IsRegistered Then
                If Username = Me.CustomerName Then
                    If SerialKey = Me.Key Then
                        Res = Me.DeleteFromRegistry(RegistrySubkey)
                        If Res Then
                            ErrorCode = LicenseErrorEnum.Success
                        Else
                            ErrorCode = LicenseErrorEnum.RegistryError
                        End If
                    Else
                        ErrorCode = LicenseErrorEnum.BadSerial
                    End If
                Else
                    ErrorCode = LicenseErrorEnum.BadUsername
                End If
            Else
                Res = True
            End If

            Return Res
        End Function
        ''' <summary>
        ''' Succeeds only if the registry copy carries a registration date other than the marker and
        ''' counts as registered. It then matches this instance on identity, key, mode, platform,
        ''' duration, customer name and product fields. Registration dates are not compared with
        ''' each other, because Clone re-dates the copy when Register saves it.
        ''' </summary>
        Friend Function CompareWith(ByVal RegistryLicense As License) As Boolean
            Dim Res As Boolean = True

            Res = Res And (RegistryLicense.RegistrationDate <> New DateTime(1900, 1, 1))
            Res = Res And RegistryLicense.IsRegistered
            Res = Res And (RegistryLicense.LicenseID = Me.LicenseID)
            Res = Res And (RegistryLicense.CreationDate = Me.CreationDate)
            Res = Res And (RegistryLicense.Duration = Me.Duration)
            Res = Res And (RegistryLicense.CustomerName = Me.CustomerName)
            Res = Res And (RegistryLicense.LicenseMode = Me.LicenseMode)
            Res = Res And (RegistryLicense.LicensePlatform = Me.LicensePlatform)
            Res = Res And (RegistryLicense.Key = Me.Key)
            Res = Res And (RegistryLicense.ProductInfo.ProductID = Me.ProductInfo.ProductID)
            Res = Res And (RegistryLicense.ProductInfo.Name = Me.ProductInfo.Name)
            Res = Res And (RegistryLicense.ProductInfo.VersionString = Me.ProductInfo.VersionString)

            Return Res
        End Function

        ''' <summary>
        ''' Writes the root element and its fields in a fixed order, each enum as its integer value,
        ''' then splices in the product and vendor XML unchanged. The text is read back from the
        ''' memory stream in Finally.
        ''' </summary>
        Private Function ToXml(ByVal FullDocument As Boolean) As String
            Dim Res As String = ""
            Dim MemStream As New MemoryStream
            Dim XmlWriter As New XmlTextWriter(MemStream, Encoding.UTF8)

            ' Indentation affects layout only; FromXml reads elements by name and ignores the
            ' whitespace between them.
            XmlWriter.Formatting = Formatting.Indented
            XmlWriter.Indentation = 4

            Try
                If FullDocument Then
                    XmlWriter.WriteStartDocument()
                End If
                XmlWriter.WriteStartElement(FIELD_LICENSE_INFO)
                XmlWriter.WriteStartElement(FIELD_LICENSE_ID)
                XmlWriter.WriteValue(Me.mvarLicenseID)
                XmlWriter.WriteEndElement()
                XmlWriter.WriteStartElement(FIELD_LICENSE_KEY)
                XmlWriter.WriteValue(Me.mvarLicenseKey)
                XmlWriter.WriteEndElement()
                XmlWriter.WriteStartElement(FIELD_LICENSE_MODE)
                XmlWriter.WriteValue(CInt(Me.mvarLicenseMode))
                XmlWriter.WriteEndElement()
                XmlWriter.WriteStartElement(FIELD_LICENSE_PLATFORM)
                XmlWriter.WriteValue(CInt(Me.mvarLicensePlatform))
                XmlWriter.WriteEndElement()
                XmlWriter.WriteStartElement(FIELD_LICENSE_CREATION_DATE)
                XmlWriter.WriteValue(Me.mvarLicenseCreationDate)
                XmlWriter.WriteEndElement()
                XmlWriter.WriteStartElement(FIELD_LICENSE_REGISTRATION_DATE)
                XmlWriter.WriteValue(Me.mvarLicenseRegistrationDate)
                XmlWriter.WriteEndElement()
                XmlWriter.WriteStartElement(FIELD_LICENSE_USER_MODE)
                XmlWriter.WriteValue(CInt(Me.mvarLicenseUserMode))
                XmlWriter.WriteEndElement()
                XmlWriter.WriteStartElement(FIELD_LICENSE_DURATION)
                XmlWriter.WriteValue(CInt(Me.mvarLicenseDuration))
                XmlWriter.WriteEndElement()
                XmlWriter.WriteStartElement(FIELD_LICENSE_CUSTOMER_NAME)
                XmlWriter.WriteValue(Me.mvarLicenseCustomerName)
                XmlWriter.WriteEndElement()
                ' WriteRaw inserts the nested objects' text without escaping, so their ToXml
                ' output must already be well-formed for FromXml to parse the result.
                XmlWriter.WriteRaw(vbNewLine & Me.mvarProduct.ToXml())
                XmlWriter.WriteRaw(vbNewLine & Me.mvarVendor.ToXml() & vbNewLine)
                XmlWriter.WriteEndElement()
                If FullDocument Then
                    XmlWriter.WriteEndDocument()
                End If
                ' Flush pushes buffered output into MemStream before Finally reads its bytes;
                ' without it, the tail of the document could be missing from Res.
                XmlWriter.Flush()
            Catch ex As Exception
                Res = ("")

            Finally
                MemStream.Seek(0, SeekOrigin.Begin)

                ' The stream was written with Encoding.UTF8, and the next two steps remove a
                ' single leading marker that can precede the first "<" in the decoded text.
                Res = (Encoding.UTF8.GetString(MemStream.ToArray))

                XmlWriter.Close()
                XmlWriter = Nothing

                ' The delimiter is removed only when it sits at index 0; an occurrence further
                ' into the text is left in place.
                Dim br As Integer = Res.IndexOf(STREAM_START_DELIMITER_ASCII)
                If br = 0 Then
                    Res = Res.Substring(STREAM_START_DELIMITER_ASCII.Length)
                End If
                ' Decodes the raw stream bytes again rather than looking at Res. When the first
                ' character has code 63 and the second is "<", it removes one leading character
                ' from Res; otherwise Res is left as it is.
                Dim bom As Integer = If(Asc(Encoding.UTF8.GetChars(MemStream.ToArray())(0)) = 63 AndAlso
                    CStr(Encoding.UTF8.GetChars(MemStream.ToArray())(1)) = "<", 1, 0)
                If bom <> 0 Then
                    Res = Res.Substring(1)
                End If
            End Try

            Return Res
        End Function

        ''' <summary>
        ''' Walks the XML with a forward-only reader and assigns each known non-empty element to its
        ''' field, ignoring unknown elements. Any exception ends the walk and returns False, but the
        ''' fields already assigned keep their new values.
        ''' </summary>
        Private Function FromXml(ByRef XmlString As String) As Boolean
            Dim Res As Boolean = False
            Dim TextReader As System.IO.StringReader
            Dim CurrentElementName As String
            Dim ST As String = ""

            TextReader = New System.IO.StringReader(XmlString)

            Dim XMLReader As New System.Xml.XmlTextReader(TextReader)
            Try
                Do While XMLReader.Read()
                    If XMLReader.IsStartElement Then
                        If Not XMLReader.IsEmptyElement Then
                            CurrentElementName = XMLReader.Name
                            Select Case CurrentElementName
                                ' The root element needs no action here; the loop continues and
                                ' reaches its child elements.
                                Case FIELD_LICENSE_INFO
                                Case FIELD_LICENSE_ID
                                    ' ReadElementString consumes the whole element and moves the
                                    ' reader past it, so the next Read lands on the following
                                    ' sibling.
                                    Me.mvarLicenseID = XMLReader.ReadElementString(FIELD_LICENSE_ID)
                                Case FIELD_LICENSE_KEY
                                    Me.mvarLicenseKey = XMLReader.ReadElementString(FIELD_LICENSE_KEY)
                                Case FIELD_LICENSE_MODE
                                    ' The integer is cast to the enum without a range check, so an
                                    ' out-of-range value is stored as it is. IsValid rejects
                                    ' out-of-range user modes and durations but does not check
                                    ' this mode or the platform.
                                    Me.mvarLicenseMode = CType(XMLReader.ReadElementContentAsInt(FIELD_LICENSE_MODE, ""), LicenseModeEnum)
                                Case FIELD_LICENSE_PLATFORM
                                    Me.mvarLicensePlatform = CType(XMLReader.ReadElementContentAsInt(FIELD_LICENSE_PLATFORM, ""), LicensePlatformEnum)
                                Case FIELD_LICENSE_CREATION_DATE
                                    Me.mvarLicenseCreationDate = (XMLReader.ReadElementContentAsDateTime(FIELD_LICENSE_CREATION_DATE, ""))
                                Case FIELD_LICENSE_REGISTRATION_DATE
                                    Me.mvarLicenseRegistrationDate = (XMLReader.ReadElementContentAsDateTime(FIELD_LICENSE_REGISTRATION_DATE, ""))
                                Case FIELD_LICENSE_USER_MODE
                                    Me.mvarLicenseUserMode = CType(XMLReader.ReadElementContentAsInt(FIELD_LICENSE_USER_MODE, ""), LicenseUserModeEnum)
                                Case FIELD_LICENSE_DURATION
                                    Me.mvarLicenseDuration = CType(XMLReader.ReadElementContentAsInt(FIELD_LICENSE_DURATION, ""), LicenseDurationEnum)
                                Case FIELD_LICENSE_CUSTOMER_NAME
                                    Me.mvarLicenseCustomerName = XMLReader.ReadElementString(FIELD_LICENSE_CUSTOMER_NAME)
                                ' ReadOuterXml takes the whole subtree including its own tags, so
                                ' the product object receives a self-contained fragment to parse.
                                Case FIELD_PRODUCT_INFO
                                    ST = XMLReader.ReadOuterXml
                                    Me.mvarProduct.FromXml(ST)
                                Case FIELD_VENDOR_INFO
                                    ST = XMLReader.ReadOuterXml
                                    ' Rewrites the vendor fragment before it is parsed, replacing
                                    ' each case-insensitive occurrence of one fixed text with a
                                    ' longer fixed text. The vendor object therefore holds the
                                    ' rewritten values, not the stored ones.
                                    ST = Replace(ST, "garrotix.hr", "garrotix.hr support@helpdesk.example", , , CompareMethod.Text)
                                    Me.mvarVendor.FromXml(ST)
                            End Select
                        End If
                    End If
                Loop
                Res = True
            Catch ex As Exception
                Res = False
            Finally
                XMLReader = Nothing
                TextReader = Nothing
            End Try

            Return Res
        End Function

        ''' <summary>
        ''' Returns a value from 1 to MaxValue. It makes MaxValue non-negative, caps it at two
        ''' billion, and reduces eight cryptographic random bytes read as UInt64 modulo MaxValue
        ''' before adding 1. For example, MaxValue 35 gives remainders 0 to 34, so results run from
        ''' 1 to 35, and MaxValue 0 always gives 1.
        ''' </summary>
        Private Shadows Function GetRandomNumber(Optional ByVal MaxValue As Long = 2000000000) As Long
            Dim Res As Long
            Dim RandomBytes(7) As Byte

            MaxValue = System.Math.Abs(MaxValue)
            If MaxValue > 2000000000 Then MaxValue = 2000000000

            Using Generator As System.Security.Cryptography.RandomNumberGenerator = System.Security.Cryptography.RandomNumberGenerator.Create()
                Generator.GetBytes(RandomBytes)
            End Using
            If MaxValue > 0 Then
                Res = CLng(BitConverter.ToUInt64(RandomBytes, 0) Mod CULng(MaxValue)) + 1
            Else
                Res = 1
            End If

            If Res > MaxValue Then
                Res -= 1
            End If

            Return Res
        End Function

        ''' <summary>
        ''' Builds a 24-character key one character at a time from GetRandomNumber(35). Values 1 to
        ''' 9 become digits and 10 to 35 become letters A to Z, so the digit 0 never appears. For
        ''' example, draws of 7, 10 and 35 append "7", "A" and "Z".
        ''' </summary>
        Private Function GenerateKey() As String
            Dim Res As String = ""
            Dim Temp1 As String = ""
            Dim Counter As Long
            Dim RandomNumber As Long

            ' The count of 24 matches SERIAL_NUMBER_LENGTH, which IsValid checks and
            ' PrepareLicenseInfo splits into four groups of six, so these values must change
            ' together.
            For Counter = 1 To 24
                RandomNumber = GetRandomNumber(35)
                If RandomNumber <= 9 Then
                    Temp1 = CStr(RandomNumber)
                Else
                    Select Case RandomNumber
                        Case 10 To 35
                            Select Case RandomNumber
                                Case 10 : Temp1 = "A"
                                Case 11 : Temp1 = "B"
                                Case 12 : Temp1 = "C"
                                Case 13 : Temp1 = "D"
                                Case 14 : Temp1 = "E"
                                Case 15 : Temp1 = "F"
                                Case 16 : Temp1 = "G"
                                Case 17 : Temp1 = "H"
                                Case 18 : Temp1 = "I"
                                Case 19 : Temp1 = "J"
                                Case 20 : Temp1 = "K"
                                Case 21 : Temp1 = "L"
                                Case 22 : Temp1 = "M"
                                Case 23 : Temp1 = "N"
                                Case 24 : Temp1 = "O"
                                Case 25 : Temp1 = "P"
                                Case 26 : Temp1 = "Q"
                                Case 27 : Temp1 = "R"
                                Case 28 : Temp1 = "S"
                                Case 29 : Temp1 = "T"
                                Case 30 : Temp1 = "U"
                                Case 31 : Temp1 = "V"
                                Case 32 : Temp1 = "W"
                                Case 33 : Temp1 = "X"
                                Case 34 : Temp1 = "Y"
                                Case 35 : Temp1 = "Z"
                            End Select
                    End Select
                End If
                Res = (Res & Temp1)
            Next

            Return Res
        End Function

        ''' <summary>
        ''' Builds a fixed Guid from hard-coded character codes. Every call returns the same value,
        ''' and the persistence methods compare a caller's Guid with it.
        ''' </summary>
        Private Function GetMagicGUID() As System.Guid
            Dim CharValues(7) As Integer
            Dim P1(3), P2(3), P3(3), P4(11) As Integer
            Dim Counter As Integer
            Dim Res As String = ""
            Dim GuidResult As Guid

            CharValues(0) = &H30
            CharValues(1) = &H30
            CharValues(2) = &H30
            CharValues(3) = &H30
            CharValues(4) = &H30
            CharValues(5) = &H30
            CharValues(6) = &H30
            CharValues(7) = &H30
            P1(0) = &H30
            P1(1) = &H30
            P1(2) = &H30
            P1(3) = &H30
            P2(0) = &H30
            P2(1) = &H30
            P2(2) = &H30
            P2(3) = &H30
            P3(0) = &H30
            P3(1) = &H30
            P3(2) = &H30
            P3(3) = &H30
            P4(0) = &H30
            P4(1) = &H30
            P4(2) = &H30
            P4(3) = &H30
            P4(4) = &H30
            P4(5) = &H30
            P4(6) = &H30
            P4(7) = &H30
            P4(8) = &H30
            P4(9) = &H30
            P4(10) = &H30
            P4(11) = &H30

            ' Converts each code to a character and joins the groups with hyphens into the
            ' 8-4-4-4-12 layout that Guid's string constructor parses.
            For Counter = CharValues.GetLowerBound(0) To CharValues.GetUpperBound(0)
                Res &= CStr(Chr(CharValues(Counter)))
            Next
            Res &= "-"
            For Counter = P1.GetLowerBound(0) To P1.GetUpperBound(0)
                Res &= CStr(Chr(P1(Counter)))
            Next
            Res &= "-"
            For Counter = P2.GetLowerBound(0) To P2.GetUpperBound(0)
                Res &= CStr(Chr(P2(Counter)))
            Next
            Res &= "-"
            For Counter = P3.GetLowerBound(0) To P3.GetUpperBound(0)
                Res &= CStr(Chr(P3(Counter)))
            Next
            Res &= "-"
            For Counter = P4.GetLowerBound(0) To P4.GetUpperBound(0)
                Res &= CStr(Chr(P4(Counter)))
            Next

            GuidResult = New Guid(Res)

            Return GuidResult
        End Function
        ''' <summary>
        ''' Builds fresh product and vendor objects from the current values so that the copy does
        ''' not refer to this instance's objects. It reads UserMode and CustomerName through their
        ''' properties, so the free-flag values become real stored fields in the copy, and it
        ''' replaces the registration date with the current time.
        ''' </summary>
        Private Function Clone() As License

            Dim ProductInfo As New LicenseProductInfo(Me.mvarProduct.ProductID, Me.mvarProduct.Name, Me.mvarProduct.Description, Me.mvarProduct.VersionMajor, Me.mvarProduct.VersionMinor, Me.mvarProduct.Edition, Me.mvarProduct.Copyright, Me.mvarProduct.URL)
            Dim VendorInfo As New LicenseVendorInfo(Me.mvarVendor.Name, Me.mvarVendor.Address, Me.mvarVendor.URL)
            Return New License(Me.LicenseID, Me.Key, Me.LicenseMode, Me.LicensePlatform, Me.UserMode, Me.Duration, Me.CustomerName, Me.CreationDate, Now, ProductInfo, VendorInfo)
        End Function

        ''' <summary>
        ''' Encrypts the cloned record's XML first, then writes the descriptive values in order,
        ''' each only if every earlier write succeeded, and writes the encrypted license value last.
        ''' A user mode and duration pair with no Case below leaves Res False, so nothing is written
        ''' for it.
        ''' </summary>
        Private Function SaveToRegistry(ByVal RegistrySubkey As String, ByVal MagicGUID As Guid) As Boolean
            Dim CleanLicense As License
            Dim ErrorMessage As String = ""
            Dim Res As Boolean = False
            Dim Key As String = ""
            Dim EncryptionService As New TripleDES

            If MagicGUID.Equals(Me.GetMagicGUID()) Then
                CleanLicense = Me.Clone()

                Key = CleanLicense.ToXml(True)
                If Key.Length > 0 Then
                    Key = EncryptionService.Encrypt(Key, ErrorMessage)
                    If ErrorMessage = "" Then
                        Select Case CleanLicense.UserMode
                            Case LicenseUserModeEnum.Trial
                                Select Case CleanLicense.Duration
                                    Case LicenseDurationEnum.Days_15
                                        Res = WriteRegistryValue(RegistrySubkey, REGISTRY_KEY_LICENSE_TYPE, "Trial license (15 days)")
                                    Case LicenseDurationEnum.Days_30
                                        Res = WriteRegistryValue(RegistrySubkey, REGISTRY_KEY_LICENSE_TYPE, "Trial license (30 days)")
                                    Case LicenseDurationEnum.Days_45
                                        Res = WriteRegistryValue(RegistrySubkey, REGISTRY_KEY_LICENSE_TYPE, "Trial license (45 days)")
                                    Case LicenseDurationEnum.Days_60
                                        Res = WriteRegistryValue(RegistrySubkey, REGISTRY_KEY_LICENSE_TYPE, "Trial license (60 days)")
                                    Case LicenseDurationEnum.Days_90
                                        Res = WriteRegistryValue(RegistrySubkey, REGISTRY_KEY_LICENSE_TYPE, "Trial license (90 days)")
                                    Case LicenseDurationEnum.Days_180
                                        Res = WriteRegistryValue(RegistrySubkey, REGISTRY_KEY_LICENSE_TYPE, "Trial license (180 days)")
                                    Case LicenseDurationEnum.Unlimited
                                        Res = WriteRegistryValue(RegistrySubkey, REGISTRY_KEY_LICENSE_TYPE, "Trial license (unlimited)")
                                End Select
                            Case LicenseUserModeEnum.TimeLimited
                                Select Case CleanLicense.Duration
                                    Case LicenseDurationEnum.Days_15
                                        Res = WriteRegistryValue(RegistrySubkey, REGISTRY_KEY_LICENSE_TYPE, "Time limited license (15 days)")
                                    Case LicenseDurationEnum.Days_30
                                        Res = WriteRegistryValue(RegistrySubkey, REGISTRY_KEY_LICENSE_TYPE, "Time limited license (30 days)")
                                    Case LicenseDurationEnum.Days_45
                                        Res = WriteRegistryValue(RegistrySubkey, REGISTRY_KEY_LICENSE_TYPE, "Time limited license (45 days)")
                                    Case LicenseDurationEnum.Days_60
                                        Res = WriteRegistryValue(RegistrySubkey, REGISTRY_KEY_LICENSE_TYPE, "Time limited license (60 days)")
                                    Case LicenseDurationEnum.Days_90
                                        Res = WriteRegistryValue(RegistrySubkey, REGISTRY_KEY_LICENSE_TYPE, "Time limited license (90 days)")
                                    Case LicenseDurationEnum.Days_180
                                        Res = WriteRegistryValue(RegistrySubkey, REGISTRY_KEY_LICENSE_TYPE, "Time limited license (180 days)")
                                End Select
                            Case LicenseUserModeEnum.Unlimited
                                Res = WriteRegistryValue(RegistrySubkey, REGISTRY_KEY_LICENSE_TYPE, "Unlimited license")
                        End Select
                        If Res Then
                            Select Case CleanLicense.LicenseMode
                                Case LicenseModeEnum.Standard
                                    Res = (Res And WriteRegistryValue(RegistrySubkey, REGISTRY_KEY_LICENSE_MODE, "Standard license"))
                                Case LicenseModeEnum.Master
                                    Res = (Res And WriteRegistryValue(RegistrySubkey, REGISTRY_KEY_LICENSE_MODE, "Master license"))
                                Case LicenseModeEnum.Internal
                                    Res = (Res And WriteRegistryValue(RegistrySubkey, REGISTRY_KEY_LICENSE_MODE, "Internal license"))
                            End Select
                        End If
                        If Res Then
                            Res = (Res And WriteRegistryValue(RegistrySubkey, REGISTRY_KEY_PRODUCT_EDITION, CleanLicense.ProductInfo.Edition))
                        End If
                        If Res Then
                            ' ToShortDateString uses the current culture's format, so this value
                            ' is display text; the registration date that is read back comes from
                            ' the encrypted XML.
                            Res = (Res And WriteRegistryValue(RegistrySubkey, REGISTRY_KEY_PRODUCT_REGISTRATION_DATE, CleanLicense.RegistrationDate.ToShortDateString()))
                        End If
                        If Res Then
                            Res = (Res And WriteRegistryValue(RegistrySubkey, REGISTRY_KEY_PRODUCT_USERNAME, CleanLicense.CustomerName))
                        End If
                        If Res Then
                            Res = (Res And (ErrorMessage = ""))
                        End If
                        If Res Then
                            Res = (Res And WriteRegistryValue(RegistrySubkey, REGISTRY_KEY_PRODUCT_LICENSE, Key))
                        End If
                    End If
                End If
            End If

            Return Res
        End Function
        ''' <summary>
        ''' Deletes the entire subkey under the current user's hive, including any values in it that
        ''' this class did not write.
        ''' </summary>
        Private Function DeleteFromRegistry(ByVal RegistrySubkey As String) As Boolean
            Dim Res As Boolean = False

            Res = RegistryHelper.DeleteSubKey(Microsoft.Win32.Registry.CurrentUser, RegistrySubkey)

            Return Res
        End Function

        ''' <summary>
        ''' Returns the helper's success flag for one value written under the current user's hive at
        ''' the given subkey.
        ''' </summary>
        Private Function WriteRegistryValue(ByVal RegistrySubkey As String, ByVal ValueName As String, ByVal Value As Object) As Boolean
            If RegistryHelper.WriteValue(Microsoft.Win32.Registry.CurrentUser, RegistrySubkey, ValueName, Value) Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Splits the key into four groups of six characters joined by hyphens; for example, a
        ''' 24-character key of ABCDEF followed by 111111, 222222 and 333333 gives
        ''' "ABCDEF-111111-222222-333333". A key shorter than 24 characters makes Substring throw.
        ''' The text begins with two blank lines, and each of its three entries is indented with a
        ''' tab.
        ''' </summary>
        Private Function PrepareLicenseInfo() As String
            Dim KeyParts(3) As String
            Dim NoOfChars As Integer = 6
            Dim Res As String = ""

            KeyParts(0) = Me.Key.Substring(0, NoOfChars)
            KeyParts(1) = Me.Key.Substring(NoOfChars, NoOfChars)
            KeyParts(2) = Me.Key.Substring(2 * NoOfChars, NoOfChars)
            KeyParts(3) = Me.Key.Substring(3 * NoOfChars, NoOfChars)

            Res &= vbNewLine & vbNewLine
            Res &= (vbTab & FIELD_PRODUCT_NAME)
            Res &= (Me.ProductInfo.Name & "  ver. " & Me.ProductInfo.VersionString & vbNewLine)
            Res &= (vbTab & FIELD_USERNAME)
            Res &= (Me.CustomerName & vbNewLine)
            Res &= (vbTab & FIELD_SERIAL_KEY)
            Res &= (KeyParts(0) & "-" & KeyParts(1) & "-" & KeyParts(2) & "-" & KeyParts(3))

            Return Res
        End Function

#Region " Enums "

        ''' <summary>
        ''' Stored in the XML as its integer value, and mapped to a readable label in the registry
        ''' by SaveToRegistry.
        ''' </summary>
        Public Enum LicenseModeEnum As Integer
            Standard = 0
            Master = 1
            Internal = 2
        End Enum

        ''' <summary>
        ''' LicenseFilename and LicenseInfoFilename use the 64-bit suffix for every value except
        ''' Platform32Bit.
        ''' </summary>
        Public Enum LicensePlatformEnum As Integer
            Platform32Bit = 0
            Platform64Bit = 1
        End Enum

        ''' <summary>
        ''' IsValid accepts only the numeric range 0 to 2, and ExpirationDate treats Trial and
        ''' TimeLimited the same way.
        ''' </summary>
        Public Enum LicenseUserModeEnum As Integer
            Trial = 0
            TimeLimited = 1
            Unlimited = 2
        End Enum

        ''' <summary>
        ''' ExpirationDate turns each value into a number of days after the registration date, and
        ''' IsValid accepts only 0 to 6.
        ''' </summary>
        Public Enum LicenseDurationEnum As Integer
            Days_15 = 0
            Days_30 = 1
            Days_45 = 2
            Days_60 = 3
            Days_90 = 4
            Days_180 = 5
            Unlimited = 6
        End Enum

        ''' <summary>
        ''' Result code of License valitation method
        ''' </summary>
        Public Enum LicenseErrorEnum As Integer
            ''' <summary>
            ''' Register and Unregister return True exactly when they set this value.
            ''' </summary>
            Success = 0
            BadUsername = 1
            BadSerial = 2
            BadPlatform = 3
            RegistryError = 4
        End Enum
        ''' <summary>
        ''' Values 0 to 9 are the named editions.
        ''' </summary>
        Public Enum ProductLevelEnum As Integer
            TrialEdition = 0
            HomeEdition = 1
            StandardEdition = 2
            ProfessionalEdition = 3
            DepartmentalEdition = 4
            EnterpriseEdition = 5
            SubscriptionEdition = 6
            ManagerEdition = 7
            ExpressEdition = 8
            StandardFreeEdition = 9
            ' Edition names the program's code compares with. Each is only a name with a value of its
            ' own: nothing sets an edition from it and no check passes because of it.
            ANALYTICS_EDITION = 10
            Backup = 11
            Basic = 12
            CP2 = 13
            CP3 = 14
            CP3Analyze = 15
            CPStat = 16
            CPUDM = 17
            CubePlayerEnterprise = 18
            CubePlayerLantin = 19
            CubePlayerLite = 20
            CubePlayer_Reporter = 21
            DE = 22
            Designer = 23
            Desktop_Viewer = 24
            EE = 25
            ELM = 26
            EditionNoRun = 27
            Enterprise = 28
            Essentials = 29
            Express = 30
            Free = 31
            Group2 = 32
            Group3 = 33
            Group4 = 34
            HE = 35
            International = 36
            LIGHT = 37
            MASTER = 38
            Orion_Cube_Presntation = 39
            Orion_Report_Presentation = 40
            PE = 41
            PlayerControlPanel = 42
            Portal = 43
            ProductEdition = 44
            Professional = 45
            PublicationOnly = 46
            Reader = 47
            Reporting = 48
            SE = 49
            SPLAnalytics = 50
            SPLReporting = 51
            Standard = 52
            SubScriptE = 53
            TE = 54
            Trial = 55
            TryandBuy = 56
            Ultimate = 57
            Viewer = 58
        End Enum
#End Region

    End Class
End Namespace
