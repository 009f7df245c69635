''' <summary>
''' Keeps a per-product activation record on disk and checks it against a web activation service.
''' The constructor builds every file path, then loads two random keys from their own key files,
''' creating them if absent: one for purchase data and one for lease data. It then uses those keys
''' to decrypt the purchase store and after it the lease store; that order matters because each
''' store needs its key and the lease check needs the purchase fields. Registration, manual
''' activation, reactivation and deactivation update the shared fields, call the service and write
''' both stores back. CheckActivationValid is the gate the application consults: it checks the
''' stored disk serial, forces reactivation when the last check is stale or failures have piled up,
''' and publishes either the company name and formatted install key or evaluation mode.
''' </summary>
Public Class clProdSet

    ''' <summary>
    ''' Set once in the constructor; every file-path Select Case and the key-format rules in
    ''' IsLeaseLicenseType and TestActivationCode branch on it.
    ''' </summary>
    Private AppSettingFor As ObberenApplication

    ''' <summary>
    ''' Key for the purchase store, read from or written to its own key file by GetGUID and
    ''' CreateGUID, and replaced on each successful or tolerated purchase reactivation.
    ''' </summary>
    Private AppGUID As String = ""
    ''' <summary>
    ''' Same role as AppGUID but for the lease store, managed by GetGUIDLease and CreateGUIDLease.
    ''' </summary>
    Private AppGUIDLease As String = ""

    ''' <summary>
    ''' Hash of HDDSerial followed by InstallKey, from ComputeProductID; an empty value means not
    ''' activated, which CheckActivationValid treats as evaluation.
    ''' </summary>
    Private ProductID As String = ""
    ''' <summary>
    ''' Empty means a demo install: ChangeActPassword refuses and uPerformReActivation returns at
    ''' once when this is blank.
    ''' </summary>
    Private InstallKey As String = ""
    ''' <summary>
    ''' Disk serial captured at activation; CheckActivationValid requires an exact, case-sensitive
    ''' match with the serial the caller reads at start-up.
    ''' </summary>
    Private HDDSerial As String = ""
    ''' <summary>
    ''' Comes from the server on online activation, or from the caller in uPerformManual; GetPROD
    ''' rejects a store where it is blank.
    ''' </summary>
    Private CompanyName As String = ""

    ''' <summary>
    ''' Day of the last successful lease check; CheckActivationValid forces reactivation when it is
    ''' over 35 days old or more than 7 days in the future.
    ''' </summary>
    Private LeaseLastCheck As Date
    ''' <summary>
    ''' Consecutive failed lease reactivations; values above 15 force reactivation or clearing, and
    ''' every reset writes 999 so the limit is already exceeded.
    ''' </summary>
    Private LeaseErrorCount As Int32

    ''' <summary>
    ''' Purchase counterpart of LeaseLastCheck, with the same 35-day and 7-day rules in
    ''' CheckActivationValid.
    ''' </summary>
    Private PurchaseLastCheck As Date
    Private PurchaseErrorCount As Int32

    ''' <summary>
    ''' Shared encryptor for every stored field; the key passed in is AppGUID, AppGUIDLease or
    ''' Ownership depending on the file.
    ''' </summary>
    Private oEnc As clEncryption
    ''' <summary>
    ''' Used only as the encryption key for the timestamp fields that CreateGUID and CreateGUIDLease
    ''' write into the key files.
    ''' </summary>
    Const Ownership As String = "Contoso Books (c) 2023 Contoso Labs - All Rights Reserved"

    ''' <summary>
    ''' Selects the product whose files and key rules this instance uses; the values are only stored
    ''' and compared, never used in arithmetic here.
    ''' </summary>
    Public Enum ObberenApplication
        MobiSales2023 = 7
        Premium2023 = 8
        MobiSales2022 = 17
        MobiSales2017 = 27
    End Enum

#Region "Declare File locations and variables"
    ''' <summary>
    ''' Folder for the XML purchase and lease stores; FolderLocationL holds the same path.
    ''' </summary>
    Private FolderLocation As String
    ''' <summary>
    ''' One purchase-store file per product, chosen by the Select Case in GetPROD and SavePROD.
    ''' </summary>
    Private PremiumProdSet As String
    Private MobiSalesProdSet As String
    Private MobiSalesProdSet2022 As String
    Private MobiSalesProdSet2017 As String

    ''' <summary>
    ''' Lease-store paths mirror the purchase ones with an L in the file name; GetPRODLease reads
    ''' them and SavePRODLease writes them.
    ''' </summary>
    Private FolderLocationL As String
    Private PremiumProdSetL As String
    Private MobiSalesProdSetL As String
    Private MobiSalesProdSetL2022 As String
    Private MobiSalesProdSetL2017 As String

    ''' <summary>
    ''' Key-file paths for AppGUID; the Enterprise entry is only a seed that GetGUID copies for
    ''' Premium2023 when the product's own key file is missing or unreadable.
    ''' </summary>
    Private GFolderLocation As String
    Private GEnterpriseProdSet As String
    Private GPremiumProdSet As String
    Private GMobiSalesProdSet As String
    Private GMobiSalesProdSet2022 As String
    Private GMobiSalesProdSet2017 As String

    ''' <summary>
    ''' Lease key-file paths for AppGUIDLease, in the same folder as the purchase key files, with
    ''' the same Enterprise seed role in GetGUIDLease.
    ''' </summary>
    Private LFolderLocation As String
    Private LEnterpriseProdSet As String
    Private LPremiumProdSet As String
    Private LMobiSalesProdSet As String
    Private LMobiSalesProdSet2022 As String
    Private LMobiSalesProdSet2017 As String
#End Region

    ''' <summary>
    ''' All paths hang off the current user's roaming application-data folder, so activation is
    ''' stored per user profile. The four loads must stay in this order: GetPROD decrypts with
    ''' AppGUID, and GetPRODLease decrypts with AppGUIDLease and also needs the InstallKey,
    ''' HDDSerial and other fields that GetPROD sets. GetGUID and GetGUIDLease throw
    ''' SoftwareActivationException when no key can be loaded or created, so construction fails
    ''' then; GetPROD and GetPRODLease never throw and fall back to a blank state instead.
    ''' </summary>
    Public Sub New(ByVal PalladApp As ObberenApplication)

        FolderLocation = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Contoso\"
        PremiumProdSet = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Contoso\PremProdSet23.xml"
        MobiSalesProdSet = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Contoso\MobiProdSet23.xml"
        MobiSalesProdSet2022 = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Contoso\MobiProdSet22.xml"
        MobiSalesProdSet2017 = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Contoso\MobiProdSet17.xml"

        FolderLocationL = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Contoso\"
        PremiumProdSetL = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Contoso\PremProdSetL23.xml"
        MobiSalesProdSetL = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Contoso\MobiProdSetL23.xml"
        MobiSalesProdSetL2022 = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Contoso\MobiProdSetL22.xml"
        MobiSalesProdSetL2017 = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Contoso\MobiProdSetL17.xml"

        GFolderLocation = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PKZipLTE\Windows\EULA\1033\"
        GEnterpriseProdSet = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PKZipLTE\Windows\EULA\1033\EBinary23.zr2"
        GPremiumProdSet = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PKZipLTE\Windows\EULA\1033\PBinary23.zr2"
        GMobiSalesProdSet = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PKZipLTE\Windows\EULA\1033\MBinary23.zr2"
        GMobiSalesProdSet2022 = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PKZipLTE\Windows\EULA\1033\MBinary22.zr2"
        GMobiSalesProdSet2017 = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PKZipLTE\Windows\EULA\1033\MBinary17.zr2"

        LFolderLocation = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PKZipLTE\Windows\EULA\1033\"
        LEnterpriseProdSet = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PKZipLTE\Windows\EULA\1033\EBinaryL23.zr2"
        LPremiumProdSet = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PKZipLTE\Windows\EULA\1033\PBinaryL23.zr2"
        LMobiSalesProdSet = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PKZipLTE\Windows\EULA\1033\MBinaryL23.zr2"
        LMobiSalesProdSet2022 = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PKZipLTE\Windows\EULA\1033\MBinaryL22.zr2"
        LMobiSalesProdSet2017 = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PKZipLTE\Windows\EULA\1033\MBinaryL17.zr2"

        oEnc = New clEncryption
        AppSettingFor = PalladApp
        GetGUID()
        GetGUIDLease()
        GetPROD()
        GetPRODLease()

    End Sub

    ''' <summary>
    ''' Decides from InstallKey whether the licence is a lease or a purchase. MobiSales2022 and
    ''' MobiSales2017 compare the first four characters with two fixed prefixes each, while other
    ''' products look only at the fourth character, P for purchase and L for lease, compared without
    ''' regard to case. Any other value, including an empty key, throws, so callers must catch;
    ''' CheckActivationValid then ends in evaluation and uPerformReActivation clears the
    ''' registration.
    ''' </summary>
    Private Function IsLeaseLicenseType() As Boolean
        Dim Seg1 As String

        If AppSettingFor = ObberenApplication.MobiSales2022 Then
            ' For example, a key beginning 8220 is a lease here and one beginning 8022 is a
            ' purchase; any other prefix falls through to the Throw.
            Seg1 = Mid(InstallKey, 1, 4)

            Select Case StrComp(Seg1, "8022", CompareMethod.Text)
                Case 0
                    IsLeaseLicenseType = False
                    Exit Function
                Case Else
            End Select

            Select Case StrComp(Seg1, "8220", CompareMethod.Text)
                Case 0
                    IsLeaseLicenseType = True
                    Exit Function
                Case Else
            End Select
            Throw New Exception("Product Key is invalid.")
        ElseIf AppSettingFor = ObberenApplication.MobiSales2017 Then
            Seg1 = Mid(InstallKey, 1, 4)

            Select Case StrComp(Seg1, "7022", CompareMethod.Text)
                Case 0
                    IsLeaseLicenseType = False
                    Exit Function
                Case Else
            End Select

            Select Case StrComp(Seg1, "7220", CompareMethod.Text)
                Case 0
                    IsLeaseLicenseType = True
                    Exit Function
                Case Else
            End Select
            Throw New Exception("Product Key is invalid.")
        Else
            ' Mid is 1-based, so this is the fourth character; a key shorter than four characters
            ' yields an empty string and reaches the Throw.
            Seg1 = Mid(InstallKey, 4, 1)

            Select Case StrComp(Seg1, "P", CompareMethod.Text)
                Case 0
                    IsLeaseLicenseType = False
                    Exit Function
                Case Else
            End Select

            Select Case StrComp(Seg1, "L", CompareMethod.Text)
                Case 0
                    IsLeaseLicenseType = True
                    Exit Function
                Case Else
            End Select
            Throw New Exception("Product Key is invalid.")
        End If
    End Function

    ''' <summary>
    ''' Changes the activation password on the server for the current InstallKey; local state is not
    ''' touched, and a refusal surfaces as SoftwareActivationException carrying the server's
    ''' message.
    ''' </summary>
    Public Sub ChangeActPassword(ByVal OldPassword As String, ByVal NewPassword As String)
        If Len(InstallKey) = 0 Then
            Throw New SoftwareActivationException("Cannot change activation password on demo versions.")
        End If

        Dim oPalladWeb As New ObberenWeb.PalladWebWPF
        ' The service calls in this class each build a fresh WebProxy carrying the current user's
        ' default credentials; only uPerformRegistration takes the system default proxy instead.
        Dim oWebProxy As New Net.WebProxy
        oWebProxy.Credentials = System.Net.CredentialCache.DefaultCredentials
        oPalladWeb.Proxy = oWebProxy
        Dim oReg As ObberenWeb.clRegister
        ' PalladVal and PalladVal2 come from mPalladWeb and are sent with each activation-related
        ' call in this class.
        oReg = oPalladWeb.ChangeActPassword(InstallKey, mPalladWeb.PalladVal(), mPalladWeb.PalladVal2(), OldPassword, NewPassword)

        If oReg.Success = False Then
            Throw New SoftwareActivationException(oReg.ErrorMessage)
        End If
    End Sub

    ''' <summary>
    ''' Re-confirms the activation with the server and records the outcome in the purchase or lease
    ''' store, as IsLeaseLicenseType decides. A server refusal clears everything through
    ''' ClearAllRegistrationInfo. A thrown error, such as no connection, counts as a tolerated
    ''' failure: the counter is raised and saved until it passes 15, and then the data is cleared.
    ''' Demo installs with no InstallKey return at once.
    ''' </summary>
    Public Sub uPerformReActivation(ByVal AppVersion As String, ByVal ForceReActivate As Boolean)
        If Len(InstallKey) = 0 Then
            Exit Sub
        End If

        Try

            If IsLeaseLicenseType() = False Then

                Try
                    Dim oPalladWeb As New ObberenWeb.PalladWebWPF
                    Dim oWebProxy As New Net.WebProxy
                    oWebProxy.Credentials = System.Net.CredentialCache.DefaultCredentials
                    oPalladWeb.Proxy = oWebProxy
                    Dim oReg As ObberenWeb.clRegister
                    ' AppVersion carries the caller's text; CheckActivationValid passes a reason
                    ' string here rather than a version number.
                    oReg = oPalladWeb.ReActivation(InstallKey, HDDSerial, ProductID, mPalladWeb.PalladVal(), mPalladWeb.PalladVal2(), System.Environment.MachineName, System.Environment.OSVersion.VersionString, AppVersion)

                    If oReg.Success = True Then
                        ' Success resets both conditions that make CheckActivationValid force
                        ' reactivation: the stale date and the failure count.
                        PurchaseLastCheck = Date.Today
                        PurchaseErrorCount = 0
                        ' The key file is replaced before saving so the store is written under the
                        ' new AppGUID; saving first would leave the store encrypted with a key no
                        ' longer held in the key file.
                        CreateGUID()
                        SavePROD()
                    Else
                        ClearAllRegistrationInfo()
                    End If
                Catch ex As Exception
                    Try
                        ' Trace: starting from 0, fifteen failed calls leave the count at 15, each
                        ' saved; the sixteenth makes it 16, the throw below is caught and the
                        ' registration is cleared.
                        PurchaseErrorCount += 1
                        If PurchaseErrorCount > 15 Then
                            Throw New Exception("Error count exceeded")
                        End If
                        ' A failure below the limit still rotates the key and saves, so the raised
                        ' count persists; PurchaseLastCheck keeps its old value.
                        CreateGUID()
                        SavePROD()
                    Catch exx As Exception
                        ' Also reached when CreateGUID or SavePROD throws during the
                        ' tolerated-failure save.
                        ClearAllRegistrationInfo()
                    End Try
                End Try
            Else
                ' The lease branch mirrors the purchase branch, using the lease date, counter, key
                ' file and store.
                Try
                    Dim oPalladWeb As New ObberenWeb.PalladWebWPF
                    Dim oWebProxy As New Net.WebProxy
                    oWebProxy.Credentials = System.Net.CredentialCache.DefaultCredentials
                    oPalladWeb.Proxy = oWebProxy
                    Dim oReg As ObberenWeb.clRegister
                    oReg = oPalladWeb.ReActivation(InstallKey, HDDSerial, ProductID, mPalladWeb.PalladVal(), mPalladWeb.PalladVal2(), System.Environment.MachineName, System.Environment.OSVersion.VersionString, AppVersion)

                    If oReg.Success = True Then
                        LeaseLastCheck = Date.Today
                        LeaseErrorCount = 0
                        CreateGUIDLease()
                        SavePRODLease()
                    Else
                        ClearAllRegistrationInfo()
                    End If
                Catch ex As Exception
                    Try
                        LeaseErrorCount += 1
                        If LeaseErrorCount > 15 Then
                            Throw New Exception("Error count exceeded")
                        End If
                        CreateGUIDLease()
                        SavePRODLease()
                    Catch exx As Exception
                        ClearAllRegistrationInfo()
                    End Try
                End Try
            End If
        Catch ex As Exception
            ' Reached mainly when IsLeaseLicenseType throws on an unrecognised key, or when
            ' clearing inside the branches throws.
            ClearAllRegistrationInfo()
        End Try
    End Sub

    ''' <summary>
    ''' Releases this machine's activation on the server. The three identifying values are copied
    ''' into locals first because ClearAllRegistrationInfo blanks the fields before the DeActivation
    ''' call is made. The local data is therefore already cleared even when the server then reports
    ''' failure, which surfaces as SoftwareActivationException; other errors are rethrown unchanged.
    ''' </summary>
    Public Sub PerformDeActivation(ByVal AppVersion As String)
        Try
            Dim LProductID As String
            LProductID = ProductID

            Dim LInstallKey As String
            LInstallKey = InstallKey

            Dim LHDDSerial As String
            LHDDSerial = HDDSerial

            Dim oPalladWeb As New ObberenWeb.PalladWebWPF
            Dim oWebProxy As New Net.WebProxy
            oWebProxy.Credentials = System.Net.CredentialCache.DefaultCredentials
            oPalladWeb.Proxy = oWebProxy

            ' Runs before anything is cleared, so an error here leaves the local registration
            ' intact.
            oPalladWeb.FindAccountants()
            ' Clearing is skipped only when ProductActiveFlag returns False; see that method for
            ' how an unreachable server is handled.
            ClearAllRegistrationInfo()

            Dim oReg As ObberenWeb.clRegister
            oReg = oPalladWeb.DeActivation(LInstallKey, LHDDSerial, LProductID, mPalladWeb.PalladVal(), mPalladWeb.PalladVal2(), System.Environment.MachineName, System.Environment.OSVersion.VersionString, AppVersion)

            If oReg.Success = False Then
                Throw New SoftwareActivationException(oReg.ErrorMessage)
            End If
        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Passes the server's DataTable for the given key straight through; the parameter shadows the
    ''' InstallKey field, and errors propagate to the caller.
    ''' </summary>
    Public Function GetUserCount(ByVal InstallKey As String) As DataTable
        Try
            Dim oPalladWeb As New ObberenWeb.PalladWebWPF
            Dim oWebProxy As New Net.WebProxy
            oWebProxy.Credentials = System.Net.CredentialCache.DefaultCredentials
            oPalladWeb.Proxy = oWebProxy

            Return oPalladWeb.GetUsersCount(InstallKey)
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Deactivates an install identified by the caller's key and disk serial, with the product ID
    ''' recomputed from those two values instead of taken from local state. Before the server call
    ''' it still runs ClearAllRegistrationInfo, which works on this instance's own fields and checks
    ''' this instance's InstallKey. The local registration is therefore cleared as well whenever
    ''' ProductActiveFlag allows it.
    ''' </summary>
    Public Sub DeactivateUser(ByVal InstallKey As String, ByVal HDDSerial As String, ByVal ProductID As String, ByVal MachineName As String, ByVal OSv As String, ByVal SoftV As String)
        Try
            Dim LProductID As String
            ' Same hash rule as the stored ProductID, so an empty key or serial gives an empty ID.
            LProductID = ComputeProductID(InstallKey, HDDSerial)

            Dim oPalladWeb As New ObberenWeb.PalladWebWPF
            Dim oWebProxy As New Net.WebProxy
            oWebProxy.Credentials = System.Net.CredentialCache.DefaultCredentials
            oPalladWeb.Proxy = oWebProxy

            oPalladWeb.FindAccountants()
            ClearAllRegistrationInfo()

            Dim oReg As ObberenWeb.clRegister
            oReg = oPalladWeb.DeActivation(InstallKey, HDDSerial, LProductID, mPalladWeb.PalladVal(), mPalladWeb.PalladVal2(), MachineName, OSv, SoftV)

            If oReg.Success = False Then
                Throw New SoftwareActivationException(oReg.ErrorMessage)
            End If
        Catch ex As Exception
            Throw
        End Try

    End Sub

    'MOBILE SALES
    Public Function PerformDeActivationMobile(ByVal InstallKey As String, ByVal HDDSerial As String, ByVal ProductID As String, ByVal MachineName As String, ByVal VersionString As String, ByVal AppVersion As String) As String
        ' Follows the same sequence as DeactivateUser, but reports the local machine name and OS
        ' version to the server and returns an empty string on success; failures throw as in the
        ' other deactivation methods.
        Try
            Dim LProductID As String
            LProductID = ComputeProductID(InstallKey, HDDSerial)

            Dim LInstallKey As String
            LInstallKey = InstallKey

            Dim LHDDSerial As String
            LHDDSerial = HDDSerial

            Dim oPalladWeb As New ObberenWeb.PalladWebWPF
            Dim oWebProxy As New Net.WebProxy
            oWebProxy.Credentials = System.Net.CredentialCache.DefaultCredentials
            oPalladWeb.Proxy = oWebProxy

            oPalladWeb.FindAccountants()
            ClearAllRegistrationInfo()

            Dim oReg As ObberenWeb.clRegister
            oReg = oPalladWeb.DeActivation(LInstallKey, LHDDSerial, LProductID, mPalladWeb.PalladVal(), mPalladWeb.PalladVal2(), System.Environment.MachineName, System.Environment.OSVersion.VersionString, AppVersion)

            If oReg.Success = False Then
                Throw New SoftwareActivationException(oReg.ErrorMessage)
            End If

            PerformDeActivationMobile = ""

        Catch ex As Exception
            Throw
        End Try

    End Function


    ''' <summary>
    ''' Resets the local registration to an unactivated state in both stores. It first asks the
    ''' server through ProductActiveFlag and returns untouched only on an explicit False; an
    ''' unreachable server counts as True, so clearing still proceeds offline. Error counts become
    ''' 999 and dates today, both stores are saved under the current keys, and only then are both
    ''' keys replaced. Exceptions from saving or key creation are rethrown to the caller.
    ''' </summary>
    Private Sub ClearAllRegistrationInfo()
        If ProductActiveFlag() = False Then Exit Sub
        Try
            ProductID = ""
            InstallKey = ""
            HDDSerial = ""
            CompanyName = ""
            LeaseLastCheck = Date.Today
            ' 999 keeps both counts above the limit of 15 that CheckActivationValid and
            ' uPerformReActivation test.
            LeaseErrorCount = 999
            PurchaseLastCheck = Date.Today
            PurchaseErrorCount = 999
            SavePROD()
            SavePRODLease()

            CreateGUID()
            CreateGUIDLease()

        Catch ex As Exception
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Offline activation: TestActivationCode must accept the supplied key and code pair before any
    ''' field is touched. Both stores are then written with today's date and error count 999.
    ''' Because 999 exceeds 15, the next CheckActivationValid call attempts an online reactivation
    ''' straight away, and if that call throws, the count is already past the limit, so the
    ''' registration is cleared. Any failure here blanks the identity fields and is rethrown as
    ''' SoftwareActivationException with the original message.
    ''' </summary>
    Public Sub uPerformManual(ByVal ActKey As String, ByVal ActCode As String, ByVal sCompanyName As String, ByVal sInstallKey As String, ByVal sHDDSerial As String)
        Try
            If TestActivationCode(ActKey, ActCode) = False Then
                Throw New SoftwareActivationException("Activation Code is invalid.")
            End If

            InstallKey = sInstallKey
            HDDSerial = sHDDSerial
            ' ComputeProductID runs after the two fields are set because it takes them as its
            ' inputs.
            ProductID = ComputeProductID(InstallKey, HDDSerial)
            CompanyName = sCompanyName

            PurchaseLastCheck = Date.Today
            PurchaseErrorCount = 999
            SavePROD()

            LeaseLastCheck = Date.Today
            LeaseErrorCount = 999
            SavePRODLease()

        Catch ex As Exception
            ProductID = ""
            InstallKey = ""
            HDDSerial = ""
            CompanyName = ""
            Throw New SoftwareActivationException(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Performs online registration or activation. It sets InstallKey, HDDSerial and ProductID
    ''' first, then maps the product to the version code sent to the service. It then either
    ''' activates an existing registration with ActPwd or registers the company details, optionally
    ''' as an upgrade from a previous-release key. On success both stores are saved with today's
    ''' date and a zero error count, and the server-issued password is returned; the ActivateOnly
    ''' path returns an empty string. Any failure blanks the identity fields and rethrows the
    ''' message as SoftwareActivationException.
    ''' </summary>
    Public Function uPerformRegistration(ByVal ActivateOnly As Boolean, ByVal strInstallKey As String, ByVal strHDDSerial As String, ByVal AppVersion As String, _
                                        Optional ByVal ActPwd As String = "", _
                                        Optional ByVal sCompanyName As String = "", _
                                        Optional ByVal Contact As String = "", _
                                        Optional ByVal Address As String = "", _
                                        Optional ByVal City As String = "", _
                                        Optional ByVal Province As String = "", _
                                        Optional ByVal Postal As String = "", _
                                        Optional ByVal Country As String = "", _
                                        Optional ByVal Phone As String = "", _
                                        Optional ByVal Fax As String = "", _
                                        Optional ByVal Email As String = "", _
                                        Optional ByVal Release2014 As Boolean = False, _
                                        Optional ByVal strInstallKey2014 As String = "", _
                                        Optional ByVal SEDAClient As Boolean = False, _
                                        Optional ByVal MajorDivision As String = "", _
                                        Optional ByVal MajorGroup As String = "", Optional ByVal MachineName As String = "") As String

        Try
            Dim strActPassword As String = ""
            Dim LocalProdVersion As Integer

            InstallKey = strInstallKey
            HDDSerial = strHDDSerial
            ProductID = ComputeProductID(InstallKey, HDDSerial)

            ' Premium2023 keys whose first character is the letter O map to 11 rather than 9; all
            ' three MobiSales products share 7, and any other product throws.
            Select Case AppSettingFor
                Case ObberenApplication.MobiSales2023, ObberenApplication.MobiSales2022, ObberenApplication.MobiSales2017
                    LocalProdVersion = 7 'MobiSales
                Case ObberenApplication.Premium2023
                    If Mid(InstallKey, 1, 1) = "O" Then
                        LocalProdVersion = 11
                    Else
                        LocalProdVersion = 9 'Premium
                    End If
                Case Else
                    Throw New SoftwareActivationException("Product is unknown")
            End Select

            Dim oPalladWeb As New ObberenWeb.PalladWebWPF
            ' Unlike the other calls, this one takes the system default proxy; when that proxy has
            ' no address, the service's own proxy setting is left as it is.
            Dim oWebProxy As System.Net.WebProxy = System.Net.WebProxy.GetDefaultProxy() 'Has to be this one
            If Not oWebProxy.Address Is Nothing Then
                oWebProxy.Credentials = System.Net.CredentialCache.DefaultNetworkCredentials
                oPalladWeb.Proxy = New System.Net.WebProxy(oWebProxy.Address, oWebProxy.BypassProxyOnLocal, oWebProxy.BypassList, oWebProxy.Credentials)
            End If

            ' Only the ActivateOnly path sends this value; both registration calls always send the
            ' local machine name.
            If MachineName = "" Then
                MachineName = System.Environment.MachineName
            End If

            If ActivateOnly = True Then
                Dim oReg As ObberenWeb.clRegister
                oReg = oPalladWeb.ActivateOnly(strInstallKey, strHDDSerial, ProductID, mPalladWeb.PalladVal(), mPalladWeb.PalladVal2(), MachineName, System.Environment.OSVersion.VersionString, AppVersion, ActPwd, LocalProdVersion)

                If oReg.Success = False Then
                    Throw New SoftwareActivationException(oReg.ErrorMessage)
                End If
                ' CompanyName comes from the server's answer, not from the sCompanyName argument.
                CompanyName = oReg.CompanyName

            Else

                Dim oReg As ObberenWeb.clRegister

                ' Release2014 selects the upgrade call, which also sends the previous-release key
                ' in strInstallKey2014.
                If Release2014 = True Then
                    oReg = oPalladWeb.RegisterUsingPrevRelease(strInstallKey2014, strInstallKey, strHDDSerial, ProductID, mPalladWeb.PalladVal(), mPalladWeb.PalladVal2(), sCompanyName, Contact, Address, City, Province, Postal, Country, Phone, Fax, Email, System.Environment.MachineName, System.Environment.OSVersion.VersionString, AppVersion, LocalProdVersion)
                Else
                    oReg = oPalladWeb.Register(strInstallKey, strHDDSerial, ProductID, mPalladWeb.PalladVal(), mPalladWeb.PalladVal2(), sCompanyName, Contact, Address, City, Province, Postal, Country, Phone, Fax, Email, System.Environment.MachineName, System.Environment.OSVersion.VersionString, AppVersion, LocalProdVersion, SEDAClient, MajorDivision, MajorGroup)
                End If

                If oReg.Success = False Then
                    Throw New SoftwareActivationException(oReg.ErrorMessage)
                End If
                CompanyName = oReg.CompanyName
                strActPassword = oReg.Password
            End If

            ' Both stores are saved under the existing keys; unlike reactivation, no key file is
            ' replaced here.
            PurchaseLastCheck = Date.Today
            PurchaseErrorCount = 0
            SavePROD()

            LeaseLastCheck = Date.Today
            LeaseErrorCount = 0
            SavePRODLease()

            uPerformRegistration = strActPassword

        Catch ex As Exception
            ' Only the identity fields are reset here; the date and counter fields keep whatever
            ' values were assigned above.
            ProductID = ""
            InstallKey = ""
            HDDSerial = ""
            CompanyName = ""
            Throw New SoftwareActivationException(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Decides whether the application runs activated and publishes the result through
    ''' PL_RegisteredCompanyName and PL_InstallKey. The loop re-examines the state after each forced
    ''' reactivation. Success resets the date and count so the next pass exits, and a server refusal
    ''' clears ProductID so the next pass goes to evaluation. A tolerated error raises the count and
    ''' loops again until the count passes 15 and the data is cleared. Any exception, including a
    ''' serial mismatch or an unrecognised key type, ends in evaluation mode and returns False.
    ''' </summary>
    Public Function CheckActivationValid(ByVal DiskSerial As String) As Boolean

        Try
            While True
909:
                ' An empty ProductID covers demo installs and every cleared or unreadable store,
                ' since GetPROD blanks it on any load error.
                If Len(ProductID) > 0 Then
                    ' The stored serial must equal the caller's disk serial exactly and
                    ' case-sensitively; a mismatch throws and is caught below as evaluation.
                    If StrComp(HDDSerial, DiskSerial, CompareMethod.Binary) <> 0 Then
                        Throw New SoftwareActivationException("HDD Serial does not match")
                    End If

                    ' Val puts the serial before the key, the same order ComputeProductID uses.
                    Dim Val As String = DiskSerial + InstallKey
                    Dim TestHash As New clHash

                    If StrComp(TestHash.Compute(Val, clHash.GenOp.ghdoSHA384), ComputeProductID(InstallKey, HDDSerial), CompareMethod.Binary) = 0 Then

                        ' Lease and purchase licences use separate dates and counters but the same
                        ' limits.
                        If IsLeaseLicenseType() = True Then ' if serial equals a license
                            ' DateDiff counts calendar days from the last check to today, so a
                            ' check 36 days ago gives 36 and forces reactivation, while 35 still
                            ' passes.
                            If DateDiff(Microsoft.VisualBasic.DateInterval.Day, LeaseLastCheck, Date.Today) > 35 Then
                                uPerformReActivation("LeaseExpired", True)
                            ElseIf DateDiff(Microsoft.VisualBasic.DateInterval.Day, LeaseLastCheck, Date.Today) < -7 Then
                                uPerformReActivation("LeaseExpired", True)
                            ElseIf LeaseErrorCount > 15 Then
                                uPerformReActivation("LeaseExpired", True)
                            Else
                                Exit While
                            End If
                        Else 'It is a normal product no lease
                            ' Purchased licences get the same three tests; only the reason string
                            ' sent as AppVersion differs.
                            If DateDiff(Microsoft.VisualBasic.DateInterval.Day, PurchaseLastCheck, Date.Today) > 35 Then
                                uPerformReActivation("NoInternetExpired", True)
                            ElseIf DateDiff(Microsoft.VisualBasic.DateInterval.Day, PurchaseLastCheck, Date.Today) < -7 Then
                                uPerformReActivation("NoInternetExpired", True)
                            ElseIf PurchaseErrorCount > 15 Then
                                uPerformReActivation("NoInternetExpired", True)
                            Else
                                Exit While
                            End If
                        End If

                    Else
                        'Activation Key is invalid but HDDSerial is correct.
                        GoTo EvaluationVersion
                    End If
                Else
                    'Evaluation version
                    GoTo EvaluationVersion
                End If
            End While

            ' Reached only through Exit While, that is, with a matching serial and a recent,
            ' error-free check.
            PL_RegisteredCompanyName = CompanyName

            ' A 25-character MobiSales2017 or MobiSales2022 key is shown as five hyphen-separated
            ' groups of five; every other product, MobiSales2023 included, is shown as four groups
            ' of four, so characters past the sixteenth are not shown.
            If AppSettingFor = ObberenApplication.MobiSales2017 Or AppSettingFor = ObberenApplication.MobiSales2022 Then
                PL_InstallKey = Microsoft.VisualBasic.Mid(InstallKey, 1, 5) & "-" & _
                            Microsoft.VisualBasic.Mid(InstallKey, 6, 5) & "-" & _
                            Microsoft.VisualBasic.Mid(InstallKey, 11, 5) & "-" & _
                            Microsoft.VisualBasic.Mid(InstallKey, 16, 5) & "-" & _
                            Microsoft.VisualBasic.Mid(InstallKey, 21, 5)
            Else
                PL_InstallKey = Microsoft.VisualBasic.Mid(InstallKey, 1, 4) & "-" & _
                            Microsoft.VisualBasic.Mid(InstallKey, 5, 4) & "-" & _
                            Microsoft.VisualBasic.Mid(InstallKey, 9, 4) & "-" & _
                            Microsoft.VisualBasic.Mid(InstallKey, 13, 4)
            End If
            CheckActivationValid = True
            Exit Function
' Reached by GoTo when there is no ProductID or the hash comparison fails; the Exit Function above
' keeps the activated path from falling through to here.
EvaluationVersion:
            PL_RegisteredCompanyName = "Evaluation Version"
            PL_InstallKey = ""
            CheckActivationValid = False

        Catch ex As Exception
            ' Sets the same evaluation values as the label path, for any exception raised in the
            ' checks or inside a reactivation.
            PL_RegisteredCompanyName = "Evaluation Version"
            PL_InstallKey = ""
            CheckActivationValid = False
        End Try
    End Function

    ''' <summary>
    ''' Asks the server whether the current InstallKey is still active. The result starts as True
    ''' and stays True if building or calling the service throws, so only an explicit False from the
    ''' server returns False; ClearAllRegistrationInfo relies on this to decide whether to skip
    ''' clearing.
    ''' </summary>
    Public Function ProductActiveFlag() As Boolean
        ProductActiveFlag = True

        Try
            Dim oPalladWeb As New ObberenWeb.PalladWebWPF
            Dim oWebProxy As New Net.WebProxy
            oWebProxy.Credentials = System.Net.CredentialCache.DefaultCredentials
            oPalladWeb.Proxy = oWebProxy
            ProductActiveFlag = oPalladWeb.ReturnProductActiveFlag(InstallKey)
        Catch
        End Try


    End Function

    ''' <summary>
    ''' Returns the server's expiry table for the current key, or Nothing when the call throws,
    ''' since the function result is never assigned on that path.
    ''' </summary>
    Public Function GetExpirationDate() As DataTable
        Try
            Dim oPalladWeb As New ObberenWeb.PalladWebWPF
            Dim oWebProxy As New Net.WebProxy
            oWebProxy.Credentials = System.Net.CredentialCache.DefaultCredentials
            oPalladWeb.Proxy = oWebProxy
            GetExpirationDate = oPalladWeb.GetExpirationDate(InstallKey)
        Catch
        End Try

    End Function

    ''' <summary>
    ''' Builds the product ID as the clHash digest, with the ghdoSHA384 option, of the disk serial
    ''' followed by the install key. An empty input or any hashing error gives an empty string,
    ''' which the rest of the class treats as not activated. The parameters shadow the fields of the
    ''' same names, so callers pass the fields explicitly when they mean the stored values.
    ''' </summary>
    Private Function ComputeProductID(ByVal InstallKey As String, ByVal HDDSerial As String) As String
        Dim sTmp As String

        Try
            If Len(InstallKey) = 0 Then Return ""

            If Len(HDDSerial) = 0 Then Return ""

            sTmp = HDDSerial & InstallKey
            Dim mHash As clHash
            mHash = New clHash

            ComputeProductID = mHash.Compute(sTmp, clHash.GenOp.ghdoSHA384)

        Catch ex As Exception
            ComputeProductID = ""
        End Try
    End Function

    ''' <summary>
    ''' Loads the purchase store for the current product into the identity fields, PurchaseLastCheck
    ''' and PurchaseErrorCount. Encrypted fields are read with AppGUID, so GetGUID must have run
    ''' first. The stored date and count are each guarded by three chained hashes that must all
    ''' match. A mismatch, a blank required field, an unreadable file or a decryption error sends
    ''' control to the catch, which leaves the fields blank with today's date and count 999; a
    ''' missing file or an empty table produces the same blank state.
    ''' </summary>
    Private Sub GetPROD()
        Try
            Dim ProdSet As String = ""
            Select Case AppSettingFor
                Case ObberenApplication.Premium2023
                    ProdSet = PremiumProdSet
                Case ObberenApplication.MobiSales2023
                    ProdSet = MobiSalesProdSet
                Case ObberenApplication.MobiSales2022
                    ProdSet = MobiSalesProdSet2022
                Case ObberenApplication.MobiSales2017
                    ProdSet = MobiSalesProdSet2017
            End Select

            If New IO.FileInfo(ProdSet).Exists = True Then
                Dim ds As New dsProdSet
                ds.ReadXml(ProdSet, XmlReadMode.IgnoreSchema)

                If ds.tblProdSet.Rows.Count > 0 Then
                    Dim r As dsProdSet.tblProdSetRow
                    r = ds.tblProdSet.Rows(0)
                    Dim Dat1 As String = ""
                    Dim Dat2 As String = ""
                    Dim Dat3 As String = ""
                    Dim Dat4 As String = ""
                    Dim Num5 As String = ""
                    Dim Num6 As String = ""
                    Dim Num7 As String = ""
                    Dim Num8 As String = ""
                    Dim IsNewRec As Boolean = False
                    Dim oHash As New clHash

                    ' Only the first row is read; SavePROD always writes a single-row table.
                    If r.IsProdIDNull = False Then ProductID = oEnc.uDecryptString(r.ProdID, AppGUID)
                    If r.IsInstallKeyNull = False Then InstallKey = oEnc.uDecryptString(r.InstallKey, AppGUID)
                    If r.IsHDDSerialNull = False Then HDDSerial = oEnc.uDecryptString(r.HDDSerial, AppGUID)
                    If r.IsCompanyNull = False Then CompanyName = oEnc.uDecryptString(r.Company, AppGUID)
                    ' Set1 holds the encrypted last-check date as yyyyMMdd; a row without it is
                    ' treated as new, and the date and count checks below are skipped.
                    If r.IsSet1Null = False Then
                        Dat1 = oEnc.uDecryptString(r.Set1, AppGUID)
                    Else
                        Dat1 = Format(Date.Today, "yyyyMMdd")
                        IsNewRec = True
                    End If
                    ' Set2 to Set4 and Set6 to Set8 hold plain hash text, not encrypted values.
                    If r.IsSet2Null = False Then Dat2 = r.Set2
                    If r.IsSet3Null = False Then Dat3 = r.Set3
                    If r.IsSet4Null = False Then Dat4 = r.Set4
                    If r.IsSet5Null = False Then
                        Num5 = oEnc.uDecryptString(r.Set5, AppGUID)
                    Else
                        Num5 = "0"
                    End If
                    If r.IsSet6Null = False Then Num6 = r.Set6
                    If r.IsSet7Null = False Then Num7 = r.Set7
                    If r.IsSet8Null = False Then Num8 = r.Set8

                    ' For a new row, PurchaseLastCheck and PurchaseErrorCount keep their current
                    ' values; on a fresh instance those are Date's default and 0, so the 35-day
                    ' test in CheckActivationValid forces a reactivation.
                    If IsNewRec = False Then

                        ' Characters 1-4 are the year, 5-6 the month and 7-8 the day; a malformed
                        ' value makes CInt or the Date constructor throw, which ends in the blank
                        ' state.
                        PurchaseLastCheck = New Date(CInt(Mid(Dat1, 1, 4)), CInt(Mid(Dat1, 5, 2)), CInt(Mid(Dat1, 7, 2)))

                        ' Each link hashes the date text again with the previous hash appended:
                        ' dt1 = H(date), dt2 = H(date & dt1), dt3 = H(date & dt2), matching what
                        ' SavePROD writes, so editing the date alone fails the first comparison.
                        Dim dt1 As String = oHash.Compute(Dat1, clHash.GenOp.ghdoSHA512)
                        Dim dt2 As String = oHash.Compute(Dat1 & dt1, clHash.GenOp.ghdoSHA512)
                        Dim dt3 As String = oHash.Compute(Dat1 & dt2, clHash.GenOp.ghdoSHA512)

                        If StrComp(Dat2, dt1, CompareMethod.Binary) <> 0 Then Throw New SoftwareActivationException("Last Date Invalid.")
                        If StrComp(Dat3, dt2, CompareMethod.Binary) <> 0 Then Throw New SoftwareActivationException("Last Date Invalid.")
                        If StrComp(Dat4, dt3, CompareMethod.Binary) <> 0 Then Throw New SoftwareActivationException("Last Date Invalid.")

                        ' Assigned before the count hashes are checked; if they then fail, the
                        ' catch overwrites it with 999.
                        PurchaseErrorCount = CInt(Num5)

                        Dim nu1 As String = oHash.Compute(Num5, clHash.GenOp.ghdoSHA512)
                        Dim nu2 As String = oHash.Compute(Num5 & nu1, clHash.GenOp.ghdoSHA512)
                        Dim nu3 As String = oHash.Compute(Num5 & nu2, clHash.GenOp.ghdoSHA512)

                        If StrComp(Num6, nu1, CompareMethod.Binary) <> 0 Then Throw New SoftwareActivationException("Error Invalid.")
                        If StrComp(Num7, nu2, CompareMethod.Binary) <> 0 Then Throw New SoftwareActivationException("Error Invalid.")
                        If StrComp(Num8, nu3, CompareMethod.Binary) <> 0 Then Throw New SoftwareActivationException("Error Invalid.")
                    End If

                    ' All four identity fields must be present for a loaded store to count;
                    ' otherwise the catch blanks them all.
                    If Len(ProductID) = 0 Then Throw New SoftwareActivationException("Product ID is blank.")
                    If Len(InstallKey) = 0 Then Throw New SoftwareActivationException("Install Key is blank.")
                    If Len(HDDSerial) = 0 Then Throw New SoftwareActivationException("HDD Serial is blank.")
                    If Len(CompanyName) = 0 Then Throw New SoftwareActivationException("Company Name is blank.")

                Else
                    ProductID = ""
                    InstallKey = ""
                    HDDSerial = ""
                    CompanyName = ""
                    PurchaseLastCheck = Date.Today
                    PurchaseErrorCount = 999
                End If
            Else
                ProductID = ""
                InstallKey = ""
                HDDSerial = ""
                CompanyName = ""
                PurchaseLastCheck = Date.Today
                PurchaseErrorCount = 999
            End If

        Catch ex As Exception
            ProductID = ""
            InstallKey = ""
            HDDSerial = ""
            CompanyName = ""
            PurchaseLastCheck = Date.Today
            PurchaseErrorCount = 999
        End Try
    End Sub

    ''' <summary>
    ''' Writes the current purchase state as a one-row table that replaces the product's store file.
    ''' Identity fields, the date and the count are encrypted with AppGUID. The date and count are
    ''' also written as the chained hashes GetPROD checks, built from the same text, so this method
    ''' and GetPROD must stay in step. A field whose encryption throws is stored as an empty string
    ''' instead of aborting the save; a failure to build or write the file throws
    ''' SoftwareActivationException.
    ''' </summary>
    Private Sub SavePROD()
        Try
            Dim ds As New dsProdSet
            Dim r As dsProdSet.tblProdSetRow
            r = ds.tblProdSet.NewtblProdSetRow
            Dim Dat1 As String
            Dim Dat2 As String
            Dim Dat3 As String
            Dim Dat4 As String

            Dim Num5 As String
            Dim Num6 As String
            Dim Num7 As String
            Dim Num8 As String

            Try
                r.ProdID = oEnc.uEncryptString(ProductID, AppGUID)
            Catch ex As Exception
                r.ProdID = ""
            End Try
            Try
                r.InstallKey = oEnc.uEncryptString(InstallKey, AppGUID)
            Catch ex As Exception
                r.InstallKey = ""
            End Try
            Try
                r.HDDSerial = oEnc.uEncryptString(HDDSerial, AppGUID)
            Catch ex As Exception
                r.HDDSerial = ""
            End Try
            Try
                r.Company = oEnc.uEncryptString(CompanyName, AppGUID)
            Catch ex As Exception
                r.Company = ""
            End Try

            ' Uses the same yyyyMMdd layout that GetPROD parses by character position.
            Dat1 = Format(PurchaseLastCheck, "yyyyMMdd")

            Try
                r.Set1 = oEnc.uEncryptString(Dat1, AppGUID)
            Catch ex As Exception
                r.Set1 = ""
            End Try

            Dim oHash2 As New clHash

            ' Builds the hash chain on the plain date text, in the same order GetPROD rebuilds it.
            Dat2 = oHash2.Compute(Dat1, clHash.GenOp.ghdoSHA512)
            Dat3 = oHash2.Compute(Dat1 & Dat2, clHash.GenOp.ghdoSHA512)
            Dat4 = oHash2.Compute(Dat1 & Dat3, clHash.GenOp.ghdoSHA512)
            Try
                r.Set2 = Dat2
            Catch ex As Exception
                r.Set2 = ""
            End Try
            Try
                r.Set3 = Dat3
            Catch ex As Exception
                r.Set3 = ""
            End Try
            Try
                r.Set4 = Dat4
            Catch ex As Exception
                r.Set4 = ""
            End Try

            ' The count is saved as decimal text, for example 999 after a reset, and the hashes
            ' cover that exact text.
            Num5 = CStr(PurchaseErrorCount)

            Try
                r.Set5 = oEnc.uEncryptString(Num5, AppGUID)
            Catch ex As Exception
                r.Set5 = ""
            End Try

            Num6 = oHash2.Compute(Num5, clHash.GenOp.ghdoSHA512)
            Num7 = oHash2.Compute(Num5 & Num6, clHash.GenOp.ghdoSHA512)
            Num8 = oHash2.Compute(Num5 & Num7, clHash.GenOp.ghdoSHA512)
            Try
                r.Set6 = Num6
            Catch ex As Exception
                r.Set6 = ""
            End Try
            Try
                r.Set7 = Num7
            Catch ex As Exception
                r.Set7 = ""
            End Try
            Try
                r.Set8 = Num8
            Catch ex As Exception
                r.Set8 = ""
            End Try

            ds.tblProdSet.AddtblProdSetRow(r)

            ' Creates the store folder on the first save.
            If System.IO.Directory.Exists(FolderLocation) = False Then
                System.IO.Directory.CreateDirectory(FolderLocation)
            End If

            Dim ownerStream As String = ""
            Select Case AppSettingFor
                Case ObberenApplication.Premium2023
                    ownerStream = PremiumProdSet
                Case ObberenApplication.MobiSales2023
                    ownerStream = MobiSalesProdSet
                Case ObberenApplication.MobiSales2022
                    ownerStream = MobiSalesProdSet2022
                Case ObberenApplication.MobiSales2017
                    ownerStream = MobiSalesProdSet2017
            End Select

            ' WriteXml replaces any existing file at this path, so only the newly built row
            ' remains.
            ds.WriteXml(ownerStream, XmlWriteMode.IgnoreSchema)

        Catch ex As Exception
            Throw New SoftwareActivationException("This application cannot be licensed.")
        End Try
    End Sub

    ''' <summary>
    ''' Loads the lease date and error count from the lease store using AppGUIDLease. The stored
    ''' product ID must equal the hash of the InstallKey and HDDSerial already loaded by GetPROD, so
    ''' this call depends on running after it, and the purchase identity fields must also be
    ''' non-empty. Any failure, a missing file or an empty table leaves LeaseLastCheck at today and
    ''' LeaseErrorCount at 999, without touching the purchase fields.
    ''' </summary>
    Private Sub GetPRODLease()
        Try
            Dim ProdS As String = ""
            Select Case AppSettingFor
                Case ObberenApplication.Premium2023
                    ProdS = PremiumProdSetL
                Case ObberenApplication.MobiSales2023
                    ProdS = MobiSalesProdSetL
                Case ObberenApplication.MobiSales2022
                    ProdS = MobiSalesProdSetL2022
                Case ObberenApplication.MobiSales2017
                    ProdS = MobiSalesProdSetL2017
                Case Else
                    Exit Sub
            End Select

            If New IO.FileInfo(ProdS).Exists = True Then
                Dim ds As New dsProdSetL
                ds.ReadXml(ProdS, XmlReadMode.IgnoreSchema)

                If ds.tblProdSetL.Rows.Count > 0 Then
                    Dim r As dsProdSetL.tblProdSetLRow
                    r = ds.tblProdSetL.Rows(0)
                    Dim Dat1 As String = ""
                    Dim Dat2 As String = ""
                    Dim Dat3 As String = ""
                    Dim Dat4 As String = ""
                    Dim Num5 As String = ""
                    Dim Num6 As String = ""
                    Dim Num7 As String = ""
                    Dim Num8 As String = ""
                    Dim oHash As New clHash
                    Dim LProductID As String = ""

                    ' Unlike the purchase store, a missing Set1 is not treated as a new row: an
                    ' empty date makes the CInt calls below throw.
                    If r.IsProdIDNull = False Then LProductID = oEnc.uDecryptString(r.ProdID, AppGUIDLease)
                    If r.IsSet1Null = False Then Dat1 = oEnc.uDecryptString(r.Set1, AppGUIDLease)
                    If r.IsSet2Null = False Then Dat2 = r.Set2
                    If r.IsSet3Null = False Then Dat3 = r.Set3
                    If r.IsSet4Null = False Then Dat4 = r.Set4
                    If r.IsSet5Null = False Then Num5 = oEnc.uDecryptString(r.Set5, AppGUIDLease)
                    If r.IsSet6Null = False Then Num6 = r.Set6
                    If r.IsSet7Null = False Then Num7 = r.Set7
                    If r.IsSet8Null = False Then Num8 = r.Set8

                    If Len(LProductID) = 0 Then Throw New SoftwareActivationException("Product ID is blank.")
                    ' Ties the lease store to the current purchase identity; a lease file written
                    ' for another install key or disk fails here.
                    If StrComp(LProductID, ComputeProductID(InstallKey, HDDSerial), CompareMethod.Binary) <> 0 Then Throw New SoftwareActivationException("Product ID is invalid.")

                    LeaseLastCheck = New Date(CInt(Mid(Dat1, 1, 4)), CInt(Mid(Dat1, 5, 2)), CInt(Mid(Dat1, 7, 2)))

                    ' Uses the same hash chains as GetPROD, over the lease date and the lease
                    ' count.
                    Dim asdf1 As String = oHash.Compute(Dat1, clHash.GenOp.ghdoSHA512)
                    Dim asdf2 As String = oHash.Compute(Dat1 & asdf1, clHash.GenOp.ghdoSHA512)
                    Dim asdf3 As String = oHash.Compute(Dat1 & asdf2, clHash.GenOp.ghdoSHA512)

                    If StrComp(Dat2, asdf1, CompareMethod.Binary) <> 0 Then Throw New SoftwareActivationException("Last Date Invalid.")
                    If StrComp(Dat3, asdf2, CompareMethod.Binary) <> 0 Then Throw New SoftwareActivationException("Last Date Invalid.")
                    If StrComp(Dat4, asdf3, CompareMethod.Binary) <> 0 Then Throw New SoftwareActivationException("Last Date Invalid.")

                    LeaseErrorCount = CInt(Num5)

                    Dim jkl1 As String = oHash.Compute(Num5, clHash.GenOp.ghdoSHA512)
                    Dim jkl2 As String = oHash.Compute(Num5 & jkl1, clHash.GenOp.ghdoSHA512)
                    Dim jkl3 As String = oHash.Compute(Num5 & jkl2, clHash.GenOp.ghdoSHA512)

                    If StrComp(Num6, jkl1, CompareMethod.Binary) <> 0 Then Throw New SoftwareActivationException("Error Invalid.")
                    If StrComp(Num7, jkl2, CompareMethod.Binary) <> 0 Then Throw New SoftwareActivationException("Error Invalid.")
                    If StrComp(Num8, jkl3, CompareMethod.Binary) <> 0 Then Throw New SoftwareActivationException("Error Invalid.")

                    If Len(ProductID) = 0 Then Throw New SoftwareActivationException("Product ID is blank.")
                    If Len(InstallKey) = 0 Then Throw New SoftwareActivationException("Install Key is blank.")
                    If Len(HDDSerial) = 0 Then Throw New SoftwareActivationException("HDD Serial is blank.")
                    If Len(CompanyName) = 0 Then Throw New SoftwareActivationException("Company Name is blank.")

                Else
                    LeaseLastCheck = Date.Today
                    LeaseErrorCount = 999
                End If
            Else
                LeaseLastCheck = Date.Today
                LeaseErrorCount = 999
            End If
        Catch ex As Exception
            LeaseLastCheck = Date.Today
            LeaseErrorCount = 999
        End Try
    End Sub

    ''' <summary>
    ''' Writes the lease date, the error count and the product ID as a one-row table encrypted with
    ''' AppGUIDLease, in the format GetPRODLease reads. A product outside the Select Case returns
    ''' without writing, and a write failure throws SoftwareActivationException.
    ''' </summary>
    Private Sub SavePRODLease()
        Try
            Dim ds As New dsProdSetL
            Dim r As dsProdSetL.tblProdSetLRow
            r = ds.tblProdSetL.NewtblProdSetLRow
            Dim Dat1 As String
            Dim Dat2 As String
            Dim Dat3 As String
            Dim Dat4 As String

            Dim Num5 As String
            Dim Num6 As String
            Dim Num7 As String
            Dim Num8 As String

            Try
                r.ProdID = oEnc.uEncryptString(ProductID, AppGUIDLease)
            Catch ex As Exception
                r.ProdID = ""
            End Try

            ' Uses the yyyyMMdd layout that GetPRODLease parses by position.
            Dat1 = Format(LeaseLastCheck, "yyyyMMdd")

            Try
                r.Set1 = oEnc.uEncryptString(Dat1, AppGUIDLease)
            Catch ex As Exception
                r.Set1 = ""
            End Try

            Dim oHash2 As New clHash

            Dat2 = oHash2.Compute(Dat1, clHash.GenOp.ghdoSHA512)
            Dat3 = oHash2.Compute(Dat1 & Dat2, clHash.GenOp.ghdoSHA512)
            Dat4 = oHash2.Compute(Dat1 & Dat3, clHash.GenOp.ghdoSHA512)
            Try
                r.Set2 = Dat2
            Catch ex As Exception
                r.Set2 = ""
            End Try
            Try
                r.Set3 = Dat3
            Catch ex As Exception
                r.Set3 = ""
            End Try
            Try
                r.Set4 = Dat4
            Catch ex As Exception
                r.Set4 = ""
            End Try

            ' The hashes cover this exact decimal text of the count.
            Num5 = CStr(LeaseErrorCount)

            Try
                r.Set5 = oEnc.uEncryptString(Num5, AppGUIDLease)
            Catch ex As Exception
                r.Set5 = ""
            End Try

            Num6 = oHash2.Compute(Num5, clHash.GenOp.ghdoSHA512)
            Num7 = oHash2.Compute(Num5 & Num6, clHash.GenOp.ghdoSHA512)
            Num8 = oHash2.Compute(Num5 & Num7, clHash.GenOp.ghdoSHA512)
            Try
                r.Set6 = Num6
            Catch ex As Exception
                r.Set6 = ""
            End Try
            Try
                r.Set7 = Num7
            Catch ex As Exception
                r.Set7 = ""
            End Try
            Try
                r.Set8 = Num8
            Catch ex As Exception
                r.Set8 = ""
            End Try

            ds.tblProdSetL.AddtblProdSetLRow(r)

            If System.IO.Directory.Exists(FolderLocationL) = False Then
                System.IO.Directory.CreateDirectory(FolderLocationL)
            End If

            Dim ownerStream As String = ""
            Select Case AppSettingFor
                Case ObberenApplication.Premium2023
                    ownerStream = PremiumProdSetL
                Case ObberenApplication.MobiSales2023
                    ownerStream = MobiSalesProdSetL
                Case ObberenApplication.MobiSales2022
                    ownerStream = MobiSalesProdSetL2022
                Case ObberenApplication.MobiSales2017
                    ownerStream = MobiSalesProdSetL2017
                Case Else
                    Exit Sub
            End Select

            ds.WriteXml(ownerStream, XmlWriteMode.IgnoreSchema)

        Catch ex As Exception
            Throw New SoftwareActivationException("This application cannot be licensed.")
        End Try
    End Sub

    ''' <summary>
    ''' Loads AppGUID from the product's key file, where it sits unencrypted in the first row's GUID
    ''' column. If the file is missing, unreadable or has no GUID, Premium2023 first tries once to
    ''' copy the enterprise key file into place and read it again. The tried flag stops a second
    ''' copy attempt, so the next failure falls through to CreateGUID; every other product creates a
    ''' new key straight away. If AppGUID is still empty at the end, or anything throws,
    ''' construction fails with SoftwareActivationException.
    ''' </summary>
    Private Sub GetGUID()
        Try
            Dim ProdSet As String = ""
            Dim Enterprise As String = ""
            Dim tried As Boolean = False

            Select Case AppSettingFor
                Case ObberenApplication.Premium2023
                    ProdSet = GPremiumProdSet
                    Enterprise = GEnterpriseProdSet
                Case ObberenApplication.MobiSales2023
                    ProdSet = GMobiSalesProdSet
                Case ObberenApplication.MobiSales2022
                    ProdSet = GMobiSalesProdSet2022
                Case ObberenApplication.MobiSales2017
                    ProdSet = GMobiSalesProdSet2017
            End Select

502:
            If New IO.FileInfo(ProdSet).Exists = True Then
                Dim DataTestingValue As String = ""

                Dim ods As New dsGProdSet
                Dim r As dsGProdSet.tblGProdSetRow

                Try
                    ods.ReadXml(ProdSet, XmlReadMode.IgnoreSchema)
                Catch ex As Exception
                    ' Jumps to the recovery path at label 500 instead of throwing.
                    GoTo 500
                End Try

                If ods.tblGProdSet.Rows.Count > 0 Then
                    r = ods.tblGProdSet.Rows(0)
                    If r.IsGUIDNull = False Then DataTestingValue = r.GUID
                End If
                ' A row with a blank GUID is treated the same as a missing file.
                If Len(DataTestingValue) <> 0 Then
                    AppGUID = DataTestingValue
                    GoTo 501
                End If
            End If

500:
            If AppSettingFor = ObberenApplication.Premium2023 And tried = False Then
                If New IO.FileInfo(Enterprise).Exists = True Then

                    tried = True
                    Try
                        ' File.Copy without overwrite throws when the target already exists, as
                        ' with an unreadable file; that error is swallowed, the reread at label
                        ' 502 fails again, and control falls through to CreateGUID.
                        System.IO.File.Copy(Enterprise, ProdSet)
                    Catch
                    End Try
                    GoTo 502
                Else
                    CreateGUID()
                End If
            Else
                CreateGUID()
            End If

501:
            ' CreateGUID sets AppGUID only after writing the file, so an empty value here means no
            ' key could be obtained.
            If Len(AppGUID) = 0 Then Throw New SoftwareActivationException("This application cannot be licensed.")

        Catch ex As Exception
            Throw New SoftwareActivationException("This application cannot be licensed.")
        End Try

    End Sub

    ''' <summary>
    ''' Writes a key file holding a new random GUID, or the one passed in, and makes it the current
    ''' AppGUID. The creation moment is stored field by field (year, month, day, hour, minute,
    ''' second), each encrypted with Ownership, and the file's creation, access and write times are
    ''' set to that same moment. AppGUID changes only after the write succeeds; any error throws
    ''' SoftwareActivationException and leaves the old key in place. A caller that replaces the key
    ''' must save the purchase store afterwards so the store is encrypted with the new value.
    ''' </summary>
    Private Sub CreateGUID(Optional ByVal strAppGUID As String = "")
        Try
            Dim NewGUID As String
            ' The optional argument is read through .Length, so it must not be Nothing; every call
            ' in this class omits it and gets a new GUID.
            If strAppGUID.Length > 0 Then
                NewGUID = strAppGUID
            Else
                NewGUID = Guid.NewGuid.ToString
            End If

            Dim ds As New dsGProdSet
            Dim r As dsGProdSet.tblGProdSetRow
            r = ds.tblGProdSet.NewtblGProdSetRow
            r.GUID = NewGUID
            ' A single Now value feeds every stored component and all three file times, so they
            ' agree exactly.
            Dim dtDate As Date = Now
            Try
                r.Set1 = oEnc.uEncryptString(dtDate.Year.ToString, Ownership)
            Catch ex As Exception
                r.Set1 = ""
            End Try

            Try
                r.Set2 = oEnc.uEncryptString(dtDate.Month.ToString, Ownership)
            Catch ex As Exception
                r.Set2 = ""
            End Try

            Try
                r.Set3 = oEnc.uEncryptString(dtDate.Day.ToString, Ownership)
            Catch ex As Exception
                r.Set3 = ""
            End Try

            Try
                r.Set4 = oEnc.uEncryptString(dtDate.Hour.ToString, Ownership)
            Catch ex As Exception
                r.Set4 = ""
            End Try

            Try
                r.Set5 = oEnc.uEncryptString(dtDate.Minute.ToString, Ownership)
            Catch ex As Exception
                r.Set5 = ""
            End Try

            Try
                r.Set6 = oEnc.uEncryptString(dtDate.Second.ToString, Ownership)
            Catch ex As Exception
                r.Set6 = ""
            End Try

            ds.tblGProdSet.AddtblGProdSetRow(r)

            If System.IO.Directory.Exists(GFolderLocation) = False Then
                System.IO.Directory.CreateDirectory(GFolderLocation)
            End If

            Dim ownerStream As String = ""
            Select Case AppSettingFor
                Case ObberenApplication.Premium2023
                    ownerStream = GPremiumProdSet
                Case ObberenApplication.MobiSales2023
                    ownerStream = GMobiSalesProdSet
                Case ObberenApplication.MobiSales2022
                    ownerStream = GMobiSalesProdSet2022
                Case ObberenApplication.MobiSales2017
                    ownerStream = GMobiSalesProdSet2017
            End Select

            ' Replaces any existing key file, so the previous GUID is gone once this succeeds.
            ds.WriteXml(ownerStream, XmlWriteMode.IgnoreSchema)

            IO.File.SetCreationTime(ownerStream, dtDate)
            IO.File.SetLastAccessTime(ownerStream, dtDate)
            IO.File.SetLastWriteTime(ownerStream, dtDate)

            AppGUID = NewGUID
        Catch ex As Exception
            Throw New SoftwareActivationException("This application cannot be licensed.")
        End Try


    End Sub

    ''' <summary>
    ''' Lease counterpart of GetGUID: it uses the same lookup, the same one-time enterprise copy for
    ''' Premium2023 and the same fallback, here to CreateGUIDLease, and fills AppGUIDLease from the
    ''' lease key files.
    ''' </summary>
    Private Sub GetGUIDLease()
        Try
            Dim ProdSet As String = ""
            Dim Enterprise As String = ""
            Dim tried As Boolean = False

            Select Case AppSettingFor
                Case ObberenApplication.Premium2023
                    ProdSet = LPremiumProdSet
                    Enterprise = LEnterpriseProdSet
                Case ObberenApplication.MobiSales2023
                    ProdSet = LMobiSalesProdSet
                Case ObberenApplication.MobiSales2022
                    ProdSet = LMobiSalesProdSet2022
                Case ObberenApplication.MobiSales2017
                    ProdSet = LMobiSalesProdSet2017
                Case Else
                    Exit Sub
            End Select

602:
            If New IO.FileInfo(ProdSet).Exists = True Then
                Dim DataTestingValue As String = ""

                Dim ods As New dsGProdSet
                Dim r As dsGProdSet.tblGProdSetRow

                Try
                    ods.ReadXml(ProdSet, XmlReadMode.IgnoreSchema)
                Catch ex As Exception
                    GoTo 600
                End Try

                If ods.tblGProdSet.Rows.Count > 0 Then
                    r = ods.tblGProdSet.Rows(0)
                    If r.IsGUIDNull = False Then DataTestingValue = r.GUID
                End If
                If Len(DataTestingValue) <> 0 Then
                    AppGUIDLease = DataTestingValue
                    GoTo 601
                End If
            End If

600:
            If AppSettingFor = ObberenApplication.Premium2023 And tried = False Then
                If New IO.FileInfo(Enterprise).Exists = True Then

                    tried = True
                    Try
                        System.IO.File.Copy(Enterprise, ProdSet)
                    Catch
                    End Try
                    GoTo 602
                Else
                    CreateGUIDLease()
                End If
            Else
                CreateGUIDLease()
            End If

601:
            If Len(AppGUIDLease) = 0 Then Throw New SoftwareActivationException("This application cannot be licensed.")

        Catch ex As Exception
            Throw New SoftwareActivationException("This application cannot be licensed.")
        End Try
    End Sub

    ''' <summary>
    ''' Lease counterpart of CreateGUID: it writes the lease key file with the same timestamp fields
    ''' and file times, and sets AppGUIDLease only after a successful write.
    ''' </summary>
    Private Sub CreateGUIDLease(Optional ByVal strAppGUIDLease As String = "")
        Try
            Dim NewGUID As String
            If strAppGUIDLease.Length > 0 Then
                NewGUID = strAppGUIDLease
            Else
                NewGUID = Guid.NewGuid.ToString
            End If

            Dim ds As New dsGProdSet
            Dim r As dsGProdSet.tblGProdSetRow
            r = ds.tblGProdSet.NewtblGProdSetRow
            r.GUID = NewGUID
            Dim dtDate As Date = Now
            Try
                r.Set1 = oEnc.uEncryptString(dtDate.Year.ToString, Ownership)
            Catch ex As Exception
                r.Set1 = ""
            End Try

            Try
                r.Set2 = oEnc.uEncryptString(dtDate.Month.ToString, Ownership)
            Catch ex As Exception
                r.Set2 = ""
            End Try

            Try
                r.Set3 = oEnc.uEncryptString(dtDate.Day.ToString, Ownership)
            Catch ex As Exception
                r.Set3 = ""
            End Try

            Try
                r.Set4 = oEnc.uEncryptString(dtDate.Hour.ToString, Ownership)
            Catch ex As Exception
                r.Set4 = ""
            End Try

            Try
                r.Set5 = oEnc.uEncryptString(dtDate.Minute.ToString, Ownership)
            Catch ex As Exception
                r.Set5 = ""
            End Try

            Try
                r.Set6 = oEnc.uEncryptString(dtDate.Second.ToString, Ownership)
            Catch ex As Exception
                r.Set6 = ""
            End Try

            ds.tblGProdSet.AddtblGProdSetRow(r)

            If System.IO.Directory.Exists(LFolderLocation) = False Then
                System.IO.Directory.CreateDirectory(LFolderLocation)
            End If

            Dim ownerStream As String = ""
            Select Case AppSettingFor
                Case ObberenApplication.Premium2023
                    ownerStream = LPremiumProdSet
                Case ObberenApplication.MobiSales2023
                    ownerStream = LMobiSalesProdSet
                Case ObberenApplication.MobiSales2022
                    ownerStream = LMobiSalesProdSet2022
                Case ObberenApplication.MobiSales2017
                    ownerStream = LMobiSalesProdSet2017
                Case Else
                    Exit Sub
            End Select

            ds.WriteXml(ownerStream, XmlWriteMode.IgnoreSchema)

            IO.File.SetCreationTime(ownerStream, dtDate)
            IO.File.SetLastAccessTime(ownerStream, dtDate)
            IO.File.SetLastWriteTime(ownerStream, dtDate)

            AppGUIDLease = NewGUID
        Catch ex As Exception
            Throw New SoftwareActivationException("This application cannot be licensed.")
        End Try

    End Sub

    ''' <summary>
    ''' Builds a 30-digit random activation key for use with TestActivationCode. Rnd returns a value
    ''' in [0, 1), so Int(10 * Rnd + 1) lies between 1 and 10, and 10 is mapped to 0, giving one
    ''' digit from 0 to 9 per pass. Each pass appends exactly one character, so the loop runs 30
    ''' times.
    ''' </summary>
    Public Function GenerateActKey() As String
        Dim ActKey As String = ""

        While Len(ActKey) <> 30
            Randomize(Environment.TickCount)
            Dim l As Integer
            l = CInt(Int((10 * Rnd()) + 1))
            If l >= 10 Then l = 0
            ActKey = ActKey & l
        End While

        GenerateActKey = ActKey
    End Function

    ''' <summary>
    ''' Checks an activation code against its 30-digit key. The key is split into six 5-digit
    ''' segments, and each is passed through the product's digit transform: ComputeDigitsEnt for
    ''' Premium2023 and ComputeDigitsMobi for the MobiSales products, each returning a five-digit
    ''' number. The results are joined in the order 5, 1, 6, 3, 4, 2 and must equal the code
    ''' exactly. A key or code of any other length returns False, while a non-numeric segment makes
    ''' CInt throw to the caller.
    ''' </summary>
    Public Function TestActivationCode(ByVal ActKey As String, ByVal ActCode As String) As Boolean
        If Len(ActKey) <> 30 Then
            TestActivationCode = False
            Exit Function
        End If
        If Len(ActCode) <> 30 Then
            TestActivationCode = False
            Exit Function
        End If
        ' Start positions 1, 6, 11, 16, 21 and 26 cut the key into consecutive five-character
        ' pieces; leading zeros are lost in the Integer value, so 00123 becomes 123.
        Dim Seg1 As Integer = CInt(Mid(ActKey, 1, 5))
        Dim Seg2 As Integer = CInt(Mid(ActKey, 6, 5))
        Dim Seg3 As Integer = CInt(Mid(ActKey, 11, 5))
        Dim Seg4 As Integer = CInt(Mid(ActKey, 16, 5))
        Dim Seg5 As Integer = CInt(Mid(ActKey, 21, 5))
        Dim Seg6 As Integer = CInt(Mid(ActKey, 26, 5))

        Select Case AppSettingFor
            Case ObberenApplication.Premium2023
                Seg1 = ComputeDigitsEnt(Seg1)
                Seg2 = ComputeDigitsEnt(Seg2)
                Seg3 = ComputeDigitsEnt(Seg3)
                Seg4 = ComputeDigitsEnt(Seg4)
                Seg5 = ComputeDigitsEnt(Seg5)
                Seg6 = ComputeDigitsEnt(Seg6)
            Case ObberenApplication.MobiSales2023, ObberenApplication.MobiSales2022, ObberenApplication.MobiSales2017
                Seg1 = ComputeDigitsMobi(Seg1)
                Seg2 = ComputeDigitsMobi(Seg2)
                Seg3 = ComputeDigitsMobi(Seg3)
                Seg4 = ComputeDigitsMobi(Seg4)
                Seg5 = ComputeDigitsMobi(Seg5)
                Seg6 = ComputeDigitsMobi(Seg6)
        End Select

        ' Each transformed segment has five digits, so the joined string is 30 characters long,
        ' matching the required code length.
        If StrComp(CStr(Seg5) & CStr(Seg1) & CStr(Seg6) & CStr(Seg3) & CStr(Seg4) & CStr(Seg2), ActCode, CompareMethod.Binary) <> 0 Then
            TestActivationCode = False
        Else
            TestActivationCode = True
        End If
    End Function

    ''' <summary>
    ''' Maps a segment value to a five-digit number. Zero is first replaced by 1. The value is then
    ''' multiplied by a fixed factor until it reaches at least 1,000,000,000, and divided by a
    ''' second factor until it lies from 10,000 up to but not including 100,000. If a division drops
    ''' it below 10,000, it is reset to a fixed in-range value, which ends the inner loop. The same
    ''' input always yields the same output, which TestActivationCode relies on.
    ''' </summary>
    Private Function ComputeDigitsEnt(ByVal Digits As Integer) As Integer
        Dim theNum As Decimal
        Dim Returns As Long
        Do
            theNum = CDec(Digits)
            If theNum = 0 Then
                theNum = 1
            End If

            Do While theNum < 1000000000
                theNum = theNum * CDec(3112561 / 1000000)
            Loop

            ' The multiplication leaves the value at 1,000,000,000 or more, so at least one
            ' division always runs before this condition can hold.
            Do Until theNum >= 10000 And theNum < 100000
                theNum = theNum / CDec(29741 / 10000)

                If theNum < 10000 Then
                    theNum = 12098
                End If
            Loop

            ' CLng rounds to the nearest whole number, so the outer loop re-checks the five-digit
            ' range on the rounded result.
            Returns = CLng(theNum)

        Loop While Returns < 10000 Or Returns >= 100000
        ComputeDigitsEnt = CInt(Returns)

    End Function

    ''' <summary>
    ''' Follows the same steps as ComputeDigitsEnt, but with the multiply factor, divide factor and
    ''' fallback value that ComputeDigitsMobi uses, so it gives the same results as that method.
    ''' </summary>
    Private Function ComputeDigitsPrem(ByVal Digits As Integer) As Integer
        Dim theNum As Decimal
        Dim Returns As Long
        Do
            theNum = CDec(Digits)
            If theNum = 0 Then
                theNum = 1
            End If

            Do While theNum < 1000000000
                theNum = theNum * CDec(2712561 / 1000000)
            Loop

            Do Until theNum >= 10000 And theNum < 100000
                theNum = theNum / CDec(23385 / 10000)

                If theNum < 10000 Then
                    theNum = 55812
                End If
            Loop

            Returns = CLng(theNum)

        Loop While Returns < 10000 Or Returns >= 100000
        ComputeDigitsPrem = CInt(Returns)
    End Function

    ''' <summary>
    ''' Uses the same factors and fallback as ComputeDigitsEnt, so it returns the same value for
    ''' every input.
    ''' </summary>
    Private Function ComputeDigitsRST(ByVal Digits As Integer) As Integer
        Dim theNum As Decimal
        Dim Returns As Long
        Do
            theNum = CDec(Digits)
            If theNum = 0 Then
                theNum = 1
            End If

            Do While theNum < 1000000000
                theNum = theNum * CDec(3112561 / 1000000)
            Loop

            Do Until theNum >= 10000 And theNum < 100000
                theNum = theNum / CDec(29741 / 10000)

                If theNum < 10000 Then
                    theNum = 12098
                End If
            Loop

            Returns = CLng(theNum)

        Loop While Returns < 10000 Or Returns >= 100000
        ComputeDigitsRST = CInt(Returns)
    End Function


    ''' <summary>
    ''' Digit transform used for all three MobiSales products in TestActivationCode; it follows the
    ''' same steps as ComputeDigitsEnt but with different multiply and divide factors and a
    ''' different fallback value.
    ''' </summary>
    Private Function ComputeDigitsMobi(ByVal Digits As Integer) As Integer
        Dim theNum As Decimal
        Dim Returns As Long
        Do
            theNum = CDec(Digits)
            If theNum = 0 Then
                theNum = 1
            End If

            Do While theNum < 1000000000
                theNum = theNum * CDec(2712561 / 1000000)
            Loop

            Do Until theNum >= 10000 And theNum < 100000
                theNum = theNum / CDec(23385 / 10000)

                If theNum < 10000 Then
                    theNum = 55812
                End If
            Loop

            Returns = CLng(theNum)

        Loop While Returns < 10000 Or Returns >= 100000
        ComputeDigitsMobi = CInt(Returns)

    End Function

#Region "Ownership of Activation Data"

    ''' <summary>
    ''' Returns the company name currently held, which is blank after any reset or failed load.
    ''' </summary>
    Function GetCompanyName() As Object
        Return CompanyName
    End Function

    ''' <summary>
    ''' Returns the raw InstallKey, without the hyphen grouping that CheckActivationValid applies
    ''' for display.
    ''' </summary>
    Function GetInstallKey() As Object
        Return InstallKey
    End Function
#End Region

End Class
