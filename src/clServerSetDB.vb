' Keeps a list of database server entries for the SMS2013 application, loaded from one XML file
' under the common application data folder and saved back to it. The constructor reads every row
' of the typed dsServerSet dataset into clServerSetDB objects, decrypting user name and password
' with the Ownership key. SaveSettings builds a fresh dataset from the list and overwrites the
' file. Between the two, callers add, remove and look up entries by index or by case-insensitive
' server name. clServerSetDB is the plain holder for each entry, including four filter slots and
' the field mappings.
Imports System.IO

Public Class clServerSetDBSMS
    Inherits CollectionBase
    ''' <summary>
    ''' Created once in the constructor and reused for every decrypt while loading and every encrypt
    ''' in SaveSettings.
    ''' </summary>
    Private oEnc As clEncryption
    Private AppSettingFor As ObberenApplication
    ''' <summary>
    ''' The same constant is passed to uDecryptString when loading and to uEncryptString when
    ''' saving, so both directions of a stored credential use one key.
    ''' </summary>
    Private Const Ownership = "<SETTINGS_KEY_2013>"
    ''' <summary>
    ''' Checked only in SaveSettings, where the folder is created if missing so WriteXml has
    ''' somewhere to write.
    ''' </summary>
    Private FolderLocation As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Obberen\"
    Private SMSDBServerSet As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Obberen\SMSDBServSet13.xml"

    ''' <summary>
    ''' The file is read only here. Only rows present at construction are loaded, and later changes
    ''' to the file are not picked up until a new instance is created.
    ''' </summary>
    Public Sub New(ByVal PalladApp As ObberenApplication)
        Me.oEnc = New clEncryption()
        Me.AppSettingFor = PalladApp

        Dim ServSetFile As String = ""
        ' Only SMS2013 maps to a file. Any other value leaves the path empty, FileInfo then throws
        ' ArgumentException, and the Catch below leaves the collection empty.
        Select Case AppSettingFor
            Case ObberenApplication.SMS2013
                ServSetFile = SMSDBServerSet
        End Select

        Try
            Dim fiServSet As FileInfo = New FileInfo(ServSetFile)
            If fiServSet.Exists Then
                Dim dsServSet As dsServerSet = New dsServerSet
                ' IgnoreSchema fills the tables already defined in dsServerSet and skips any
                ' inline schema in the file.
                dsServSet.ReadXml(ServSetFile, System.Data.XmlReadMode.IgnoreSchema)

                If dsServSet.tblServers.Rows.Count > 0 Then
                    Dim rowServSet As dsServerSet.tblServersRow
                    Dim i As Integer
                    For i = 0 To dsServSet.tblServers.Rows.Count - 1
                        rowServSet = dsServSet.tblServers.Rows(i)
                        Dim Entry As clServerSetDB = New clServerSetDB
                        ' Each column is copied only when present, so a missing element keeps the
                        ' clServerSetDB default: an empty string, 0, False, or port 1433.
                        If Not rowServSet.IsServerNameNull Then Entry.ServerName = rowServSet.ServerName
                        If Not rowServSet.IsServerLocationNull Then Entry.ServerLocation = rowServSet.ServerLocation

                        If Not rowServSet.IsUserNameNull Then
                            'UserName
                            Try
                                ' A failed decrypt blanks only this field, so one bad credential
                                ' does not stop the remaining rows from loading.
                                Entry.UserName = oEnc.uDecryptString(rowServSet.UserName, Ownership)
                            Catch ex As Exception
                                Entry.UserName = ""
                            End Try
                        End If

                        If Not rowServSet.IsPasswordNull Then
                            'Password
                            Try
                                Entry.Password = oEnc.uDecryptString(rowServSet.Password, Ownership)
                            Catch ex As Exception
                                Entry.Password = ""
                            End Try
                        End If

                        If Not rowServSet.IsPortNull Then Entry.Port = rowServSet.Port
                        If Not rowServSet.IsDatabaseNameNull Then Entry.DatabaseName = rowServSet.DatabaseName
                        If Not rowServSet.IsTableNameNull Then Entry.TableName = rowServSet.TableName
                        If Not rowServSet.IsFilter1Null Then Entry.mFilter1Checked = rowServSet.Filter1
                        If Not rowServSet.IsFilter2Null Then Entry.mFilter2Checked = rowServSet.Filter2
                        If Not rowServSet.IsFilter3Null Then Entry.mFilter3Checked = rowServSet.Filter3
                        If Not rowServSet.IsFilter4Null Then Entry.mFilter4Checked = rowServSet.Filter4
                        If Not rowServSet.IsField1Null Then Entry.mField1 = rowServSet.Field1
                        If Not rowServSet.IsField2Null Then Entry.mField2 = rowServSet.Field2
                        If Not rowServSet.IsField3Null Then Entry.mField3 = rowServSet.Field3
                        If Not rowServSet.IsField4Null Then Entry.mField4 = rowServSet.Field4
                        If Not rowServSet.IsOperator1Null Then Entry.mOperator1 = rowServSet.Operator1
                        If Not rowServSet.IsOperator2Null Then Entry.mOperator2 = rowServSet.Operator2
                        If Not rowServSet.IsOperator3Null Then Entry.mOperator3 = rowServSet.Operator3
                        If Not rowServSet.IsOperator4Null Then Entry.mOperator4 = rowServSet.Operator4
                        If Not rowServSet.IsFiltText1Null Then Entry.mFiltText1 = rowServSet.FiltText1
                        If Not rowServSet.IsFiltText2Null Then Entry.mFiltText2 = rowServSet.FiltText2
                        If Not rowServSet.IsFiltText3Null Then Entry.mFiltText3 = rowServSet.FiltText3
                        If Not rowServSet.IsFiltText4Null Then Entry.mFiltText4 = rowServSet.FiltText4
                        If Not rowServSet.IsNameFieldNull Then Entry.mNameField = rowServSet.NameField
                        If Not rowServSet.IsCellFieldNull Then Entry.mCellField = rowServSet.CellField
                        If Not rowServSet.IsCompanyFieldNull Then Entry.mCompanyField = rowServSet.CompanyField
                        If Not rowServSet.IsSortFieldNull Then Entry.mSortField = rowServSet.SortField

                        ' Entries are added in file row order, so index 0 is the first row, which
                        ' is also what ActiveServer returns.
                        Me.Add(Entry)
                    Next
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Writes one row per entry in list order and replaces the whole file. Nothing is merged with
    ''' what was on disk, so entries removed from the list disappear from the file.
    ''' </summary>
    Public Sub SaveSettings()
        Dim DatasetServerSet As New dsServerSet()

        Dim i As Integer
        Dim rowServerSet As dsServerSet.tblServersRow
        Dim clobjServerSet As clServerSetDB
        For i = 0 To Me.InnerList.Count - 1
            clobjServerSet = Me.InnerList.Item(i)

            rowServerSet = DatasetServerSet.tblServers.NewtblServersRow
            rowServerSet.ServerName = clobjServerSet.ServerName
            rowServerSet.ServerLocation = clobjServerSet.ServerLocation
            'UserName
            Try
                ' If encryption throws, an empty string is stored for this credential and the save
                ' continues.
                rowServerSet.UserName = oEnc.uEncryptString(clobjServerSet.UserName, Ownership)
            Catch ex As Exception
                rowServerSet.UserName = ""
            End Try

            'Password
            Try
                rowServerSet.Password = oEnc.uEncryptString(clobjServerSet.Password, Ownership)
            Catch ex As Exception
                rowServerSet.Password = ""
            End Try

            rowServerSet.Port = clobjServerSet.Port
            rowServerSet.DatabaseName = clobjServerSet.DatabaseName
            rowServerSet.TableName = clobjServerSet.TableName
            rowServerSet.Filter1 = clobjServerSet.mFilter1Checked
            rowServerSet.Filter2 = clobjServerSet.mFilter2Checked
            rowServerSet.Filter3 = clobjServerSet.mFilter3Checked
            rowServerSet.Filter4 = clobjServerSet.mFilter4Checked
            rowServerSet.Field1 = clobjServerSet.mField1
            rowServerSet.Field2 = clobjServerSet.mField2
            rowServerSet.Field3 = clobjServerSet.mField3
            rowServerSet.Field4 = clobjServerSet.mField4
            rowServerSet.Operator1 = clobjServerSet.mOperator1
            rowServerSet.Operator2 = clobjServerSet.mOperator2
            rowServerSet.Operator3 = clobjServerSet.mOperator3
            rowServerSet.Operator4 = clobjServerSet.mOperator4
            rowServerSet.FiltText1 = clobjServerSet.mFiltText1
            rowServerSet.FiltText2 = clobjServerSet.mFiltText2
            rowServerSet.FiltText3 = clobjServerSet.mFiltText3
            rowServerSet.FiltText4 = clobjServerSet.mFiltText4
            rowServerSet.NameField = clobjServerSet.mNameField
            rowServerSet.CellField = clobjServerSet.mCellField
            rowServerSet.CompanyField = clobjServerSet.mCompanyField
            rowServerSet.SortField = clobjServerSet.mSortField

            DatasetServerSet.tblServers.AddtblServersRow(rowServerSet)
        Next

        Dim ServSetFile As String = ""
        ' Resolved the same way as in the constructor, so reading and writing use the same
        ' SMSDBServSet13.xml path.
        Select Case AppSettingFor
            Case ObberenApplication.SMS2013
                ServSetFile = SMSDBServerSet
        End Select

        If Not Directory.Exists(FolderLocation) Then Directory.CreateDirectory(FolderLocation)

        DatasetServerSet.WriteXml(ServSetFile, System.Data.XmlWriteMode.IgnoreSchema)
    End Sub

    ''' <summary>
    ''' No duplicate check is made. Call Contains first if names must be unique, because duplicates
    ''' are saved as separate rows.
    ''' </summary>
    Public Sub Add(ByVal Entry As clServerSetDB)
        Me.InnerList.Add(Entry)
    End Sub

    ''' <summary>
    ''' Indexes follow list order. An index outside 0 to Count - 1 throws from the underlying list.
    ''' </summary>
    Default Public ReadOnly Property Server(ByVal Index As Integer) As clServerSetDB
        Get
            Return CType(Me.InnerList.Item(Index), clServerSetDB)
        End Get
    End Property
    ''' <summary>
    ''' Matching ignores case, so "sqlhost" finds "SQLHOST", and the first match wins. On a miss, a
    ''' new default entry is returned that is not in the list, so changes to it are not saved unless
    ''' it is passed to Add.
    ''' </summary>
    Default Public ReadOnly Property Server(ByVal ServerName As String) As clServerSetDB
        Get
            Dim i As Integer
            Dim objServer As clServerSetDB
            For i = 0 To Me.InnerList.Count - 1
                objServer = CType(Me.InnerList.Item(i), clServerSetDB)
                If StrComp(objServer.ServerName, ServerName, CompareMethod.Text) = 0 Then Return objServer
            Next

            Return New clServerSetDB
        End Get
    End Property
    ''' <summary>
    ''' The loop returns on its first pass, so this is the first entry in the list, or a new
    ''' unlisted default entry when the list is empty. The ActiveServer field of each entry is not
    ''' consulted.
    ''' </summary>
    Public ReadOnly Property ActiveServer() As clServerSetDB
        Get
            Dim i As Integer
            Dim objServer As clServerSetDB
            For i = 0 To Me.InnerList.Count - 1
                objServer = CType(Me.InnerList.Item(i), clServerSetDB)

                Return objServer
            Next

            Return New clServerSetDB
        End Get
    End Property

    ''' <summary>
    ''' Uses the same case-insensitive comparison as the name indexer, so the two agree on whether a
    ''' name is present.
    ''' </summary>
    Public Function Contains(ByVal ServerName As String) As Boolean
        Dim i As Integer
        Dim objServer As clServerSetDB
        For i = 0 To Me.InnerList.Count - 1
            objServer = CType(Me.InnerList.Item(i), clServerSetDB)
            If StrComp(objServer.ServerName, ServerName, CompareMethod.Text) = 0 Then Return True
        Next

        Return False
    End Function
    ''' <summary>
    ''' Scans from the end and removes only the last matching entry. If several entries share a
    ''' name, the earlier ones remain.
    ''' </summary>
    Public Sub Remove(ByVal ServerName As String)
        Dim i As Integer
        Dim objServer As clServerSetDB
        For i = Me.InnerList.Count - 1 To 0 Step -1
            objServer = CType(Me.InnerList.Item(i), clServerSetDB)
            If StrComp(objServer.ServerName, ServerName, CompareMethod.Text) = 0 Then
                Me.InnerList.RemoveAt(i)
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' The value passed to the constructor, which selects the settings file.
    ''' </summary>
    Public Enum ObberenApplication
        SMS2013 = 5
    End Enum
End Class

''' <summary>
''' These defaults apply to any column missing from the file when clServerSetDBSMS loads it.
''' </summary>
Public Class clServerSetDB
    Public ServerName As String = ""
    Public ServerLocation As String = ""
    Public UserName As String = ""
    Public Password As String = ""
    Public DatabaseName As String = ""
    Public TableName As String = ""
    ''' <summary>
    ''' 1433 is the default, and PortString treats it as needing no suffix.
    ''' </summary>
    Public Port As Integer = 1433
    ''' <summary>
    ''' StrComp compares the port as text. For example, Port 1433 gives "" and Port 1500 gives
    ''' ",1500".
    ''' </summary>
    Public ReadOnly Property PortString() As String
        Get
            If StrComp(Port, 1433, CompareMethod.Binary) = 0 Then
                Return ""
            Else
                Return "," & Port
            End If
        End Get
    End Property
    ''' <summary>
    ''' ActiveServer and VPNMode are neither loaded nor saved by clServerSetDBSMS, so they are False
    ''' on every entry read from the file.
    ''' </summary>
    Public ActiveServer As Boolean = False
    Public VPNMode As Boolean = False
    ''' <summary>
    ''' Filter slots 1 to 4 each combine a checked flag, a field, an operator code and text. They
    ''' load and save to the columns with matching numbers.
    ''' </summary>
    Public mFilter1Checked As Boolean = False
    Public mFilter2Checked As Boolean = False
    Public mFilter3Checked As Boolean = False
    Public mFilter4Checked As Boolean = False
    Public mField1 As String = ""
    Public mField2 As String = ""
    Public mField3 As String = ""
    Public mField4 As String = ""
    Public mOperator1 As Integer = 0
    Public mOperator2 As Integer = 0
    Public mOperator3 As Integer = 0
    Public mOperator4 As Integer = 0
    Public mFiltText1 As String = ""
    Public mFiltText2 As String = ""
    Public mFiltText3 As String = ""
    Public mFiltText4 As String = ""
    Public mNameField As String = ""
    Public mCellField As String = ""
    Public mCompanyField As String = ""
    Public mSortField As String = ""
End Class
