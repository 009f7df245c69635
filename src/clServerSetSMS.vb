' Holds SMS account settings loaded from SMSServSet13.xml and saved back to it: credentials,
' provider, sender number, spell-check dictionary number and the last reply ID. Only the user name
' and password are encrypted with the Ownership key, and the other values are plain columns of
' dsServerSetSMS.
Imports System.IO
Imports NorreLio.Obberen.Common.ServerSetSMS

Public Class clServerSetSMS
    Private Const Ownership = "<SETTINGS_KEY_2013>"
    Private FolderLocation As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Obberen\"
    Private SMSServerSet As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Obberen\SMSServSet13.xml"
    Public UserName As String = ""
    Public Password As String = ""
    ''' <summary>
    ''' Read and written like every other field, so a value set before SaveSettings comes back on
    ''' the next construction.
    ''' </summary>
    Public LastReplyID As Int64 = 0
    Public SpellCheckDict As Integer = 0
    Public Provider As String = ""
    Public SenderNumber As String = ""

    ''' <summary>
    ''' There is no Try. Read or decrypt failures propagate out of New, while a missing file or an
    ''' empty table leaves every field at its default, and no IsSetup flag reports which case
    ''' occurred.
    ''' </summary>
    Public Sub New()
        Dim fiServSet As FileInfo = New FileInfo(SMSServerSet)
        If fiServSet.Exists Then
            Dim oEnc As clEncryption = New clEncryption
            Dim dsServSet As dsServerSetSMS = New dsServerSetSMS()
            dsServSet.ReadXml(SMSServerSet, System.Data.XmlReadMode.IgnoreSchema)

            If dsServSet.tblServerSet.Rows.Count > 0 Then
                ' Only the first row is used, and each column is copied only when present.
                Dim rowServerSet As dsServerSetSMS.tblServerSetRow = dsServSet.tblServerSet.Rows(0)
                If Not rowServerSet.IsUserNameNull Then Me.UserName = oEnc.uDecryptString(rowServerSet.UserName, Ownership)
                If Not rowServerSet.IsPasswordNull Then Me.Password = oEnc.uDecryptString(rowServerSet.Password, Ownership)
                If Not rowServerSet.IsLastReplyIDNull Then Me.LastReplyID = rowServerSet.LastReplyID
                If Not rowServerSet.IsSpellCheckDictNull Then Me.SpellCheckDict = rowServerSet.SpellCheckDict
                If Not rowServerSet.IsProviderNull Then Me.Provider = rowServerSet.Provider
                If Not rowServerSet.IsSenderNumberNull Then Me.SenderNumber = rowServerSet.SenderNumber
            End If
        End If
    End Sub
    ''' <summary>
    ''' Writes every field, defaults included, as one row that replaces the whole file.
    ''' </summary>
    Public Sub SaveSettings()
        Dim DatasetServerSet As New dsServerSetSMS()

        Dim oEnc As clEncryption = New clEncryption
        Dim ServerSet As dsServerSetSMS.tblServerSetRow = DatasetServerSet.tblServerSet.NewtblServerSetRow

        ServerSet.UserName = oEnc.uEncryptString(Me.UserName, Ownership)
        ServerSet.Password = oEnc.uEncryptString(Me.Password, Ownership)
        ServerSet.LastReplyID = Me.LastReplyID
        ServerSet.SpellCheckDict = Me.SpellCheckDict
        ServerSet.Provider = Me.Provider
        ServerSet.SenderNumber = Me.SenderNumber

        DatasetServerSet.tblServerSet.AddtblServerSetRow(ServerSet)

        If Not Directory.Exists(FolderLocation) Then Directory.CreateDirectory(FolderLocation)

        DatasetServerSet.WriteXml(SMSServerSet, System.Data.XmlWriteMode.IgnoreSchema)
    End Sub
End Class
