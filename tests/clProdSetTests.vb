Imports System.IO

''' <summary>
''' clProdSet as a new machine sees it, against the licence service stand-in that tests/run
''' starts (it refuses every activation).
''' </summary>
Public Class clProdSetTests
    Implements IDisposable

    Private ReadOnly AppData As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
    ''' <summary>
    ''' The clProdSet constructor for Premium2023 creates PBinary23.zr2 and PBinaryL23.zr2 in this
    ''' folder, as the first test checks.
    ''' </summary>
    Private ReadOnly GuidFolder As String = AppData & "\PKZipLTE\Windows\EULA\1033\"

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Both folders are removed after each test, so every test sees a new machine with no
        ' licence files.
        For Each Folder As String In {AppData & "\PKZipLTE\", AppData & "\Contoso\"}
            If Directory.Exists(Folder) Then Directory.Delete(Folder, True)
        Next
    End Sub

    Private Shared Function NewProdSet() As clProdSet
        Return New clProdSet(clProdSet.ObberenApplication.Premium2023)
    End Function

    Private Shared Sub AssertRefused(ByVal Call_ As Action, ByVal InstallKey As String)
        ' Assert.Throws requires this exact exception type, so a derived type would fail the test.
        Dim ex As SoftwareActivationException = Assert.Throws(Of SoftwareActivationException)(Call_)
        ' The text equals the service's ErrorMessage with the key that was sent, so the client
        ' passes the service's error text through as the exception message.
        Assert.Equal("Product key " & InstallKey & " is not registered.", ex.Message)
    End Sub

    <Fact>
    Public Sub NewMachineRunsAsEvaluationVersion()
        Dim ProdSet As clProdSet = NewProdSet()
        Assert.True(File.Exists(GuidFolder & "PBinary23.zr2"))
        Assert.True(File.Exists(GuidFolder & "PBinaryL23.zr2"))

        PL_RegisteredCompanyName = ""
        ' Both globals are pre-set so the test can see that CheckActivationValid overwrites them,
        ' clearing "x" to "".
        PL_InstallKey = "x"
        Assert.False(ProdSet.CheckActivationValid("DISK-1"))
        Assert.Equal("Evaluation Version", PL_RegisteredCompanyName)
        Assert.Equal("", PL_InstallKey)
    End Sub

    <Fact>
    Public Sub PremiumTakesItsGuidFileFromEnterprise()
        Directory.CreateDirectory(GuidFolder)
        ' An Enterprise 2023 GUID file written before the constructor runs; the constructor is
        ' expected to copy its GUID into the Premium file.
        File.WriteAllText(GuidFolder & "EBinary23.zr2", "<dsGProdSet><tblGProdSet><GUID>enterprise-guid</GUID></tblGProdSet></dsGProdSet>")
        NewProdSet()

        Dim ds As New dsGProdSet
        ' IgnoreSchema loads only into the tables that dsGProdSet already defines.
        ds.ReadXml(GuidFolder & "PBinary23.zr2", XmlReadMode.IgnoreSchema)
        Assert.Equal("enterprise-guid", ds.tblGProdSet.Rows(0)("GUID"))
    End Sub

    <Fact>
    Public Sub OnlineRegistrationIsRefused()
        Dim ProdSet As clProdSet = NewProdSet()
        ' The three calls cover plain, previous-release and password registration; each one must
        ' be refused with its own key in the message.
        AssertRefused(Sub() ProdSet.uPerformRegistration(False, "TRY-KEY-1", "DISK-1", "1.0"), "TRY-KEY-1")
        AssertRefused(Sub() ProdSet.uPerformRegistration(False, "TRY-KEY-2", "DISK-1", "1.0", Release2014:=True, strInstallKey2014:="OLD-KEY"), "TRY-KEY-2")
        AssertRefused(Sub() ProdSet.uPerformRegistration(True, "TRY-KEY-3", "DISK-1", "1.0", "pwd"), "TRY-KEY-3")
        ' After a refusal, no key or company name has been stored.
        Assert.Equal("", ProdSet.GetInstallKey())
        Assert.Equal("", ProdSet.GetCompanyName())
    End Sub

    <Fact>
    Public Sub WrongManualActivationCodeIsRejected()
        Dim ProdSet As clProdSet = NewProdSet()
        Dim ActKey As String = ProdSet.GenerateActKey()
        ' The generated activation key is exactly 30 decimal digits.
        Assert.Matches("^[0-9]{30}$", ActKey)
        Assert.False(ProdSet.TestActivationCode(ActKey, "123"))
        ' Both a code that is too short and a 30-digit code that does not match are rejected.
        Assert.False(ProdSet.TestActivationCode(ActKey, New String("1"c, 30)))

        Dim ex = Assert.Throws(Of SoftwareActivationException)(Sub() ProdSet.uPerformManual(ActKey, New String("1"c, 30), "Company", "ABCP1234", "DISK-1"))
        ' This message never comes from the licence service, so it is the client's own check of
        ' the code.
        Assert.Equal("Activation Code is invalid.", ex.Message)
        Assert.Equal("", ProdSet.GetInstallKey())
    End Sub

    <Fact>
    Public Sub DeactivationIsRefused()
        Dim ProdSet As clProdSet = NewProdSet()
        ' No key is installed, so deactivation sends "" as the key, and "" appears in the message.
        AssertRefused(Sub() ProdSet.PerformDeActivation("1.0"), "")
        AssertRefused(Sub() ProdSet.DeactivateUser("KEY-4", "DISK-1", "", "PC", "Linux", "1.0"), "KEY-4")
        AssertRefused(Sub() ProdSet.PerformDeActivationMobile("KEY-5", "DISK-1", "", "PC", "Linux", "1.0"), "KEY-5")
    End Sub

    <Fact>
    Public Sub EvaluationCopyCannotChangeOrReActivate()
        Dim ProdSet As clProdSet = NewProdSet()
        Dim ex = Assert.Throws(Of SoftwareActivationException)(Sub() ProdSet.ChangeActPassword("old", "new"))
        ' This refusal comes from the client for evaluation copies and is not the service's
        ' message.
        Assert.Equal("Cannot change activation password on demo versions.", ex.Message)

        ' Reactivation does not throw on an evaluation copy, and it leaves the install key empty.
        ProdSet.uPerformReActivation("1.0", True)
        Assert.Equal("", ProdSet.GetInstallKey())
    End Sub

    <Fact>
    Public Sub LicenceQueriesGiveTheServiceAnswers()
        Dim ProdSet As clProdSet = NewProdSet()
        Assert.False(ProdSet.ProductActiveFlag())
        ' The service answers with empty tables, so both queries return zero rows.
        Assert.Equal(0, ProdSet.GetUserCount("KEY-6").Rows.Count)
        Assert.Equal(0, ProdSet.GetExpirationDate().Rows.Count)
    End Sub
End Class
