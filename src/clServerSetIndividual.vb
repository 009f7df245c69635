' Holds one instance name and credential pair for a chosen Individual application version, read
' from that version's XML file when the object is constructed. The constructor picks both the file
' and the decryption key from the enum value, reads only the first row of dsServerSetBasic, and
' sets IsSetup to show whether a row was found. SaveSettings always writes the 2013 file with the
' 2013 key, so settings loaded from the 2011 or 2012 file are saved into the 2013 file.
Imports System.IO
Imports NorreLio.Obberen.Common.ServerSetDatabase

Public Class clServerSetIndividual
    Dim AppSettingFor As ObberenApplication
    ''' <summary>
    ''' Each key belongs to one version's file. The constructor pairs them by the same enum value,
    ''' so a file is only decrypted with its own version's key.
    ''' </summary>
    Private Const Ownership = "<SETTINGS_KEY_2013>"
    Private Const Ownership2011 = "<SETTINGS_KEY_2011>"
    Private Const Ownership2012 = "<SETTINGS_KEY_2012>"
    Private FolderLocation As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Obberen\"
    Private IndividualServerSet As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Obberen\IndServSet13.xml"
    Private IndividualServerSet2011 As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Obberen\IndServSet11.xml"
    Private IndividualServerSet2012 As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Obberen\IndServSet12.xml"
    ''' <summary>
    ''' True only when the file exists and has at least one row, even if both credentials failed to
    ''' decrypt and were left empty.
    ''' </summary>
    Public IsSetup As Boolean = False
    Public InstanceName As String = ""
    Public UserName As String = ""
    Public Password As String = ""
    Public Sub New(ByVal PalladApp As ObberenApplication)
        Me.AppSettingFor = PalladApp

        Dim SettingFile As String = ""
        Select Case AppSettingFor
            Case ObberenApplication.Individual2013
                SettingFile = IndividualServerSet
            Case ObberenApplication.Individual2012
                SettingFile = IndividualServerSet2012
            Case ObberenApplication.Individual2011
                SettingFile = IndividualServerSet2011
        End Select

        ' There is no Try here. An unmatched enum value leaves the path empty, which makes
        ' FileInfo throw, and errors from ReadXml also reach the caller.
        Dim fiServSet As FileInfo = New FileInfo(SettingFile)
        If fiServSet.Exists Then
            Dim oEnc As clEncryption = New clEncryption
            Dim dsServSet As dsServerSetBasic = New dsServerSetBasic()
            dsServSet.ReadXml(SettingFile, System.Data.XmlReadMode.IgnoreSchema)

            If dsServSet.tblServerSet.Rows.Count > 0 Then
                ' Only the first row is used, and any further rows in the file are ignored.
                Dim rowServerSet As dsServerSetBasic.tblServerSetRow = dsServSet.tblServerSet.Rows(0)
                If Not rowServerSet.IsInstanceNameNull Then Me.InstanceName = rowServerSet.InstanceName
                If Not rowServerSet.IsUserNameNull Then
                    Try
                        ' The key follows the version, and a failed decrypt blanks only UserName,
                        ' leaving the other fields as read.
                        Select Case AppSettingFor
                            Case ObberenApplication.Individual2013
                                Me.UserName = oEnc.uDecryptString(rowServerSet.UserName, Ownership)
                            Case ObberenApplication.Individual2012
                                Me.UserName = oEnc.uDecryptString(rowServerSet.UserName, Ownership2012)
                            Case ObberenApplication.Individual2011
                                Me.UserName = oEnc.uDecryptString(rowServerSet.UserName, Ownership2011)
                        End Select
                    Catch ex As Exception
                        Me.UserName = ""
                    End Try
                End If
                If Not rowServerSet.IsPasswordNull Then
                    Try
                        Select Case AppSettingFor
                            Case ObberenApplication.Individual2013
                                Me.Password = oEnc.uDecryptString(rowServerSet.Password, Ownership)
                            Case ObberenApplication.Individual2012
                                Me.Password = oEnc.uDecryptString(rowServerSet.Password, Ownership2012)
                            Case ObberenApplication.Individual2011
                                Me.Password = oEnc.uDecryptString(rowServerSet.Password, Ownership2011)
                        End Select
                    Catch ex As Exception
                        Me.Password = ""
                    End Try
                End If

                Me.IsSetup = True
            Else
                Me.IsSetup = False
            End If
        Else
            Me.IsSetup = False
        End If
    End Sub
    ''' <summary>
    ''' Replaces IndServSet13.xml with a single row whatever AppSettingFor is. Encryption errors are
    ''' not caught and reach the caller.
    ''' </summary>
    Public Sub SaveSettings()
        Dim DatasetServerSet As New dsServerSetBasic()

        Dim oEnc As clEncryption = New clEncryption
        Dim ServerSet As dsServerSetBasic.tblServerSetRow = DatasetServerSet.tblServerSet.NewtblServerSetRow

        ServerSet.InstanceName = Me.InstanceName
        ServerSet.UserName = oEnc.uEncryptString(Me.UserName, Ownership)
        ServerSet.Password = oEnc.uEncryptString(Me.Password, Ownership)

        DatasetServerSet.tblServerSet.AddtblServerSetRow(ServerSet)

        If Not Directory.Exists(FolderLocation) Then Directory.CreateDirectory(FolderLocation)

        DatasetServerSet.WriteXml(IndividualServerSet, System.Data.XmlWriteMode.IgnoreSchema)
    End Sub
    ''' <summary>
    ''' Individual2013 is 1, while the older versions use 12 and 11.
    ''' </summary>
    Public Enum ObberenApplication
        Individual2013 = 1
        Individual2012 = 12
        Individual2011 = 11
    End Enum
End Class
