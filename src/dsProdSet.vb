''' <summary>
''' Licence file of clProdSet: the activation and its last check. Its row holds the lease row's
''' columns and the activation's.
''' </summary>
Public Class dsProdSet
    Inherits DataSet

    ''' <summary>
    ''' The field initializer creates the table before the constructor body runs, so New can
    ''' register it in Tables. ReadOnly keeps this field pointing at that same registered table.
    ''' </summary>
    Public ReadOnly tblProdSet As New tblProdSetDataTable

    Public Sub New()
        ' This takes the runtime class name, so the set is named dsProdSet and a subclass would
        ' carry its own name. DataSet uses this name as the root element when it writes XML.
        DataSetName = Me.GetType().Name
        ' Until this runs the typed table is detached from the set: WriteXml and ReadXml on the
        ' DataSet would not include it, and Tables("tblProdSet") would not find it.
        Tables.Add(tblProdSet)
    End Sub

    ''' <summary>
    ''' Its rows are tblProdSetRow. The two overrides at the end of the class make NewRow hand back
    ''' that class instead of a plain DataRow.
    ''' </summary>
    Public Class tblProdSetDataTable
        Inherits DataTable

        Public Sub New()
            ' This name is the key for Tables("tblProdSet") and the element name of each row in
            ' the set's XML.
            MyBase.New("tblProdSet")
            ' The columns get ordinals in the order they are added: ProdID 0, InstallKey 1,
            ' HDDSerial 2, Company 3, then Set1 to Set8 at 4 to 11. ProdID and Set1 to Set8 must
            ' keep the same names as the lease table's columns, because tblProdSetRow reads them
            ' through the lease row's properties, which look cells up by name. No column sets a
            ' DefaultValue, so each cell of a new row starts as DBNull.
            Columns.Add("ProdID", GetType(String))
            Columns.Add("InstallKey", GetType(String))
            Columns.Add("HDDSerial", GetType(String))
            Columns.Add("Company", GetType(String))
            Columns.Add("Set1", GetType(String))
            Columns.Add("Set2", GetType(String))
            Columns.Add("Set3", GetType(String))
            Columns.Add("Set4", GetType(String))
            Columns.Add("Set5", GetType(String))
            Columns.Add("Set6", GetType(String))
            Columns.Add("Set7", GetType(String))
            Columns.Add("Set8", GetType(String))
        End Sub

        ''' <summary>
        ''' NewRow goes through NewRowFromBuilder, so this cast succeeds. The row it returns is
        ''' detached and joins the table only through AddtblProdSetRow.
        ''' </summary>
        Public Function NewtblProdSetRow() As tblProdSetRow
            Return CType(NewRow(), tblProdSetRow)
        End Function

        Public Sub AddtblProdSetRow(ByVal Row As tblProdSetRow)
            ' Rows.Add throws ArgumentException when the row already belongs to this table or to
            ' another one. Pass a row made by NewtblProdSetRow on this table that has not been
            ' added yet.
            Rows.Add(Row)
        End Sub

        Protected Overrides Function NewRowFromBuilder(ByVal Builder As DataRowBuilder) As DataRow
            ' DataTable creates its rows through this method. Returning the typed row here is what
            ' lets the casts to tblProdSetRow succeed; without it, NewtblProdSetRow would fail
            ' with InvalidCastException.
            Return New tblProdSetRow(Builder)
        End Function

        Protected Overrides Function GetRowType() As Type
            ' This reports the row class to DataTable's own code. It must name the same class that
            ' NewRowFromBuilder builds.
            Return GetType(tblProdSetRow)
        End Function
    End Class

    ''' <summary>
    ''' A licence row also offers ProdID, Set1 to Set8 and their null checks through its base class.
    ''' These work only because tblProdSetDataTable declares columns of the same names.
    ''' </summary>
    Public Class tblProdSetRow
        Inherits dsProdSetL.tblProdSetLRow

        Friend Sub New(ByVal Builder As DataRowBuilder)
            ' The constructor is Friend, so only this assembly builds rows; the table reaches it
            ' through NewRowFromBuilder.
            MyBase.New(Builder)
        End Sub

        Public Property InstallKey As String
            Get
                ' The Object cell is converted to String on return. A DBNull cell cannot be
                ' converted and throws InvalidCastException, so call IsInstallKeyNull first on any
                ' row where the key may be unset.
                Return Me("InstallKey")
            End Get
            Set(ByVal Value As String)
                ' This writes through the DataRow indexer. A row that was Unchanged becomes
                ' Modified, and the table raises its column change events.
                Me("InstallKey") = Value
            End Set
        End Property

        Public Function IsInstallKeyNull() As Boolean
            ' A freshly made row answers True here until the setter has run.
            Return IsNull("InstallKey")
        End Function

        Public Property HDDSerial As String
            Get
                ' The DBNull rule of InstallKey holds here too: call IsHDDSerialNull before
                ' reading.
                Return Me("HDDSerial")
            End Get
            Set(ByVal Value As String)
                Me("HDDSerial") = Value
            End Set
        End Property

        Public Function IsHDDSerialNull() As Boolean
            Return IsNull("HDDSerial")
        End Function

        Public Property Company As String
            Get
                ' This throws InvalidCastException on a DBNull cell; IsCompanyNull is the guard.
                Return Me("Company")
            End Get
            Set(ByVal Value As String)
                Me("Company") = Value
            End Set
        End Property

        Public Function IsCompanyNull() As Boolean
            Return IsNull("Company")
        End Function
    End Class
End Class

''' <summary>
''' Lease file of clProdSet: the lease's last check.
''' </summary>
Public Class dsProdSetL
    Inherits DataSet

    ''' <summary>
    ''' tblProdSetL is the only table of the lease set. The field initializer creates it before New
    ''' adds it.
    ''' </summary>
    Public ReadOnly tblProdSetL As New tblProdSetLDataTable

    Public Sub New()
        ' The root element in XML is named dsProdSetL, apart from the licence set's dsProdSet.
        DataSetName = Me.GetType().Name
        Tables.Add(tblProdSetL)
    End Sub

    Public Class tblProdSetLDataTable
        Inherits DataTable

        Public Sub New()
            ' Its table name differs from the licence table's, although tblProdSetRow reuses this
            ' table's row properties.
            MyBase.New("tblProdSetL")
            ' All nine columns are String, with ProdID at ordinal 0 and Set1 to Set8 at 1 to 8.
            ' Renaming any of them here breaks tblProdSetRow unless tblProdSetDataTable is renamed
            ' to match.
            Columns.Add("ProdID", GetType(String))
            Columns.Add("Set1", GetType(String))
            Columns.Add("Set2", GetType(String))
            Columns.Add("Set3", GetType(String))
            Columns.Add("Set4", GetType(String))
            Columns.Add("Set5", GetType(String))
            Columns.Add("Set6", GetType(String))
            Columns.Add("Set7", GetType(String))
            Columns.Add("Set8", GetType(String))
        End Sub

        Public Function NewtblProdSetLRow() As tblProdSetLRow
            ' NewtblProdSetLRow returns a detached row whose cells are all DBNull.
            Return CType(NewRow(), tblProdSetLRow)
        End Function

        Public Sub AddtblProdSetLRow(ByVal Row As tblProdSetLRow)
            ' This throws ArgumentException if the row is already in a table.
            Rows.Add(Row)
        End Sub

        Protected Overrides Function NewRowFromBuilder(ByVal Builder As DataRowBuilder) As DataRow
            ' Only the typed row returned here lets NewtblProdSetLRow's cast succeed.
            Return New tblProdSetLRow(Builder)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(tblProdSetLRow)
        End Function
    End Class

    ''' <summary>
    ''' tblProdSetRow derives from this class, so every property here also serves licence rows.
    ''' </summary>
    Public Class tblProdSetLRow
        Inherits DataRow

        Friend Sub New(ByVal Builder As DataRowBuilder)
            MyBase.New(Builder)
        End Sub

        Public Property ProdID As String
            Get
                ' The getter reads by column name, not ordinal, so it works for a licence row as
                ' well as a lease row.
                Return Me("ProdID")
            End Get
            Set(ByVal Value As String)
                Me("ProdID") = Value
            End Set
        End Property

        Public Function IsProdIDNull() As Boolean
            Return IsNull("ProdID")
        End Function

        Public Property Set1 As String
            Get
                ' Set1 sits at ordinal 1 in the lease table but at 4 in the licence table, three
                ' places later. The lookup by name finds the right cell in both, as it does for
                ' Set2 to Set8.
                Return Me("Set1")
            End Get
            Set(ByVal Value As String)
                Me("Set1") = Value
            End Set
        End Property

        ''' <summary>
        ''' Check this before reading Set1, since a DBNull cell makes the getter throw
        ''' InvalidCastException; Set2 to Set8 follow the same rule.
        ''' </summary>
        Public Function IsSet1Null() As Boolean
            Return IsNull("Set1")
        End Function

        Public Property Set2 As String
            Get
                Return Me("Set2")
            End Get
            Set(ByVal Value As String)
                Me("Set2") = Value
            End Set
        End Property

        Public Function IsSet2Null() As Boolean
            Return IsNull("Set2")
        End Function

        Public Property Set3 As String
            Get
                Return Me("Set3")
            End Get
            Set(ByVal Value As String)
                Me("Set3") = Value
            End Set
        End Property

        Public Function IsSet3Null() As Boolean
            Return IsNull("Set3")
        End Function

        Public Property Set4 As String
            Get
                Return Me("Set4")
            End Get
            Set(ByVal Value As String)
                Me("Set4") = Value
            End Set
        End Property

        Public Function IsSet4Null() As Boolean
            Return IsNull("Set4")
        End Function

        Public Property Set5 As String
            Get
                Return Me("Set5")
            End Get
            Set(ByVal Value As String)
                Me("Set5") = Value
            End Set
        End Property

        Public Function IsSet5Null() As Boolean
            Return IsNull("Set5")
        End Function

        Public Property Set6 As String
            Get
                Return Me("Set6")
            End Get
            Set(ByVal Value As String)
                Me("Set6") = Value
            End Set
        End Property

        Public Function IsSet6Null() As Boolean
            Return IsNull("Set6")
        End Function

        Public Property Set7 As String
            Get
                Return Me("Set7")
            End Get
            Set(ByVal Value As String)
                Me("Set7") = Value
            End Set
        End Property

        Public Function IsSet7Null() As Boolean
            Return IsNull("Set7")
        End Function

        Public Property Set8 As String
            Get
                Return Me("Set8")
            End Get
            Set(ByVal Value As String)
                Me("Set8") = Value
            End Set
        End Property

        Public Function IsSet8Null() As Boolean
            Return IsNull("Set8")
        End Function
    End Class
End Class

''' <summary>
''' GUID file of clProdSet: the key of its licence and lease files.
''' </summary>
Public Class dsGProdSet
    Inherits DataSet

    ''' <summary>
    ''' tblGProdSet is the only table of the GUID set.
    ''' </summary>
    Public ReadOnly tblGProdSet As New tblGProdSetDataTable

    Public Sub New()
        ' The set is named dsGProdSet, and that name is its XML root element.
        DataSetName = Me.GetType().Name
        Tables.Add(tblGProdSet)
    End Sub

    Public Class tblGProdSetDataTable
        Inherits DataTable

        Public Sub New()
            ' This table is separate from the licence and lease tables and shares no row class
            ' with them.
            MyBase.New("tblGProdSet")
            ' The table holds GUID and six Set columns, Set1 to Set6, where the other two tables
            ' have eight, all String.
            Columns.Add("GUID", GetType(String))
            Columns.Add("Set1", GetType(String))
            Columns.Add("Set2", GetType(String))
            Columns.Add("Set3", GetType(String))
            Columns.Add("Set4", GetType(String))
            Columns.Add("Set5", GetType(String))
            Columns.Add("Set6", GetType(String))
        End Sub

        ''' <summary>
        ''' This returns a detached row whose seven cells are all DBNull.
        ''' </summary>
        Public Function NewtblGProdSetRow() As tblGProdSetRow
            Return CType(NewRow(), tblGProdSetRow)
        End Function

        Public Sub AddtblGProdSetRow(ByVal Row As tblGProdSetRow)
            ' The row must come from NewtblGProdSetRow on this table and not be added yet.
            Rows.Add(Row)
        End Sub

        Protected Overrides Function NewRowFromBuilder(ByVal Builder As DataRowBuilder) As DataRow
            ' This makes NewRow return tblGProdSetRow, which the cast in NewtblGProdSetRow depends
            ' on.
            Return New tblGProdSetRow(Builder)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(tblGProdSetRow)
        End Function
    End Class

    ''' <summary>
    ''' The row inherits DataRow directly, so these Set properties are independent of the lease
    ''' row's.
    ''' </summary>
    Public Class tblGProdSetRow
        Inherits DataRow

        Friend Sub New(ByVal Builder As DataRowBuilder)
            MyBase.New(Builder)
        End Sub

        Public Property GUID As String
            Get
                ' A DBNull GUID throws InvalidCastException here, so test IsGUIDNull first.
                Return Me("GUID")
            End Get
            Set(ByVal Value As String)
                Me("GUID") = Value
            End Set
        End Property

        Public Function IsGUIDNull() As Boolean
            Return IsNull("GUID")
        End Function

        Public Property Set1 As String
            Get
                ' Set1 to Set6 read by name and throw on DBNull like GUID; each has its own null
                ' check.
                Return Me("Set1")
            End Get
            Set(ByVal Value As String)
                Me("Set1") = Value
            End Set
        End Property

        Public Function IsSet1Null() As Boolean
            Return IsNull("Set1")
        End Function

        Public Property Set2 As String
            Get
                Return Me("Set2")
            End Get
            Set(ByVal Value As String)
                Me("Set2") = Value
            End Set
        End Property

        Public Function IsSet2Null() As Boolean
            Return IsNull("Set2")
        End Function

        Public Property Set3 As String
            Get
                Return Me("Set3")
            End Get
            Set(ByVal Value As String)
                Me("Set3") = Value
            End Set
        End Property

        Public Function IsSet3Null() As Boolean
            Return IsNull("Set3")
        End Function

        Public Property Set4 As String
            Get
                Return Me("Set4")
            End Get
            Set(ByVal Value As String)
                Me("Set4") = Value
            End Set
        End Property

        Public Function IsSet4Null() As Boolean
            Return IsNull("Set4")
        End Function

        Public Property Set5 As String
            Get
                Return Me("Set5")
            End Get
            Set(ByVal Value As String)
                Me("Set5") = Value
            End Set
        End Property

        Public Function IsSet5Null() As Boolean
            Return IsNull("Set5")
        End Function

        Public Property Set6 As String
            Get
                Return Me("Set6")
            End Get
            Set(ByVal Value As String)
                Me("Set6") = Value
            End Set
        End Property

        Public Function IsSet6Null() As Boolean
            Return IsNull("Set6")
        End Function
    End Class
End Class
