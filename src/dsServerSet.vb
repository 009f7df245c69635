''' <summary>
''' Server list file of clServerSet and clServerSetDBSMS: one tblServers row per server.
''' </summary>
Public Class dsServerSet
    Inherits DataSet

    ''' <summary>
    ''' tblServers is the set's only table; the field initializer creates it before New adds it to
    ''' Tables.
    ''' </summary>
    Public ReadOnly tblServers As New tblServersDataTable

    Public Sub New()
        ' The set is named dsServerSet, and that name is its root element in XML.
        DataSetName = Me.GetType().Name
        ' Without this the table would be absent from the set's XML and from Tables("tblServers").
        Tables.Add(tblServers)
    End Sub

    ''' <summary>
    ''' Its rows are tblServersRow, made so by the two overrides at the end of the class.
    ''' </summary>
    Public Class tblServersDataTable
        Inherits DataTable

        Public Sub New()
            ' This name is the element name of each server row in the set's XML.
            MyBase.New("tblServers")
            ' Columns are added in this order, which fixes each one's ordinal and its place in
            ' ItemArray. None sets a DefaultValue, so every cell of a new row, Integer and Boolean
            ' ones included, starts as DBNull.
            Columns.Add("ServerName", GetType(String))
            Columns.Add("ServerLocation", GetType(String))
            Columns.Add("UserName", GetType(String))
            Columns.Add("Password", GetType(String))
            Columns.Add("CloudUsername", GetType(String))
            Columns.Add("CloudPassword", GetType(String))
            Columns.Add("SerialNumber", GetType(String))
            ' Port is an Integer column, so the set holds a number rather than text.
            Columns.Add("Port", GetType(Integer))
            ' ActiveServer, VPNMode and IsEncrypted are Boolean columns; an unset one holds
            ' DBNull, not False.
            Columns.Add("ActiveServer", GetType(Boolean))
            Columns.Add("VPNMode", GetType(Boolean))
            Columns.Add("IsEncrypted", GetType(Boolean))
            Columns.Add("DatabaseName", GetType(String))
            Columns.Add("TableName", GetType(String))
            ' Four numbered groups follow: Filter (Boolean), Field (String), Operator (Integer)
            ' and FiltText (String), each running 1 to 4.
            Columns.Add("Filter1", GetType(Boolean))
            Columns.Add("Filter2", GetType(Boolean))
            Columns.Add("Filter3", GetType(Boolean))
            Columns.Add("Filter4", GetType(Boolean))
            Columns.Add("Field1", GetType(String))
            Columns.Add("Field2", GetType(String))
            Columns.Add("Field3", GetType(String))
            Columns.Add("Field4", GetType(String))
            ' The Operator columns store Integer; their getters return the stored number
            ' unchanged.
            Columns.Add("Operator1", GetType(Integer))
            Columns.Add("Operator2", GetType(Integer))
            Columns.Add("Operator3", GetType(Integer))
            Columns.Add("Operator4", GetType(Integer))
            Columns.Add("FiltText1", GetType(String))
            Columns.Add("FiltText2", GetType(String))
            Columns.Add("FiltText3", GetType(String))
            Columns.Add("FiltText4", GetType(String))
            ' NameField, CellField, CompanyField and SortField are String columns.
            Columns.Add("NameField", GetType(String))
            Columns.Add("CellField", GetType(String))
            Columns.Add("CompanyField", GetType(String))
            Columns.Add("SortField", GetType(String))
        End Sub

        ''' <summary>
        ''' NewRow goes through NewRowFromBuilder, so this cast succeeds. The row comes back
        ''' detached with all cells DBNull.
        ''' </summary>
        Public Function NewtblServersRow() As tblServersRow
            Return CType(NewRow(), tblServersRow)
        End Function

        Public Sub AddtblServersRow(ByVal Row As tblServersRow)
            ' Rows.Add throws ArgumentException for a row already in this or another table.
            Rows.Add(Row)
        End Sub

        Protected Overrides Function NewRowFromBuilder(ByVal Builder As DataRowBuilder) As DataRow
            ' Every row the table creates comes from here. Removing it makes the cast in
            ' NewtblServersRow throw InvalidCastException.
            Return New tblServersRow(Builder)
        End Function

        Protected Overrides Function GetRowType() As Type
            ' It must name the same class that NewRowFromBuilder returns.
            Return GetType(tblServersRow)
        End Function
    End Class

    ''' <summary>
    ''' The constructor is Friend, so rows are only made inside this assembly, through the table.
    ''' </summary>
    Public Class tblServersRow
        Inherits DataRow

        Friend Sub New(ByVal Builder As DataRowBuilder)
            MyBase.New(Builder)
        End Sub

        Public Property ServerName As String
            Get
                ' A String getter throws InvalidCastException on a DBNull cell. Any column never
                ' set on a row must be tested with its IsNull function before reading.
                Return Me("ServerName")
            End Get
            Set(ByVal Value As String)
                ' The indexer marks an Unchanged row as Modified and raises the table's column
                ' change events.
                Me("ServerName") = Value
            End Set
        End Property

        Public Function IsServerNameNull() As Boolean
            Return IsNull("ServerName")
        End Function

        Public Property ServerLocation As String
            Get
                Return Me("ServerLocation")
            End Get
            Set(ByVal Value As String)
                Me("ServerLocation") = Value
            End Set
        End Property

        Public Function IsServerLocationNull() As Boolean
            Return IsNull("ServerLocation")
        End Function

        Public Property UserName As String
            Get
                Return Me("UserName")
            End Get
            Set(ByVal Value As String)
                Me("UserName") = Value
            End Set
        End Property

        Public Function IsUserNameNull() As Boolean
            Return IsNull("UserName")
        End Function

        Public Property Password As String
            Get
                ' Password is read back exactly as stored in the cell; the getter does no
                ' conversion beyond String.
                Return Me("Password")
            End Get
            Set(ByVal Value As String)
                Me("Password") = Value
            End Set
        End Property

        Public Function IsPasswordNull() As Boolean
            Return IsNull("Password")
        End Function

        Public Property CloudUsername As String
            Get
                Return Me("CloudUsername")
            End Get
            Set(ByVal Value As String)
                Me("CloudUsername") = Value
            End Set
        End Property

        Public Function IsCloudUsernameNull() As Boolean
            Return IsNull("CloudUsername")
        End Function

        Public Property CloudPassword As String
            Get
                Return Me("CloudPassword")
            End Get
            Set(ByVal Value As String)
                Me("CloudPassword") = Value
            End Set
        End Property

        Public Function IsCloudPasswordNull() As Boolean
            Return IsNull("CloudPassword")
        End Function

        Public Property SerialNumber As String
            Get
                Return Me("SerialNumber")
            End Get
            Set(ByVal Value As String)
                Me("SerialNumber") = Value
            End Set
        End Property

        Public Function IsSerialNumberNull() As Boolean
            Return IsNull("SerialNumber")
        End Function

        Public Property Port As Integer
            Get
                ' Converting DBNull to Integer throws InvalidCastException. A row whose Port was
                ' never set must be checked with IsPortNull, not read as 0.
                Return Me("Port")
            End Get
            Set(ByVal Value As Integer)
                ' The Integer goes into the Integer column with no text conversion.
                Me("Port") = Value
            End Set
        End Property

        Public Function IsPortNull() As Boolean
            ' This is the only way to tell an unset port from a stored number, since the getter
            ' cannot return one for DBNull.
            Return IsNull("Port")
        End Function

        Public Property ActiveServer As Boolean
            Get
                ' A DBNull cell cannot become a Boolean either, so an unset ActiveServer throws
                ' here instead of reading as False.
                Return Me("ActiveServer")
            End Get
            Set(ByVal Value As Boolean)
                Me("ActiveServer") = Value
            End Set
        End Property

        ''' <summary>
        ''' Check this before ActiveServer on rows that may predate the flag being set.
        ''' </summary>
        Public Function IsActiveServerNull() As Boolean
            Return IsNull("ActiveServer")
        End Function

        Public Property VPNMode As Boolean
            Get
                ' VPNMode follows the same rule: it throws on DBNull and IsVPNModeNull is its
                ' guard.
                Return Me("VPNMode")
            End Get
            Set(ByVal Value As Boolean)
                Me("VPNMode") = Value
            End Set
        End Property

        Public Function IsVPNModeNull() As Boolean
            Return IsNull("VPNMode")
        End Function

        Public Property IsEncrypted As Boolean
            Get
                ' The getter only reports the stored flag; nothing in this row class changes
                ' Password or the other values based on it.
                Return Me("IsEncrypted")
            End Get
            Set(ByVal Value As Boolean)
                Me("IsEncrypted") = Value
            End Set
        End Property

        Public Function IsIsEncryptedNull() As Boolean
            Return IsNull("IsEncrypted")
        End Function

        Public Property DatabaseName As String
            Get
                Return Me("DatabaseName")
            End Get
            Set(ByVal Value As String)
                Me("DatabaseName") = Value
            End Set
        End Property

        Public Function IsDatabaseNameNull() As Boolean
            Return IsNull("DatabaseName")
        End Function

        Public Property TableName As String
            Get
                Return Me("TableName")
            End Get
            Set(ByVal Value As String)
                Me("TableName") = Value
            End Set
        End Property

        Public Function IsTableNameNull() As Boolean
            Return IsNull("TableName")
        End Function

        Public Property Filter1 As Boolean
            Get
                ' The Filter1 to Filter4 getters are Boolean like ActiveServer and throw on
                ' DBNull.
                Return Me("Filter1")
            End Get
            Set(ByVal Value As Boolean)
                Me("Filter1") = Value
            End Set
        End Property

        Public Function IsFilter1Null() As Boolean
            Return IsNull("Filter1")
        End Function

        Public Property Filter2 As Boolean
            Get
                Return Me("Filter2")
            End Get
            Set(ByVal Value As Boolean)
                Me("Filter2") = Value
            End Set
        End Property

        Public Function IsFilter2Null() As Boolean
            Return IsNull("Filter2")
        End Function

        Public Property Filter3 As Boolean
            Get
                Return Me("Filter3")
            End Get
            Set(ByVal Value As Boolean)
                Me("Filter3") = Value
            End Set
        End Property

        Public Function IsFilter3Null() As Boolean
            Return IsNull("Filter3")
        End Function

        Public Property Filter4 As Boolean
            Get
                Return Me("Filter4")
            End Get
            Set(ByVal Value As Boolean)
                Me("Filter4") = Value
            End Set
        End Property

        Public Function IsFilter4Null() As Boolean
            Return IsNull("Filter4")
        End Function

        Public Property Field1 As String
            Get
                ' The Field1 to Field4 getters return String and throw on DBNull.
                Return Me("Field1")
            End Get
            Set(ByVal Value As String)
                Me("Field1") = Value
            End Set
        End Property

        Public Function IsField1Null() As Boolean
            Return IsNull("Field1")
        End Function

        Public Property Field2 As String
            Get
                Return Me("Field2")
            End Get
            Set(ByVal Value As String)
                Me("Field2") = Value
            End Set
        End Property

        Public Function IsField2Null() As Boolean
            Return IsNull("Field2")
        End Function

        Public Property Field3 As String
            Get
                Return Me("Field3")
            End Get
            Set(ByVal Value As String)
                Me("Field3") = Value
            End Set
        End Property

        Public Function IsField3Null() As Boolean
            Return IsNull("Field3")
        End Function

        Public Property Field4 As String
            Get
                Return Me("Field4")
            End Get
            Set(ByVal Value As String)
                Me("Field4") = Value
            End Set
        End Property

        Public Function IsField4Null() As Boolean
            Return IsNull("Field4")
        End Function

        Public Property Operator1 As Integer
            Get
                ' The Operator1 to Operator4 getters convert the cell to Integer, so each needs
                ' its IsOperatorNull test on rows where it may be unset.
                Return Me("Operator1")
            End Get
            Set(ByVal Value As Integer)
                Me("Operator1") = Value
            End Set
        End Property

        Public Function IsOperator1Null() As Boolean
            Return IsNull("Operator1")
        End Function

        Public Property Operator2 As Integer
            Get
                Return Me("Operator2")
            End Get
            Set(ByVal Value As Integer)
                Me("Operator2") = Value
            End Set
        End Property

        Public Function IsOperator2Null() As Boolean
            Return IsNull("Operator2")
        End Function

        Public Property Operator3 As Integer
            Get
                Return Me("Operator3")
            End Get
            Set(ByVal Value As Integer)
                Me("Operator3") = Value
            End Set
        End Property

        Public Function IsOperator3Null() As Boolean
            Return IsNull("Operator3")
        End Function

        Public Property Operator4 As Integer
            Get
                Return Me("Operator4")
            End Get
            Set(ByVal Value As Integer)
                Me("Operator4") = Value
            End Set
        End Property

        Public Function IsOperator4Null() As Boolean
            Return IsNull("Operator4")
        End Function

        Public Property FiltText1 As String
            Get
                ' The FiltText1 to FiltText4 getters return String and share the DBNull rule.
                Return Me("FiltText1")
            End Get
            Set(ByVal Value As String)
                Me("FiltText1") = Value
            End Set
        End Property

        Public Function IsFiltText1Null() As Boolean
            Return IsNull("FiltText1")
        End Function

        Public Property FiltText2 As String
            Get
                Return Me("FiltText2")
            End Get
            Set(ByVal Value As String)
                Me("FiltText2") = Value
            End Set
        End Property

        Public Function IsFiltText2Null() As Boolean
            Return IsNull("FiltText2")
        End Function

        Public Property FiltText3 As String
            Get
                Return Me("FiltText3")
            End Get
            Set(ByVal Value As String)
                Me("FiltText3") = Value
            End Set
        End Property

        Public Function IsFiltText3Null() As Boolean
            Return IsNull("FiltText3")
        End Function

        Public Property FiltText4 As String
            Get
                Return Me("FiltText4")
            End Get
            Set(ByVal Value As String)
                Me("FiltText4") = Value
            End Set
        End Property

        Public Function IsFiltText4Null() As Boolean
            Return IsNull("FiltText4")
        End Function

        ''' <summary>
        ''' NameField, CellField, CompanyField and SortField throw on DBNull like the other String
        ''' properties.
        ''' </summary>
        Public Property NameField As String
            Get
                Return Me("NameField")
            End Get
            Set(ByVal Value As String)
                Me("NameField") = Value
            End Set
        End Property

        Public Function IsNameFieldNull() As Boolean
            Return IsNull("NameField")
        End Function

        Public Property CellField As String
            Get
                Return Me("CellField")
            End Get
            Set(ByVal Value As String)
                Me("CellField") = Value
            End Set
        End Property

        Public Function IsCellFieldNull() As Boolean
            Return IsNull("CellField")
        End Function

        Public Property CompanyField As String
            Get
                Return Me("CompanyField")
            End Get
            Set(ByVal Value As String)
                Me("CompanyField") = Value
            End Set
        End Property

        Public Function IsCompanyFieldNull() As Boolean
            Return IsNull("CompanyField")
        End Function

        Public Property SortField As String
            Get
                Return Me("SortField")
            End Get
            Set(ByVal Value As String)
                Me("SortField") = Value
            End Set
        End Property

        Public Function IsSortFieldNull() As Boolean
            ' IsNull reads the cell by name, so this stays correct if the column order in the
            ' table constructor changes; renaming the column needs both strings here updated.
            Return IsNull("SortField")
        End Function
    End Class
End Class
