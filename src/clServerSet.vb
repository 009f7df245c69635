Imports System.IO

''' <summary>
''' Holds one server entry with every field in plain text. The field defaults stay in place whenever
''' the loader finds the matching column null in a file row.
''' </summary>
Public Class clServerSetDT
    Public ServerName As String = ""
    Public ServerLocation As String = ""
    Public UserName As String = ""
    Public Password As String = ""
    Public Port As Integer = 1433
    Public ReadOnly Property PortString As String
        Get
            ' StrComp turns Port into its string form before comparing. Port 1433 gives "" and
            ' Port 1500 gives ",1500", so the result can be appended straight after a server
            ' location and adds nothing for the default port.
            If StrComp(Port, "1433") = 0 Then
                PortString = ""
            Else
                PortString = "," & Port
            End If
        End Get
    End Property
    ''' <summary>
    ''' clServerSet.ActiveServer reads this flag and returns the first entry in list order that has
    ''' it set. Nothing here stops more than one entry from being flagged.
    ''' </summary>
    Public ActiveServer As Boolean = False
    Public VPNMode As Boolean = False
    Public CloudUsername As String = ""
    Public CloudPassword As String = ""
    Public SerialNumber As String = ""

    ''' <summary>
    ''' The loader always overwrites this from the row. It becomes False when the row's IsEncrypted
    ''' column is null, so True only survives for entries built in code.
    ''' </summary>
    Public IsEncrypted As Boolean = True
End Class

''' <summary>
''' A list of clServerSetDT entries kept in InnerList. The constructor fills it from one XML file
''' chosen by the application value, and SaveSettings writes the whole list back to that same file.
''' </summary>
Public Class clServerSet
    Inherits CollectionBase
    ''' <summary>
    ''' One instance serves every field transform, both in the constructor and in SaveSettings.
    ''' </summary>
    Dim oEnc As clEncryption
    ''' <summary>
    ''' Each member picks one settings file and one key constant. A new member has to be added to
    ''' every Select Case on AppSettingFor, in the constructor and in SaveSettings, or it picks up
    ''' no file and no key.
    ''' </summary>
    Enum ObberenApplication
        Enterprise2017 = 3
        Enterprise2014 = 13
        Enterprise2013 = 23
        Enterprise2012 = 33
        Premium2023 = 9
        Premium2022 = 19
    End Enum

    ''' <summary>
    ''' Set once in the constructor and never changed. The list is therefore always saved to the
    ''' same file, and with the same key, that it was loaded from.
    ''' </summary>
    Private AppSettingFor As ObberenApplication

    ''' <summary>
    ''' Passed as the key argument for Premium2023. SaveSettings also uses it as the fallback for
    ''' any value it does not list. Each following constant pairs with one enum member in the same
    ''' way, and a file written under one constant fails to decrypt under another, which sends its
    ''' fields down the catch paths below.
    ''' </summary>
    Const Ownership As String = "<ENCRYPTION_KEY_2023>"
    Const Ownership2022 As String = "<ENCRYPTION_KEY_2022>"
    Const Ownership2017 As String = "<ENCRYPTION_KEY_2017>"
    Const Ownership2014 As String = "<ENCRYPTION_KEY_2014>"
    Const Ownership2013 As String = "<ENCRYPTION_KEY_2013>"
    Const Ownership2012 As String = "<ENCRYPTION_KEY_2012>"
    ''' <summary>
    ''' SaveSettings creates this folder if it is missing. Every path below sits inside it and is
    ''' fixed at construction from the current user's application data folder.
    ''' </summary>
    Dim FolderLocation As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\LedgerWorks\"
    Dim EnterpriseServerSet2017 As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\LedgerWorks\EntServSet17.xml"
    Dim EnterpriseServerSet2014 As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\LedgerWorks\EntServSet14.xml"
    Dim EnterpriseServerSet2013 As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\LedgerWorks\EntServSet13.xml"
    Dim EnterpriseServerSet2012 As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\LedgerWorks\EntServSet12.xml"
    Dim PremiumServerSet As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\LedgerWorks\PremServSet23.xml"
    Dim PremiumServerSet2022 As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\LedgerWorks\PremServSet22.xml"

    ''' <summary>
    ''' Builds the list from disk. It picks the file for PalladApp, reads its tblServers rows, and
    ''' turns each row into an entry by decrypting the text fields and copying the rest. A missing
    ''' file yields an empty list.
    ''' </summary>
    Public Sub New(ByVal PalladApp As ObberenApplication)
        oEnc = New clEncryption

        AppSettingFor = PalladApp
        ' If PalladApp matches no case, SetFile stays "". FileInfo then throws ArgumentException,
        ' the outer Catch swallows it, and the list stays empty.
        Dim SetFile As String = ""
        Select Case AppSettingFor
            Case ObberenApplication.Enterprise2017
                SetFile = EnterpriseServerSet2017
            Case ObberenApplication.Enterprise2014
                SetFile = EnterpriseServerSet2014
            Case ObberenApplication.Enterprise2013
                SetFile = EnterpriseServerSet2013
            Case ObberenApplication.Enterprise2012
                SetFile = EnterpriseServerSet2012
            Case ObberenApplication.Premium2023
                SetFile = PremiumServerSet
            Case ObberenApplication.Premium2022
                SetFile = PremiumServerSet2022
        End Select

        ' The whole load sits in one Try. An exception partway through stops reading, but entries
        ' already added for earlier rows stay in the list.
        Try
            Dim fInfo As New FileInfo(SetFile)
            If fInfo.Exists = True Then
                Dim ServSet As New dsServerSet
                ' IgnoreSchema reads the data against dsServerSet's own columns. Columns an older
                ' file lacks come back null, and the Is...Null checks below turn those into the
                ' entry's defaults.
                ServSet.ReadXml(SetFile, XmlReadMode.IgnoreSchema)
                If ServSet.tblServers.Rows.Count > 0 Then
                    Dim tRow As dsServerSet.tblServersRow
                    For iCnt As Integer = 0 To ServSet.tblServers.Rows.Count - 1
                        tRow = CType(ServSet.tblServers.Rows(iCnt), dsServerSet.tblServersRow)

                        ' A fresh entry per row, so a null column never inherits a value from the
                        ' previous row.
                        Dim ServSetDT As New clServerSetDT
                        If tRow.IsServerNameNull = False Then
                            ServSetDT.ServerName = tRow.ServerName
                        End If
                        If tRow.IsServerLocationNull = False Then
                            ' Decryption uses the key constant paired with AppSettingFor. If it
                            ' throws, the catch decides between blanking the field and keeping the
                            ' stored text as it is.
                            Try
                                Select Case AppSettingFor
                                    Case ObberenApplication.Premium2023
                                        ServSetDT.ServerLocation = oEnc.uDecryptString(tRow.ServerLocation, Ownership)
                                    Case ObberenApplication.Premium2022
                                        ServSetDT.ServerLocation = oEnc.uDecryptString(tRow.ServerLocation, Ownership2022)
                                    Case ObberenApplication.Enterprise2017
                                        ServSetDT.ServerLocation = oEnc.uDecryptString(tRow.ServerLocation, Ownership2017)
                                    Case ObberenApplication.Enterprise2014
                                        ServSetDT.ServerLocation = oEnc.uDecryptString(tRow.ServerLocation, Ownership2014)
                                    Case ObberenApplication.Enterprise2013
                                        ServSetDT.ServerLocation = oEnc.uDecryptString(tRow.ServerLocation, Ownership2013)
                                    Case ObberenApplication.Enterprise2012
                                        ServSetDT.ServerLocation = oEnc.uDecryptString(tRow.ServerLocation, Ownership2012)

                                End Select

                            Catch ex As Exception
                                ' A non-null IsEncrypted means the row was written encrypted, so
                                ' text that fails to decrypt is dropped as "". A null flag marks
                                ' an older plain-text row, whose stored value is kept and whose
                                ' entry is marked unencrypted.
                                If tRow.IsIsEncryptedNull = False Then
                                    ServSetDT.ServerLocation = ""
                                Else
                                    ServSetDT.ServerLocation = tRow.ServerLocation
                                    ServSetDT.IsEncrypted = False
                                End If
                            End Try

                        End If
                        If tRow.IsUserNameNull = False Then
                            Try
                                Select Case AppSettingFor
                                    Case ObberenApplication.Premium2023
                                        ServSetDT.UserName = oEnc.uDecryptString(tRow.UserName, Ownership)
                                    Case ObberenApplication.Premium2022
                                        ServSetDT.UserName = oEnc.uDecryptString(tRow.UserName, Ownership2022)
                                    Case ObberenApplication.Enterprise2017
                                        ServSetDT.UserName = oEnc.uDecryptString(tRow.UserName, Ownership2017)
                                    Case ObberenApplication.Enterprise2014
                                        ServSetDT.UserName = oEnc.uDecryptString(tRow.UserName, Ownership2014)
                                    Case ObberenApplication.Enterprise2013
                                        ServSetDT.UserName = oEnc.uDecryptString(tRow.UserName, Ownership2013)
                                    Case ObberenApplication.Enterprise2012
                                        ServSetDT.UserName = oEnc.uDecryptString(tRow.UserName, Ownership2012)
                                End Select

                            Catch ex As Exception
                                ' Same rule in one expression. With a null IsEncrypted column the
                                ' raw column text is kept; otherwise a failed decryption leaves
                                ' "".
                                ServSetDT.UserName = If(tRow.IsIsEncryptedNull, tRow.UserName, "")
                            End Try

                        End If
                        If tRow.IsPasswordNull = False Then
                            Try
                                Select Case AppSettingFor
                                    Case ObberenApplication.Premium2023
                                        ServSetDT.Password = oEnc.uDecryptString(tRow.Password, Ownership)
                                    Case ObberenApplication.Premium2022
                                        ServSetDT.Password = oEnc.uDecryptString(tRow.Password, Ownership2022)
                                    Case ObberenApplication.Enterprise2017
                                        ServSetDT.Password = oEnc.uDecryptString(tRow.Password, Ownership2017)
                                    Case ObberenApplication.Enterprise2014
                                        ServSetDT.Password = oEnc.uDecryptString(tRow.Password, Ownership2014)
                                    Case ObberenApplication.Enterprise2013
                                        ServSetDT.Password = oEnc.uDecryptString(tRow.Password, Ownership2013)
                                    Case ObberenApplication.Enterprise2012
                                        ServSetDT.Password = oEnc.uDecryptString(tRow.Password, Ownership2012)

                                End Select
                            Catch ex As Exception
                                ' Same fallback for the password: raw text for rows without the
                                ' flag, "" for flagged rows that fail to decrypt.
                                ServSetDT.Password = If(tRow.IsIsEncryptedNull, tRow.Password, "")
                            End Try

                        End If

                        If tRow.IsCloudUsernameNull = False Then
                            Try

                                Select Case AppSettingFor
                                    Case ObberenApplication.Premium2023
                                        ServSetDT.CloudUsername = oEnc.uDecryptString(tRow.CloudUsername, Ownership)
                                    Case ObberenApplication.Premium2022
                                        ServSetDT.CloudUsername = oEnc.uDecryptString(tRow.CloudUsername, Ownership2022)
                                    Case ObberenApplication.Enterprise2017
                                        ServSetDT.CloudUsername = oEnc.uDecryptString(tRow.CloudUsername, Ownership2017)
                                    Case ObberenApplication.Enterprise2014
                                        ServSetDT.CloudUsername = oEnc.uDecryptString(tRow.CloudUsername, Ownership2014)
                                    Case ObberenApplication.Enterprise2013
                                        ServSetDT.CloudUsername = oEnc.uDecryptString(tRow.CloudUsername, Ownership2013)
                                    Case ObberenApplication.Enterprise2012
                                        ServSetDT.CloudUsername = oEnc.uDecryptString(tRow.CloudUsername, Ownership2012)

                                End Select


                            Catch ex As Exception
                                ' Same fallback rule as the fields above, applied to the cloud
                                ' user name.
                                ServSetDT.CloudUsername = If(tRow.IsIsEncryptedNull, tRow.CloudUsername, "")
                            End Try

                        End If

                        If tRow.IsCloudPasswordNull = False Then
                            Try
                                Select Case AppSettingFor
                                    Case ObberenApplication.Premium2023
                                        ServSetDT.CloudPassword = oEnc.uDecryptString(tRow.CloudPassword, Ownership)
                                    Case ObberenApplication.Premium2022
                                        ServSetDT.CloudPassword = oEnc.uDecryptString(tRow.CloudPassword, Ownership2022)
                                    Case ObberenApplication.Enterprise2017
                                        ServSetDT.CloudPassword = oEnc.uDecryptString(tRow.CloudPassword, Ownership2017)
                                    Case ObberenApplication.Enterprise2014
                                        ServSetDT.CloudPassword = oEnc.uDecryptString(tRow.CloudPassword, Ownership2014)
                                    Case ObberenApplication.Enterprise2013
                                        ServSetDT.CloudPassword = oEnc.uDecryptString(tRow.CloudPassword, Ownership2013)
                                    Case ObberenApplication.Enterprise2012
                                        ServSetDT.CloudPassword = oEnc.uDecryptString(tRow.CloudPassword, Ownership2012)

                                End Select

                            Catch ex As Exception
                                ' Same fallback rule, applied to the cloud password.
                                ServSetDT.CloudPassword = If(tRow.IsIsEncryptedNull, tRow.CloudPassword, "")
                            End Try
                        End If

                        If tRow.IsSerialNumberNull = False Then

                            Try
                                Select Case AppSettingFor
                                    Case ObberenApplication.Premium2023
                                        ServSetDT.SerialNumber = oEnc.uDecryptString(tRow.SerialNumber, Ownership)
                                    Case ObberenApplication.Premium2022
                                        ServSetDT.SerialNumber = oEnc.uDecryptString(tRow.SerialNumber, Ownership2022)
                                    Case ObberenApplication.Enterprise2017
                                        ServSetDT.SerialNumber = oEnc.uDecryptString(tRow.SerialNumber, Ownership2017)
                                    Case ObberenApplication.Enterprise2014
                                        ServSetDT.SerialNumber = oEnc.uDecryptString(tRow.SerialNumber, Ownership2014)
                                    Case ObberenApplication.Enterprise2013
                                        ServSetDT.SerialNumber = oEnc.uDecryptString(tRow.SerialNumber, Ownership2013)
                                    Case ObberenApplication.Enterprise2012
                                        ServSetDT.SerialNumber = oEnc.uDecryptString(tRow.SerialNumber, Ownership2012)

                                End Select

                            Catch ex As Exception
                                ' Same fallback rule for the serial number. This is the last of
                                ' the six text fields sent through the decrypt path.
                                ServSetDT.SerialNumber = If(tRow.IsIsEncryptedNull, tRow.SerialNumber, "")
                            End Try
                        End If

                        ' Port, ActiveServer and VPNMode are stored unencrypted and copied as they
                        ' are; a null column leaves 1433 or False.
                        If tRow.IsPortNull = False Then
                            ServSetDT.Port = tRow.Port
                        End If

                        If tRow.IsActiveServerNull = False Then
                            ServSetDT.ActiveServer = tRow.ActiveServer
                        End If

                        If tRow.IsVPNModeNull = False Then
                            ServSetDT.VPNMode = tRow.VPNMode
                        End If

                        ' This runs after all the field catches, so it alone settles the final
                        ' IsEncrypted value. A row with flag True reads True; a row without the
                        ' column reads False.
                        If tRow.IsIsEncryptedNull = False Then
                            ServSetDT.IsEncrypted = tRow.IsEncrypted
                        Else
                            ServSetDT.IsEncrypted = False
                        End If
                        ' Entries are added in file row order, so indexes match row order and the
                        ' first flagged row wins in ActiveServer.
                        Add(ServSetDT)
                    Next
                End If
            End If
        Catch ex As Exception
            'Just pass errors in case the security file is corrupted
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds a fresh dataset from the current list and overwrites the file for AppSettingFor.
    ''' Every text field is encrypted with the key for that application, and rows on disk that are
    ''' not in the list are gone afterwards.
    ''' </summary>
    Public Sub SaveSettings()
        Dim ServSet As New dsServerSet
        ' Starts from the Premium2023 constant, so that member and any unlisted value fall through
        ' to it.
        Dim Key As String = Ownership
        Select Case AppSettingFor
            Case ObberenApplication.Premium2022
                Key = Ownership2022
            Case ObberenApplication.Enterprise2017
                Key = Ownership2017
            Case ObberenApplication.Enterprise2014
                Key = Ownership2014
            Case ObberenApplication.Enterprise2013
                Key = Ownership2013
            Case ObberenApplication.Enterprise2012
                Key = Ownership2012
        End Select
        Dim tRow As dsServerSet.tblServersRow
        For iCnt As Integer = 0 To InnerList.Count - 1
            Dim ServSetDT As clServerSetDT = CType(InnerList.Item(iCnt), clServerSetDT)
            ' One new row per entry, in list order, so the next load rebuilds the list in the same
            ' order.
            tRow = ServSet.tblServers.NewtblServersRow
            tRow.ServerName = ServSetDT.ServerName
            Try
                ' If encryption throws, the field is written as "" and the save goes on with the
                ' rest of the row and the remaining entries.
                tRow.ServerLocation = oEnc.uEncryptString(ServSetDT.ServerLocation, Key)
            Catch ex As Exception
                tRow.ServerLocation = ""
            End Try

            Try
                tRow.UserName = oEnc.uEncryptString(ServSetDT.UserName, Key)
            Catch ex As Exception
                tRow.UserName = ""
            End Try

            Try
                tRow.Password = oEnc.uEncryptString(ServSetDT.Password, Key)
            Catch ex As Exception
                tRow.Password = ""
            End Try

            Try
                tRow.CloudUsername = oEnc.uEncryptString(ServSetDT.CloudUsername, Key)
            Catch ex As Exception
                tRow.CloudUsername = ""
            End Try

            Try
                tRow.CloudPassword = oEnc.uEncryptString(ServSetDT.CloudPassword, Key)
            Catch ex As Exception
                tRow.CloudPassword = ""
            End Try

            Try
                tRow.SerialNumber = oEnc.uEncryptString(ServSetDT.SerialNumber, Key)
            Catch ex As Exception
                tRow.SerialNumber = ""
            End Try

            tRow.Port = ServSetDT.Port
            tRow.ActiveServer = ServSetDT.ActiveServer
            tRow.VPNMode = ServSetDT.VPNMode

            ' Every saved row is flagged encrypted, even entries loaded as plain text. On the next
            ' load, a field that fails to decrypt is therefore blanked rather than kept as raw
            ' text.
            tRow.IsEncrypted = True

            ServSet.tblServers.AddtblServersRow(tRow)

        Next
        Dim SaveSetFile As String = ""
        Select Case AppSettingFor
            Case ObberenApplication.Premium2023
                SaveSetFile = PremiumServerSet
            Case ObberenApplication.Premium2022
                SaveSetFile = PremiumServerSet2022
            Case ObberenApplication.Enterprise2017
                SaveSetFile = EnterpriseServerSet2017
            Case ObberenApplication.Enterprise2014
                SaveSetFile = EnterpriseServerSet2014
            Case ObberenApplication.Enterprise2013
                SaveSetFile = EnterpriseServerSet2013
            Case ObberenApplication.Enterprise2012
                SaveSetFile = EnterpriseServerSet2012
        End Select

        ' WriteXml needs the folder to exist. It is missing the first time anything is saved for
        ' this user.
        If Directory.Exists(FolderLocation) = False Then
            Directory.CreateDirectory(FolderLocation)
        End If

        ' IgnoreSchema writes data only, matching how the constructor reads it back. This call has
        ' no Try, so I/O errors reach the caller, unlike errors during loading.
        ServSet.WriteXml(SaveSetFile, XmlWriteMode.IgnoreSchema)
    End Sub

    ''' <summary>
    ''' No duplicate check is made. Two entries can share a ServerName, and the name lookups below
    ''' then see only one of them.
    ''' </summary>
    Public Sub Add(ByVal Entry As clServerSetDT)
        Me.InnerList.Add(Entry)
    End Sub

    ''' <summary>
    ''' Plain positional access. An index outside 0 to Count - 1 throws from the underlying list.
    ''' </summary>
    Default Public ReadOnly Property Server(ByVal Index As Integer) As clServerSetDT
        Get
            Return CType(Me.InnerList.Item(Index), clServerSetDT)
        End Get
    End Property

    ''' <summary>
    ''' Matches names without regard to case and returns the first match. If nothing matches, it
    ''' returns a new default entry that is not in the list, so changes made to it are never saved;
    ''' use Contains to tell the two cases apart.
    ''' </summary>
    Default Public ReadOnly Property Server(ByVal ServerName As String) As clServerSetDT
        Get
            For iCnt As Integer = 0 To InnerList.Count - 1
                Dim ServSetDT As clServerSetDT = CType(Me.InnerList.Item(iCnt), clServerSetDT)
                If StrComp(ServSetDT.ServerName, ServerName, CompareMethod.Text) = 0 Then
                    Return ServSetDT
                End If
            Next
            Return New clServerSetDT
        End Get
    End Property

    ''' <summary>
    ''' Returns the first entry with ActiveServer set. If none is flagged, it returns a detached
    ''' default entry with ServerName "" and Port 1433.
    ''' </summary>
    Public ReadOnly Property ActiveServer As clServerSetDT
        Get

            For iCnt As Integer = 0 To InnerList.Count - 1
                Dim ServSetDT As clServerSetDT = CType(InnerList.Item(iCnt), clServerSetDT)

                If ServSetDT.ActiveServer = True Then
                    Return ServSetDT
                End If
            Next
            Return New clServerSetDT
        End Get
    End Property

    ''' <summary>
    ''' Uses the same case-insensitive comparison as the name indexer and Remove, so the three agree
    ''' on what counts as a match.
    ''' </summary>
    Public Function Contains(ByVal ServerName As String) As Boolean
        For iCnt As Integer = 0 To InnerList.Count - 1
            Dim ServSetDT As clServerSetDT = CType(InnerList.Item(iCnt), clServerSetDT)
            If StrComp(ServSetDT.ServerName, ServerName, CompareMethod.Text) = 0 Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Sub Remove(ByVal ServerName As String)
        ' Walks from the end and exits after the first match, so with duplicate names only the
        ' entry nearest the end is removed. An unknown name changes nothing.
        For iCnt As Integer = InnerList.Count - 1 To 0 Step -1
            Dim ServSetDT As clServerSetDT = CType(InnerList.Item(iCnt), clServerSetDT)
            If StrComp(ServSetDT.ServerName, ServerName, CompareMethod.Text) = 0 Then
                InnerList.RemoveAt(iCnt)
                Exit Sub
            End If
        Next
    End Sub
End Class
