' Stores one instance name and credential pair in RSTServSet13.xml under the common application
' data folder, with credentials encrypted by the Ownership key. The constructor reads the first
' row of dsServerSetRST and sets IsSetup. SaveSettings replaces the file with a single row built
' from the public fields.
Imports System.IO
Imports NorreLio.Obberen.Common.ServerSetRST

Public Class clServerSetRST
    Private Const Ownership = "<SETTINGS_KEY_2013>"
    Private FolderLocation As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Obberen\"
    Private RSTServerSet As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Obberen\RSTServSet13.xml"
    Public IsSetup As Boolean = False
    Public InstanceName As String = ""
    Public UserName As String = ""
    Public Password As String = ""
    Public Sub New()
        Try
            Dim fiServSet As FileInfo = New FileInfo(RSTServerSet)
            If fiServSet.Exists Then
                Dim oEnc As clEncryption = New clEncryption
                Dim dsServSet As dsServerSetRST = New dsServerSetRST()
                dsServSet.ReadXml(RSTServerSet, System.Data.XmlReadMode.IgnoreSchema)

                If dsServSet.tblServerSet.Rows.Count > 0 Then
                    Dim rowServerSet As dsServerSetRST.tblServerSetRow = dsServSet.tblServerSet.Rows(0)
                    If Not rowServerSet.IsInstanceNameNull Then Me.InstanceName = rowServerSet.InstanceName
                    ' There is no per-field catch. A CryptographicException from either decrypt
                    ' jumps to the Catch, so fields assigned before it keep their values while
                    ' IsSetup becomes False. For example, InstanceName can be set while Password
                    ' stays "".
                    If Not rowServerSet.IsUserNameNull Then Me.UserName = oEnc.uDecryptString(rowServerSet.UserName, Ownership)
                    If Not rowServerSet.IsPasswordNull Then Me.Password = oEnc.uDecryptString(rowServerSet.Password, Ownership)

                    Me.IsSetup = True
                Else
                    Me.IsSetup = False
                End If
            Else
                Me.IsSetup = False
            End If
        Catch ex As System.Security.Cryptography.CryptographicException
            Me.IsSetup = False
        End Try
    End Sub
    ''' <summary>
    ''' Always writes exactly one row and overwrites any earlier file. The folder is created first
    ''' if missing.
    ''' </summary>
    Public Sub SaveSettings()
        Dim DatasetServerSet As New dsServerSetRST()

        Dim oEnc As clEncryption = New clEncryption
        Dim ServerSet As dsServerSetRST.tblServerSetRow = DatasetServerSet.tblServerSet.NewtblServerSetRow

        ServerSet.InstanceName = Me.InstanceName
        ServerSet.UserName = oEnc.uEncryptString(Me.UserName, Ownership)
        ServerSet.Password = oEnc.uEncryptString(Me.Password, Ownership)

        DatasetServerSet.tblServerSet.AddtblServerSetRow(ServerSet)

        If Not Directory.Exists(FolderLocation) Then Directory.CreateDirectory(FolderLocation)

        DatasetServerSet.WriteXml(RSTServerSet, System.Data.XmlWriteMode.IgnoreSchema)
    End Sub
End Class
