Imports System.IO

''' <summary>
''' The settings kept under CommonApplicationData: clServerSetDBSMS, clServerSetIndividual,
''' clServerSetRST and clServerSetSMS.
''' </summary>
Public Class InstanceSettingsTests
    Implements IDisposable

    ''' <summary>
    ''' All of these settings files live under CommonApplicationData in this folder; xUnit builds a
    ''' new instance for each test and disposes it afterwards, so every test starts with the folder
    ''' absent.
    ''' </summary>
    Private ReadOnly Folder As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Obberen\"

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Recursive delete; the Exists check avoids DirectoryNotFoundException when a test wrote
        ' nothing.
        If Directory.Exists(Folder) Then Directory.Delete(Folder, True)
    End Sub

    Private Sub WriteRow(ByVal FileName As String, ByVal DataSetName As String, ByVal Table As String, ByVal Columns As String)
        Directory.CreateDirectory(Folder)
        ' Builds a minimal DataSet XML by hand. For example, ("RSTServSet13.xml",
        ' "dsServerSetRST", "tblServerSet", "<InstanceName>X</InstanceName>") writes
        ' "<dsServerSetRST><tblServerSet><InstanceName>X</InstanceName></tblServerSet></dsServerSetRST>".
        ' Columns is inserted as raw XML, so it must already be well formed.
        File.WriteAllText(Folder & FileName, "<" & DataSetName & "><" & Table & ">" & Columns & "</" & Table & "></" & DataSetName & ">")
    End Sub

    Private Shared Function OtherKey(ByVal Value As String) As String
        Return New clEncryption().uEncryptString(Value, "<SETTINGS_KEY_OTHER>")
    End Function

    <Fact>
    Public Sub DBSMSListIsReadBack()
        Dim ServSet As New clServerSetDBSMS(clServerSetDBSMS.ObberenApplication.SMS2013)
        ' Only filters and operators 1 and 4 are set, so the round trip also checks that the unset
        ' slots 2 and 3 come back as False and 0.
        ServSet.Add(New clServerSetDB With {.ServerName = "Crm", .ServerLocation = "CRMPC", .UserName = "sa", .Password = "pw", .Port = 1500,
            .DatabaseName = "Crm", .TableName = "Contacts", .mFilter1Checked = True, .mFilter4Checked = True, .mField1 = "City", .mField4 = "Region",
            .mOperator1 = 2, .mOperator4 = 5, .mFiltText1 = "Oslo", .mFiltText4 = "North", .mNameField = "Name", .mCellField = "Cell",
            .mCompanyField = "Company", .mSortField = "Name"})
        ServSet.Add(New clServerSetDB With {.ServerName = "Other"})
        ' The read-back below is a fresh instance, so every value it holds must come from the
        ' saved file.
        ServSet.SaveSettings()

        Dim ReadBack As New clServerSetDBSMS(clServerSetDBSMS.ObberenApplication.SMS2013)
        Assert.Equal(2, ReadBack.Count)
        ' The test expects ActiveServer of the reloaded list to be the entry that was saved first.
        Dim Saved As clServerSetDB = ServSet(0), Loaded As clServerSetDB = ReadBack.ActiveServer
        Assert.Equal({Saved.ServerName, Saved.ServerLocation, Saved.UserName, Saved.Password, Saved.PortString, Saved.DatabaseName, Saved.TableName,
                      Saved.mField1, Saved.mField4, Saved.mFiltText1, Saved.mFiltText4, Saved.mNameField, Saved.mCellField, Saved.mCompanyField, Saved.mSortField},
                     {Loaded.ServerName, Loaded.ServerLocation, Loaded.UserName, Loaded.Password, Loaded.PortString, Loaded.DatabaseName, Loaded.TableName,
                      Loaded.mField1, Loaded.mField4, Loaded.mFiltText1, Loaded.mFiltText4, Loaded.mNameField, Loaded.mCellField, Loaded.mCompanyField, Loaded.mSortField})
        Assert.Equal({True, False, False, True}, {Loaded.mFilter1Checked, Loaded.mFilter2Checked, Loaded.mFilter3Checked, Loaded.mFilter4Checked})
        Assert.Equal({2, 0, 0, 5}, {Loaded.mOperator1, Loaded.mOperator2, Loaded.mOperator3, Loaded.mOperator4})
    End Sub

    <Fact>
    Public Sub DBSMSUserNameUnderAnotherKeyLoadsBlank()
        ' A hand-made SMS2013 file: UserName under the other key, Password under the 2013 key, and
        ' Port in plain text.
        WriteRow("SMSDBServSet13.xml", "dsServerSet", "tblServers", "<ServerName>Crm</ServerName><UserName>" & OtherKey("sa") &
                 "</UserName><Password>" & New clEncryption().uEncryptString("pw", "<SETTINGS_KEY_2013>") & "</Password><Port>1500</Port>")

        Dim Loaded As clServerSetDB = New clServerSetDBSMS(clServerSetDBSMS.ObberenApplication.SMS2013).ActiveServer
        ' The undecryptable UserName loads as "" instead of throwing or keeping the cipher text,
        ' while Password decrypts. PortString gives ",1500" for port 1500.
        Assert.Equal({"Crm", "", "pw", ",1500"}, {Loaded.ServerName, Loaded.UserName, Loaded.Password, Loaded.PortString})
    End Sub

    <Fact>
    Public Sub IndividualSettingsAreReadBack()
        Assert.False(New clServerSetIndividual(clServerSetIndividual.ObberenApplication.Individual2013).IsSetup)

        ' Saves through the 2012 edition; the checks below expect the 2013 edition to read these
        ' values and no IndServSet12.xml to exist.
        Dim Settings As New clServerSetIndividual(clServerSetIndividual.ObberenApplication.Individual2012)
        Assert.False(Settings.IsSetup)
        Settings.InstanceName = "PC\SQL2012"
        Settings.UserName = "sa"
        Settings.Password = "pw"
        Settings.SaveSettings()

        Dim ReadBack As New clServerSetIndividual(clServerSetIndividual.ObberenApplication.Individual2013)
        Assert.True(ReadBack.IsSetup)
        Assert.Equal({"PC\SQL2012", "sa", "pw"}, {ReadBack.InstanceName, ReadBack.UserName, ReadBack.Password})
        Assert.False(File.Exists(Folder & "IndServSet12.xml"))
    End Sub

    <Fact>
    Public Sub RSTSettingsAreReadBack()
        Dim Settings As New clServerSetRST With {.InstanceName = "PC\Reports", .UserName = "rs", .Password = "pw"}
        Settings.SaveSettings()

        Dim ReadBack As New clServerSetRST
        Assert.True(ReadBack.IsSetup)
        Assert.Equal({"PC\Reports", "rs", "pw"}, {ReadBack.InstanceName, ReadBack.UserName, ReadBack.Password})
    End Sub

    <Fact>
    Public Sub RSTCredentialsUnderAnotherKeyAreNotSetUp()
        ' InstanceName is in plain text, UserName is under the other key, and there is no Password
        ' element at all.
        WriteRow("RSTServSet13.xml", "dsServerSetRST", "tblServerSet", "<InstanceName>PC\Reports</InstanceName><UserName>" & OtherKey("rs") & "</UserName>")

        Dim Loaded As New clServerSetRST
        ' With the UserName unreadable, the settings count as not set up and UserName reads as "".
        Assert.False(Loaded.IsSetup)
        Assert.Equal("", Loaded.UserName)
    End Sub

    <Fact>
    Public Sub SMSSettingsAreReadBack()
        ' LastReplyID 5000000000 lies beyond Integer.MaxValue, so a correct read-back shows the
        ' Long column and property keep the full value.
        Dim Settings As New clServerSetSMS With {.UserName = "smsuser", .Password = "pw", .LastReplyID = 5000000000L, .SpellCheckDict = 3,
            .Provider = "Gateway", .SenderNumber = "+4712345678"}
        Settings.SaveSettings()

        Dim ReadBack As New clServerSetSMS
        Assert.Equal({"smsuser", "pw", "Gateway", "+4712345678"}, {ReadBack.UserName, ReadBack.Password, ReadBack.Provider, ReadBack.SenderNumber})
        Assert.Equal(5000000000L, ReadBack.LastReplyID)
        Assert.Equal(3, ReadBack.SpellCheckDict)
    End Sub
End Class
