Imports System.Data.OleDb
Imports System.Data
Imports System.IO
Namespace Database
''' <summary>Wrapper class for accessing Microsoft Access databases.</summary>
''' <remarks>Each Access database is modelled as an AccessDatabase object.</remarks>
<Serializable> Public Class AccessDatabase
    Public Path As String
    Public needPassword As Boolean = False
    Public UserName As String
    Public Password As String
    Public needWorkBook As Boolean = False
    Public WorkBookPath As String
    Sub New()

    End Sub
    Sub New(strPath As String)
        Path = strPath
    End Sub
    Sub New(strPath As String, strPassword As String)
        Path = strPath
        needPassword = True
        Password = strPassword
    End Sub
    Sub New(strPath As String, strUsername As String, strPassword As String)
        Path = strPath
        needPassword = True
        UserName = strUsername
        Password = strPassword
    End Sub
    ''' <summary>
    ''' Argument order is path, workgroup file, user name, password.
    ''' </summary>
    Sub New(strPath As String, strWorkBookPath As String, strUsername As String, strPassword As String)
        Path = strPath
        needPassword = True
        UserName = strUsername
        Password = strPassword
        needWorkBook = True
        WorkBookPath = strWorkBookPath
    End Sub

    ''' <summary>Tries to open a connection to the Access database to test whether the connection properties supplied can work.</summary>
    ''' <returns>Whether the connection can be opened or not.</returns>
    Public Function Test(Optional ByRef strError As String = "") As Boolean
        ' True unless opening throws; the Using block disposes the test connection either way.
        Test = True
        Using ODC As New OleDb.OleDbConnection
            ODC.ConnectionString = Me.ConnectionString
            Try
                ODC.Open()
            Catch ex As Exception
                strError = ex.Message
                Test = False
            End Try
        End Using
    End Function


    ''' <summary>Opens a connection to an Access database.</summary>
    ''' <returns>An Access database connection object.</returns>
    ''' <exception cref="System.Data.OleDb.OleDbException"></exception>
    Public Function Open() As OleDb.OleDbConnection
        ' The caller owns the returned connection and should pass it to Close.
        Dim ODC As New OleDb.OleDbConnection()
        ODC.ConnectionString = Me.ConnectionString
        Try
            ODC.Open()
            Return ODC
        Catch ex As OleDbException
            Throw
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>Closes a connection on an Access database.</summary>
    ''' <param name="ODC">The Access database connection to close.</param>
    Public Shared Sub Close(ODC As OleDb.OleDbConnection)
        ODC.Dispose()
    End Sub

    ''' <summary>Performs a row-returning query on the Access database.</summary>
    ''' <param name="SQL">The query.</param>
    ''' <param name="ODC">An open database connection object of accessDatabase().Open type.</param>
    ''' <returns>A System.Data.DataTable</returns>
    ''' <exception cref="Exception"></exception>
    Public Function PerformQuery(SQL As String, ODC As OleDb.OleDbConnection) As DataTable
        PerformQuery = New DataTable
        Dim ODC_DA As New OleDbDataAdapter With {
                .SelectCommand = New OleDbCommand(SQL, ODC)}
        ' The caller owns ODC. If it is passed in closed, Fill opens it and closes it again.
        ODC_DA.Fill(PerformQuery)
        ODC_DA.Dispose()
    End Function

    ''' <summary>Performs a row-returning query on the Access database.</summary>
    ''' <param name="SQL">The query.</param>
    ''' <returns>A System.Data.DataTable</returns>
    ''' <exception cref="OleDb.OleDbException"></exception>
    Public Function PerformQuery(SQL As String) As DataTable
        PerformQuery = New DataTable
        Dim ODC_DA As New OleDbDataAdapter
        Dim ODC As New OleDb.OleDbConnection()
        ODC.ConnectionString = Me.ConnectionString
        Try
            ODC.Open()
            ' The connection is opened before this check, so a bad connection is reported first.
            ' An empty query throws a plain Exception, not an OleDbException.
            If SQL = "" Then Throw New Exception("No SQL query specified")
            ODC_DA.SelectCommand = New OleDbCommand(SQL, ODC)
            ODC_DA.Fill(PerformQuery)
        Catch ex As OleDbException
            Throw
        Catch ex As Exception
            Throw
        Finally
            ODC_DA.Dispose()
            ' The connection is closed on every path, so the returned table is disconnected.
            Close(ODC)
        End Try
    End Function

    ''' <summary>Performs a non-row-returning query on the Access database.</summary>
    ''' <param name="SQL">The query.</param>
    ''' <exception cref="OleDb.OleDbException"></exception>
    Public Sub PerformNonQuery(SQL As String)
        Dim ODC As New OleDb.OleDbConnection
        ODC.ConnectionString = ConnectionString
        Try
            ODC.Open()
            If SQL = "" Then Throw New Exception("No SQL query specified")
            Using ODC_Command As New OleDbCommand(SQL, ODC)
                ODC_Command.ExecuteNonQuery()
            End Using
        Catch ex As OleDbException
            Throw
        Catch ex As Exception
            Throw
        Finally
            Close(ODC)
        End Try
    End Sub

    ''' <summary>Syncs a data table back into the original access database.</summary>
    ''' <param name="SQL">An SQL query to fetch the original table.</param>
    ''' <param name="DT">A table with modifications.</param>
    ''' <remarks>Make sure the SQL query fetches most if not all of the columns to avoid destroying original data. Also ensure that the table you are fetching from the same database you are updating data to, unless you have encrypted workbooks.</remarks>
    Public Sub UpdateData(SQL As String, DT As DataTable)
        Dim ODC As New OleDb.OleDbConnection()
        ODC.ConnectionString = Me.ConnectionString
        Try
            ODC.Open()
            Dim ODC_DA As OleDbDataAdapter
            Dim ODC_CMD As New OleDbCommand(SQL, ODC)
            ODC_CMD.CommandType = CommandType.Text
            ODC_DA = New OleDbDataAdapter(ODC_CMD)
            Dim CB As OleDbCommandBuilder = New OleDbCommandBuilder(ODC_DA)
            ' Brackets let the generated commands handle column names with spaces or reserved
            ' words.
            CB.QuotePrefix = "["
            CB.QuoteSuffix = "]"
            ' CommandBuilder needs the SELECT to return a primary key or unique column to build
            ' UPDATE and DELETE commands. Only rows whose RowState is not Unchanged are written.
            ODC_DA.Update(DT)
        Catch ex As Exception
            Throw
        Finally
            Close(ODC)
        End Try
    End Sub

    ''' <summary>Gets a System.Collections.Generic List collection of database tables and fields, sourced from the real Access database.</summary>
    ''' <exception cref="OleDbException"></exception>
    Public Function RetrieveTableFieldsFromDB() As List(Of Table)
        RetrieveTableFieldsFromDB = New List(Of Table)
        Dim ODC As New OleDbConnection
        ODC.ConnectionString = ConnectionString
        Try

            ODC.Open()
            ' The "TABLE" type restriction returns user tables only; system tables and saved
            ' queries are left out.
            Dim ODC_SchemaTable As DataTable = ODC.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
            For t = 0 To ODC_SchemaTable.Rows.Count - 1
                Dim tmpTable As New Table(ODC_SchemaTable.Rows.Item(t).Item(ODC_SchemaTable.Columns.Item("TABLE_NAME")).ToString)
                ' The third restriction element is TABLE_NAME, so only this table's columns are
                ' returned.
                Dim ODC_SchemaColumn As DataTable = ODC.GetOleDbSchemaTable(OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, tmpTable.Name})
                If ODC_SchemaColumn.Rows.Count > 0 Then
                    For f = 0 To ODC_SchemaColumn.Rows.Count - 1
                        Dim strName = ODC_SchemaColumn.Rows.Item(f).Item(ODC_SchemaColumn.Columns.Item("COLUMN_NAME")).ToString
                        Dim strDesc = ODC_SchemaColumn.Rows.Item(f).Item(ODC_SchemaColumn.Columns.Item("DESCRIPTION")).ToString
                        ' ToCreateFieldSQL accepts only some of these types, so a table read here
                        ' may not turn back into SQL.
                        Dim typField As OleDbType = CType(ODC_SchemaColumn.Rows.Item(f).Item(ODC_SchemaColumn.Columns.Item("DATA_TYPE")), OleDbType)
                        Dim fNullable = CType(ODC_SchemaColumn.Rows.Item(f).Item(ODC_SchemaColumn.Columns.Item("IS_NULLABLE")), Boolean)
                        Dim colSize As Long
                        ' Non-character columns report DBNull here and get size 0.
                        ' ToCreateFieldSQL turns a WChar field of size 0 into MEMO.
                        If IsDBNull(ODC_SchemaColumn.Rows.Item(f).Item(ODC_SchemaColumn.Columns.Item("CHARACTER_MAXIMUM_LENGTH"))) Then
                            colSize = 0
                        Else
                            colSize = CType(ODC_SchemaColumn.Rows.Item(f).Item(ODC_SchemaColumn.Columns.Item("CHARACTER_MAXIMUM_LENGTH")), Long)
                        End If
                        tmpTable.Fields.Add(New Field(strName, strDesc, typField, fNullable, colSize))
                    Next
                End If
                RetrieveTableFieldsFromDB.Add(tmpTable)
            Next
        Catch ex As OleDbException
            Throw
        Catch ex As Exception
            Throw
        Finally
            Close(ODC)
        End Try
    End Function

    ''' <summary>Class representation of an Access database table.</summary>
    <Serializable> Public Class Table
        Public Name As String
        Public Fields As New List(Of Field)
        Public Sub New(strName As String)
            Name = strName
        End Sub

        ''' <summary>Produces an SQL command to create a representation of the class in an Access database.</summary>
        Public Function ToCreateTableSQL() As String
            Dim tmpList As New System.Collections.Generic.List(Of String)
            For Each objField As Field In Fields
                tmpList.Add(objField.ToCreateFieldSQL)
            Next
            ' Fields a (WChar, size 10, not nullable) and b (Boolean) in table T give "CREATE
            ' TABLE [T] ([a] TEXT(10) NOT NULL,[b] YESNO)". Field order follows the Fields list.
            Return "CREATE TABLE [" & Name & "] (" & Join(tmpList.ToArray, ",") & ")"
        End Function

        ''' <summary>Produces an SQL command to remove a representation of the class in an Access database.</summary>
        Public Function ToRemoveTableSQL() As String
            Return "DROP TABLE [" & Name & "]"
        End Function
    End Class

    ''' <summary>Class representation of an Access database table field.</summary>
    <Serializable> Public Class Field

        Sub New(strName As String, strDescription As String, oleType As OleDbType, isNullable As Boolean, colSize As Long)
            Name = strName
            Description = strDescription
            DataType = oleType
            Nullable = isNullable
            fieldSize = colSize
        End Sub
        Public Sub New(strName As String, typField As OleDbType, Optional colSize As Long = 0)
            Name = strName
            DataType = typField
            fieldSize = colSize
        End Sub

        Public Name As String
        Public Description As String
        Public DataType As OleDbType
        ''' <summary>
        ''' Fields made with the shorter constructor stay nullable, since only the five-argument
        ''' constructor sets this.
        ''' </summary>
        Public Nullable As Boolean = True
        Public fieldSize As Long
        Public Function ToCreateFieldSQL() As String

            Dim tmpReturn As String = ""

            Select Case DataType
                Case OleDbType.WChar
                    ' Size 0 means MEMO; any other size gives a sized text field, e.g. 50 gives
                    ' TEXT(50).
                    Select Case fieldSize
                        Case 0
                            tmpReturn = "[" & Name & "] MEMO"
                        Case Else
                            tmpReturn = "[" & Name & "] TEXT(" & fieldSize.ToString & ")"
                    End Select
                Case OleDbType.Boolean
                    tmpReturn = "[" & Name & "] YESNO"
                Case OleDbType.Currency
                    tmpReturn = "[" & Name & "] CURRENCY"
                Case OleDbType.Date
                    tmpReturn = "[" & Name & "] DATETIME"
                Case OleDbType.UnsignedTinyInt
                    tmpReturn = "[" & Name & "] BYTE"
                Case OleDbType.SmallInt
                    tmpReturn = "[" & Name & "] SMALLINT"
                Case OleDbType.Integer
                    ' Size -1 marks an AUTOINCREMENT field. Any other size on an Integer field is
                    ' ignored.
                    Select Case fieldSize
                        Case -1
                            tmpReturn = "[" & Name & "] AUTOINCREMENT"
                        Case Else
                            tmpReturn = "[" & Name & "] INTEGER"
                    End Select
                Case OleDbType.Single
                    tmpReturn = "[" & Name & "] SINGLE"
                Case OleDbType.Double
                    tmpReturn = "[" & Name & "] DOUBLE"
                Case OleDbType.Numeric
                    tmpReturn = "[" & Name & "] DECIMAL"
                ' One unsupported field makes ToCreateTableSQL throw for the whole table.
                Case Else
                    Throw New Exception("Data type is not supported")
            End Select
            If Not Nullable Then
                If Not tmpReturn = "" Then
                    tmpReturn = tmpReturn & " NOT NULL"
                End If
            End If

            Return tmpReturn
        End Function
    End Class


    Public Class LookupTable
        Public Table As String
        Public DT As DataTable
        ''' <summary>Look up a value from a lookup table and return its value(s).</summary>
        ''' <param name="strTable">The name of the lookup table.</param>
        ''' <param name="DB">Any database containing that lookup table.</param>
        Sub New(strTable As String, DB As AccessDatabase)
            Table = strTable
            ' The whole table is read once here. Later lookups search this copy, not the database.
            DT = DB.PerformQuery("SELECT * FROM " & Table)
        End Sub

        ''' <summary>Performs a lookup on an entire table and returns all fields from the first
        ''' returned row as a Dictionary.</summary>
        ''' <remarks>You can use this function when the table only contains a unique record or if you only care about the first
        ''' result of the Lookup.</remarks>
        Public Function Lookup() As Dictionary(Of String, Object)
            ' Only the first row is used. A table with no rows returns Nothing.
            For Each DR As System.Data.DataRow In DT.Rows
                Dim tmpDictionary As New Dictionary(Of String, Object)
                For i = 0 To DT.Columns.Count - 1
                    ' DBNull becomes Nothing so callers can test values with Is Nothing.
                    If IsDBNull(DR.Item(i)) Then
                        tmpDictionary.Add(DT.Columns(i).Caption, Nothing)
                    Else
                        tmpDictionary.Add(DT.Columns(i).Caption, DR.Item(i))
                    End If
                Next
                Return tmpDictionary
            Next
            Return Nothing
        End Function

        ''' <summary>Performs a lookup on an entire table and returns a list of all matches as a Dictionary.</summary>
        Public Function Lookup(Of T)(colName As String, val As T) As List(Of Dictionary(Of String, Object))
            Lookup = New List(Of Dictionary(Of String, Object))
            For Each DR As System.Data.DataRow In DT.Rows
                ' T must be the column's stored type; Field(Of T) throws on a mismatch. A null never matches.
                If Not DR.IsNull(colName) AndAlso DR.Field(Of T)(colName).Equals(val) = True Then
                    Dim tmpDictionary As New Dictionary(Of String, Object)
                    For i = 0 To DT.Columns.Count - 1
                        If IsDBNull(DR.Item(i)) Then
                            tmpDictionary.Add(DT.Columns(i).Caption, Nothing)
                        Else
                            tmpDictionary.Add(DT.Columns(i).Caption, DR.Item(i))
                        End If
                    Next
                    Lookup.Add(tmpDictionary)
                End If
            Next
        End Function

        ''' <summary>Performs a lookup on an entire table and returns the first match for an index value found in a column
        ''' as a Dictionary.</summary>
        ''' <remarks>This Lookup should be used when the specific table only ever contains one match for the index field</remarks>
        Public Function LookupFromKey(Of T)(colName As String, val As T) As Dictionary(Of String, Object)
            ' When no row matches, an empty dictionary is returned, not Nothing as in Lookup().
            LookupFromKey = New Dictionary(Of String, Object)
            For Each DR As System.Data.DataRow In DT.Rows
                If Not DR.IsNull(colName) AndAlso DR.Field(Of T)(colName).Equals(val) = True Then
                    For i = 0 To DT.Columns.Count - 1
                        If IsDBNull(DR.Item(i)) Then
                            LookupFromKey.Add(DT.Columns(i).Caption, Nothing)
                        Else
                            LookupFromKey.Add(DT.Columns(i).Caption, DR.Item(i))
                        End If
                    Next
                    ' The first match wins; later rows with the same key are ignored.
                    Exit For
                End If
            Next
        End Function
    End Class

    ''' <summary>Check if a table exists within the current Access mdb/edb instance.</summary>
    ''' <returns>True if table name is found; False if not found.</returns>
    Public Function DoesTableExist(tblName As String) As Boolean
        Dim conn As OleDbConnection = Open()
        Try
            ' .GetSchema() will take an array as an arg for restrictions
            ' Nothing entries specify no restriction on that element
            ' Specify the tableName (3rd element in resultset without ...
            ' ... restrictions) as the string value
            Dim restrictions() As String = { _
                Nothing, _
                Nothing, _
                tblName, _
                Nothing _
            }

            ' The fourth restriction (table type) is Nothing, so a view or system table with this
            ' name also counts as existing.
            Dim objSchemaDataTable As DataTable = conn.GetSchema( _
                "Tables", _
                restrictions _
            )

            If objSchemaDataTable.Rows.Count = 0 Then
                DoesTableExist = False

            Else
                DoesTableExist = True

            End If

            ' Cleanup
            objSchemaDataTable.Dispose()

        Finally
            Close(conn)

        End Try
    End Function

    Public Function DoesFieldExist(tblName As String, fldName As String) As Boolean

        Dim conn As OleDbConnection = Open()
        Try
            Dim objSchemaDataTable As New DataTable()
            ' Fill adds the column schema even when no rows come back, so an empty table still
            ' reports its fields. IndexOf ignores case when the match is unambiguous.
            Dim strQuery As String = "Select TOP 1 * from " & tblName
            Dim objAdapter As New OleDbDataAdapter(strQuery, conn)
            objAdapter.Fill(objSchemaDataTable)

            If objSchemaDataTable.Columns.IndexOf(fldName) = -1 _
            Then
                DoesFieldExist = False

            Else
                DoesFieldExist = True

            End If

            ' Cleanup
            objSchemaDataTable.Dispose()

        Finally
            Close(conn)

        End Try
    End Function

    ''' <summary>
    ''' Every public field is copied. A new connection field must be added here too, or clones will
    ''' lose it.
    ''' </summary>
    Public Function Clone() As AccessDatabase
        Return New AccessDatabase With {
            .Path = Path, .needPassword = needPassword,
            .UserName = UserName, .Password = Password, .needWorkBook = needWorkBook,
            .WorkBookPath = WorkBookPath}
    End Function

    ''' <summary>Returns the SNS type of the database.</summary>
    Public Function SNSType(ByRef strError As String) As String
        Try
            ' A version_no of 3 and version_no_sub of 2 give "SNS3_2"; with no version_no_sub
            ' column the result is "SNS3". A missing table or column, or an empty table, gives "".
            If DoesTableExist("srs_ooak") = True Then
                Dim lkp_snsversion As New LookupTable("srs_ooak", Me)
                Dim fldsfromsnsversion = lkp_snsversion.Lookup()
                If fldsfromsnsversion IsNot Nothing AndAlso fldsfromsnsversion.ContainsKey("version_no") = True Then
                    If fldsfromsnsversion.ContainsKey("version_no_sub") = True Then
                        Return "SNS" & fldsfromsnsversion.Item("version_no").ToString & "_" & fldsfromsnsversion.Item("version_no_sub").ToString
                    Else
                        Return "SNS" & fldsfromsnsversion.Item("version_no").ToString
                    End If
                End If
            End If
        Catch ex As OleDb.OleDbException
            strError = ex.Message
        End Try
        Return ""
    End Function

    Public Shared Function PerformQuery(SQL As String, ParamArray DB() As AccessDatabase) As DataTable
        Dim DT As New DataTable
        For Each objDB As AccessDatabase In DB
            ' A database whose file is missing is skipped without error. If none of the files
            ' exist, the result is an empty table with no columns.
            If File.Exists(objDB.Path) Then
                ' Merge adds any columns not yet present and appends the rows of each result. No
                ' primary key is set by Fill, so rows are not matched up.
                DT.Merge(objDB.PerformQuery(SQL))
            End If
        Next
        ' Rows are sorted and made distinct only when more than one database is passed. A single
        ' database keeps the query's order and any duplicate rows.
        If DB.Count > 1 Then
            Return SortDataTable(DT)
        Else
            Return DT
        End If
    End Function

    Public Shared Function SortDataTable(DT As DataTable, Optional sortSQL As String = "") As DataTable
        ' A table that is Nothing or has no rows is returned as it is.
        If Not DT Is Nothing AndAlso DT.Rows.Count > 0 Then

            Dim tmpList(DT.Columns.Count - 1) As String
            ' A supplied sortSQL is a DataView sort expression such as "Name DESC", not an SQL
            ' ORDER BY clause.
            If sortSQL = "" Then
                For index = 0 To tmpList.Length - 1
                    tmpList(index) = DT.Columns.Item(index).Caption
                Next

                ' DataView sorts ascending by default, so every column sorts ascending. For
                ' captions a, b and c the sort string is "a,b,c ASC".
                DT.DefaultView.Sort = Join(tmpList, ",") & " ASC"

            Else
                DT.DefaultView.Sort = sortSQL
            End If
            ' ToTable(True) keeps only distinct rows, so a row returned by two files appears once.
            ' For example, two files each returning the same three rows give three rows, not six.
            Return DT.DefaultView.ToTable(True)

        Else
            Return DT
        End If
    End Function

    Public Shared Sub InsertValueIntoRow(value As Object, ByRef row As DataRow, colName As String)
        ' A column name not in the table is ignored without error.
        If row.Table.Columns.Contains(colName) = False Then Exit Sub
        ' DBNull.Value.ToString is "", so DBNull and blank strings both become Nothing here, and
        ' the cell then keeps whatever it held before.
        If Not value Is Nothing AndAlso value.ToString = "" Then value = Nothing
        If IsDBNull(value) = False AndAlso Not value Is Nothing Then
            ' Only an exact type match is assigned directly. Anything else is converted according
            ' to the column's type.
            If value.GetType Is row.Table.Columns(colName).DataType Then
                row(colName) = value

            Else
                Try

                    ' The column type is matched by its full type name. Unlisted types throw, and
                    ' a failed conversion (e.g. "abc" into an Integer column) throws too.
                    Select Case row.Table.Columns(colName).DataType.ToString
                        Case GetType(Boolean).ToString
                            row(colName) = CType(value, Boolean)
                        Case GetType(Byte).ToString
                            row(colName) = CType(value, Byte)
                        Case GetType(Date).ToString
                            row(colName) = CType(value, Date)
                        Case GetType(Double).ToString
                            row(colName) = CType(value, Double)
                        Case GetType(Decimal).ToString
                            row(colName) = CType(value, Decimal)
                        Case GetType(Int16).ToString
                            row(colName) = Convert.ToInt16(value)
                        Case GetType(Integer).ToString
                            row(colName) = CType(value, Integer)
                        Case GetType(Int64).ToString
                            row(colName) = CType(value, Long)
                        Case GetType(Single).ToString
                            row(colName) = CType(value, Single)
                        Case GetType(String).ToString
                            row(colName) = CType(value, String)
                        Case Else
                            Throw New Exception(row.Table.Columns(colName).DataType.ToString & " not found.")
                    End Select
                Catch ex As Exception
                    Throw
                End Try
            End If
        End If
    End Sub

    ''' <summary>Returns the default connection string to the Access database.</summary>
    Private Function ConnectionString() As String
        ConnectionString = ""
        ' FileInfo resolves a relative Path against the current directory and throws when Path is
        ' Nothing or empty.
        Dim f As New System.IO.FileInfo(Path)
        If needPassword = True Then
            If needWorkBook = True Then
                ' Workgroup security: the user and password are checked against the system
                ' database at WorkBookPath.
                ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & f.FullName & ";User Id=" &
                    UserName & ";Password=" & Password & ";Jet OLEDB:System Database=" & WorkBookPath & ";"
            ElseIf UserName = "" Then
                ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & f.FullName & ";Jet OLEDB:Database Password=" & Password & ";"
            Else
                ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & f.FullName & ";User Id=" &
                    UserName & ";Password=" & Password & ";"
            End If
        Else
            ' The Jet 4.0 OLE DB provider is available only to 32-bit processes.
            ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & f.FullName & ";"
        End If
    End Function

End Class


<Serializable> Public Class AccessDatabaseException : Inherits Exception
    Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
    Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub
    ''' <summary>
    ''' Needed so this Serializable exception can be rebuilt when it is deserialized.
    ''' </summary>
    Public Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class
End Namespace
