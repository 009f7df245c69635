Imports System.IO

Public Class clServerSetTests
    Implements IDisposable

    ''' <summary>
    ''' Server lists are kept under roaming ApplicationData in this folder; Dispose removes it after
    ''' each test.
    ''' </summary>
    Private ReadOnly Folder As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\LedgerWorks\"

    Public Sub Dispose() Implements IDisposable.Dispose
        If Directory.Exists(Folder) Then Directory.Delete(Folder, True)
    End Sub

    Private Shared Function NewEntry(ByVal Name As String, ByVal Active As Boolean) As clServerSetDT
        ' Every field is set to a non-default value, and the text depends on Name, so two entries
        ' can be told apart after the round trip.
        Return New clServerSetDT With {.ServerName = Name, .ServerLocation = Name & "\SQLEXPRESS", .UserName = "sa", .Password = "pw-" & Name,
            .Port = 1500, .ActiveServer = Active, .VPNMode = True, .CloudUsername = "cloud", .CloudPassword = "cloudpw", .SerialNumber = "SN-" & Name}
    End Function

    <Theory>
    <InlineData(clServerSet.ObberenApplication.Premium2023)>
    <InlineData(clServerSet.ObberenApplication.Premium2022)>
    <InlineData(clServerSet.ObberenApplication.Enterprise2017)>
    Public Sub SavedListIsReadBack(ByVal Edition As clServerSet.ObberenApplication)
        Dim ServSet As New clServerSet(Edition)
        ServSet.Add(NewEntry("Main", False))
        ServSet.Add(NewEntry("Backup", True))
        ServSet.SaveSettings()

        Dim ReadBack As New clServerSet(Edition)
        Assert.Equal(2, ReadBack.Count)
        For iCnt As Integer = 0 To 1
            Dim Saved As clServerSetDT = ServSet(iCnt), Loaded As clServerSetDT = ReadBack(iCnt)
            Assert.Equal({Saved.ServerName, Saved.ServerLocation, Saved.UserName, Saved.Password, Saved.CloudUsername, Saved.CloudPassword, Saved.SerialNumber},
                         {Loaded.ServerName, Loaded.ServerLocation, Loaded.UserName, Loaded.Password, Loaded.CloudUsername, Loaded.CloudPassword, Loaded.SerialNumber})
            ' Entries saved by SaveSettings are expected to load back with IsEncrypted True.
            Assert.Equal({Saved.Port, Saved.ActiveServer, Saved.VPNMode, True}, {Loaded.Port, Loaded.ActiveServer, Loaded.VPNMode, Loaded.IsEncrypted})
        Next
    End Sub

    <Fact>
    Public Sub PlainTextRowLoadsAsPlainText()
        Directory.CreateDirectory(Folder)
        ' A hand-made plain-text row in the Premium2023 file, as older files might hold it.
        File.WriteAllText(Folder & "PremServSet23.xml", "<dsServerSet><tblServers><ServerName>Old</ServerName><ServerLocation>OLDPC\SQL</ServerLocation><UserName>sa</UserName><Password>pw</Password><Port>1500</Port></tblServers></dsServerSet>")

        Dim ServSet As New clServerSet(clServerSet.ObberenApplication.Premium2023)
        ' Name lookup ignores case: "old" finds "Old".
        Dim Loaded As clServerSetDT = ServSet("old")
        Assert.Equal({"OLDPC\SQL", "sa", "pw"}, {Loaded.ServerLocation, Loaded.UserName, Loaded.Password})
        ' The plain values are used as they are and the entry is marked not encrypted.
        Assert.False(Loaded.IsEncrypted)
        Assert.Equal(",1500", Loaded.PortString)
    End Sub

    <Fact>
    Public Sub ListLookups()
        Dim ServSet As New clServerSet(clServerSet.ObberenApplication.Premium2023)
        Assert.Equal(0, ServSet.Count)
        ServSet.Add(NewEntry("Main", False))
        ServSet.Add(NewEntry("Backup", True))
        ' A duplicate name is accepted, so Count becomes 3.
        ServSet.Add(NewEntry("Main", True))

        ' Lookup by name ignores case and returns the first match, at index 0.
        Assert.Same(ServSet(0), ServSet("MAIN"))
        ' An unknown name gives an empty entry, not Nothing, so callers can read its fields
        ' without a null check.
        Assert.Equal("", ServSet("Unknown").ServerName)
        Assert.Equal(3, ServSet.Count)
        ' ActiveServer is the first entry flagged active, here index 1 rather than index 2.
        Assert.Same(ServSet(1), ServSet.ActiveServer)
        Assert.True(ServSet.Contains("backup"))
        Assert.False(ServSet.Contains("Unknown"))

        Dim First As clServerSetDT = ServSet(0)
        ' Removing "Main" takes out one entry; the next checks show the earlier duplicate stays,
        ' so the later one is removed.
        ServSet.Remove("Main")
        Assert.Equal(2, ServSet.Count)
        Assert.Same(First, ServSet("Main"))
        Assert.Equal("", New clServerSetDT().PortString)
    End Sub
End Class
