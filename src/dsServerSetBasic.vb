Namespace Global.NorreLio.Obberen.Common.ServerSetDatabase
    ''' <summary>
    ''' Instance settings file of clServerSetIndividual: one tblServerSet row.
    ''' </summary>
    Public Class dsServerSetBasic
        Inherits DataSet

        ''' <summary>
        ''' The table is created with the dataset and, being ReadOnly, is never swapped for another
        ''' object, so ReadXml fills this same instance and the field stays valid after a load.
        ''' </summary>
        Public ReadOnly tblServerSet As New tblServerSetDataTable

        Public Sub New()
            ' The name comes from the runtime type, so the XML root element follows the class
            ' actually built: "dsServerSetBasic" for this class, but "dsServerSetRST" for the
            ' derived RST class, which is the root the RST test file uses.
            DataSetName = Me.GetType().Name
            ' Only tables in Tables are written by WriteXml or filled by ReadXml; without this
            ' step the settings row would never reach the file.
            Tables.Add(tblServerSet)
        End Sub

        Public Class tblServerSetDataTable
            Inherits DataTable

            Public Sub New()
                ' The table name is the element name of each row in the XML, so files hold
                ' <tblServerSet> elements under the root.
                MyBase.New("tblServerSet")
                ' All three columns are String and allow DBNull, so a column missing from a file
                ' loads as DBNull rather than failing; the RST test file, for example, has no
                ' Password element.
                Columns.Add("InstanceName", GetType(String))
                Columns.Add("UserName", GetType(String))
                Columns.Add("Password", GetType(String))
            End Sub

            Public Function NewtblServerSetRow() As tblServerSetRow
                ' NewRow goes through NewRowFromBuilder below, which is why this cast succeeds;
                ' the row stays detached until AddtblServerSetRow is called.
                Return CType(NewRow(), tblServerSetRow)
            End Function

            Public Sub AddtblServerSetRow(ByVal Row As tblServerSetRow)
                ' DataRowCollection.Add throws ArgumentException if the row already belongs to a
                ' table, so a row can be added only once.
                Rows.Add(Row)
            End Sub

            Protected Overrides Function NewRowFromBuilder(ByVal Builder As DataRowBuilder) As DataRow
                ' This override makes NewRow and ReadXml build tblServerSetRow objects instead of
                ' plain DataRow, so the typed properties work on rows loaded from a file.
                Return New tblServerSetRow(Builder)
            End Function

            Protected Overrides Function GetRowType() As Type
                ' DataTable uses this type when it creates row arrays, such as those returned by
                ' Select, so they hold tblServerSetRow.
                Return GetType(tblServerSetRow)
            End Function
        End Class

        Public Class tblServerSetRow
            Inherits DataRow

            ''' <summary>
            ''' Friend keeps rows from being built outside the table; callers obtain one through
            ''' NewtblServerSetRow.
            ''' </summary>
            Friend Sub New(ByVal Builder As DataRowBuilder)
                MyBase.New(Builder)
            End Sub

            Public Property InstanceName As String
                Get
                    ' With implicit conversion, a DBNull value throws InvalidCastException here,
                    ' so callers must check IsInstanceNameNull first on rows read from a file.
                    Return Me("InstanceName")
                End Get
                Set(ByVal Value As String)
                    Me("InstanceName") = Value
                End Set
            End Property

            Public Function IsInstanceNameNull() As Boolean
                ' True when the column holds DBNull, for example when the element was absent from
                ' the loaded XML.
                Return IsNull("InstanceName")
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
                    ' The row returns exactly the string that was stored; it does no encryption or
                    ' decryption itself.
                    Return Me("Password")
                End Get
                Set(ByVal Value As String)
                    Me("Password") = Value
                End Set
            End Property

            Public Function IsPasswordNull() As Boolean
                Return IsNull("Password")
            End Function
        End Class
    End Class
End Namespace

Namespace Global.NorreLio.Obberen.Common.ServerSetRST
    ''' <summary>
    ''' Reporting instance settings file of clServerSetRST; it holds the same row as
    ''' dsServerSetBasic.
    ''' </summary>
    Public Class dsServerSetRST
        Inherits ServerSetDatabase.dsServerSetBasic
    End Class
End Namespace

Namespace Global.NorreLio.Obberen.Common.ServerSetSMS
    ''' <summary>
    ''' Messaging settings file of clServerSetSMS: one tblServerSet row.
    ''' </summary>
    Public Class dsServerSetSMS
        Inherits DataSet

        ''' <summary>
        ''' Same pattern as the basic dataset: one table object, created with the dataset and kept
        ''' for its lifetime.
        ''' </summary>
        Public ReadOnly tblServerSet As New tblServerSetDataTable

        Public Sub New()
            ' Gives the XML root "dsServerSetSMS".
            DataSetName = Me.GetType().Name
            Tables.Add(tblServerSet)
        End Sub

        Public Class tblServerSetDataTable
            Inherits DataTable

            Public Sub New()
                MyBase.New("tblServerSet")
                Columns.Add("UserName", GetType(String))
                Columns.Add("Password", GetType(String))
                ' Long, not Integer, because reply IDs can pass Integer.MaxValue (2147483647); the
                ' SMS test round-trips 5000000000.
                Columns.Add("LastReplyID", GetType(Long))
                Columns.Add("SpellCheckDict", GetType(Integer))
                Columns.Add("Provider", GetType(String))
                ' Kept as String so a leading "+" or leading zeros survive, as in "+4712345678".
                Columns.Add("SenderNumber", GetType(String))
            End Sub

            Public Function NewtblServerSetRow() As tblServerSetRow
                Return CType(NewRow(), tblServerSetRow)
            End Function

            Public Sub AddtblServerSetRow(ByVal Row As tblServerSetRow)
                Rows.Add(Row)
            End Sub

            Protected Overrides Function NewRowFromBuilder(ByVal Builder As DataRowBuilder) As DataRow
                Return New tblServerSetRow(Builder)
            End Function

            Protected Overrides Function GetRowType() As Type
                Return GetType(tblServerSetRow)
            End Function
        End Class

        Public Class tblServerSetRow
            Inherits DataRow

            Friend Sub New(ByVal Builder As DataRowBuilder)
                MyBase.New(Builder)
            End Sub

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
                    Return Me("Password")
                End Get
                Set(ByVal Value As String)
                    Me("Password") = Value
                End Set
            End Property

            Public Function IsPasswordNull() As Boolean
                Return IsNull("Password")
            End Function

            Public Property LastReplyID As Long
                Get
                    ' A DBNull value cannot convert to Long and throws InvalidCastException, so
                    ' check IsLastReplyIDNull before reading a row loaded from a file.
                    Return Me("LastReplyID")
                End Get
                Set(ByVal Value As Long)
                    Me("LastReplyID") = Value
                End Set
            End Property

            Public Function IsLastReplyIDNull() As Boolean
                Return IsNull("LastReplyID")
            End Function

            Public Property SpellCheckDict As Integer
                Get
                    ' Same rule as LastReplyID: a DBNull value throws on conversion to Integer, so
                    ' call IsSpellCheckDictNull first.
                    Return Me("SpellCheckDict")
                End Get
                Set(ByVal Value As Integer)
                    Me("SpellCheckDict") = Value
                End Set
            End Property

            Public Function IsSpellCheckDictNull() As Boolean
                Return IsNull("SpellCheckDict")
            End Function

            Public Property Provider As String
                Get
                    Return Me("Provider")
                End Get
                Set(ByVal Value As String)
                    Me("Provider") = Value
                End Set
            End Property

            Public Function IsProviderNull() As Boolean
                Return IsNull("Provider")
            End Function

            Public Property SenderNumber As String
                Get
                    Return Me("SenderNumber")
                End Get
                Set(ByVal Value As String)
                    Me("SenderNumber") = Value
                End Set
            End Property

            Public Function IsSenderNumberNull() As Boolean
                Return IsNull("SenderNumber")
            End Function
        End Class
    End Class
End Namespace
