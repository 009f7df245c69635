Imports System.IO

Public Class clServerSetTests
    Implements IDisposable

    Private ReadOnly Folder As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\LedgerWorks\"

    Public Sub Dispose() Implements IDisposable.Dispose
        If Directory.Exists(Folder) Then Directory.Delete(Folder, True)
    End Sub

    Private Shared Function NewEntry(ByVal Name As String, ByVal Active As Boolean) As clServerSetDT
        Return New clServerSetDT With {.ServerName = Name, .ServerLocation = Name & "\SQLEXPRESS", .UserName = "sa", .Password = "pw-" & Name,
            .Port = 1500, .ActiveServer = Active, .VPNMode = True, .CloudUsername = "cloud", .CloudPassword = "cloudpw", .SerialNumber = "SN-" & Name}
    End Function

    <Fact>
    Public Sub SavedListIsReadBack()
        Dim ServSet As New clServerSet(clServerSet.ObberenApplication.Premium2023)
        ServSet.Add(NewEntry("Main", False))
        ServSet.Add(NewEntry("Backup", True))
        ServSet.SaveSettings()

        Dim ReadBack As New clServerSet(clServerSet.ObberenApplication.Premium2023)
        Assert.Equal(2, ReadBack.Count)
        For iCnt As Integer = 0 To 1
            Dim Saved As clServerSetDT = ServSet(iCnt), Loaded As clServerSetDT = ReadBack(iCnt)
            Assert.Equal({Saved.ServerName, Saved.ServerLocation, Saved.UserName, Saved.Password, Saved.CloudUsername, Saved.CloudPassword, Saved.SerialNumber},
                         {Loaded.ServerName, Loaded.ServerLocation, Loaded.UserName, Loaded.Password, Loaded.CloudUsername, Loaded.CloudPassword, Loaded.SerialNumber})
            Assert.Equal({Saved.Port, Saved.ActiveServer, Saved.VPNMode, True}, {Loaded.Port, Loaded.ActiveServer, Loaded.VPNMode, Loaded.IsEncrypted})
        Next
    End Sub
End Class
