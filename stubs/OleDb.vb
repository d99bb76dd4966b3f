' Stand-in for the Jet OLE DB provider (Microsoft.Jet.OLEDB.4.0) of System.Data.OleDb, compiled in
' off Windows only (Article5Browser.vbproj), where Mono's OleDb is not implemented. Visual Basic binds
' these classes over the ones of the same name in System.Data, so Database.vb stays as it is. Only
' the members the program calls are here; they hand the SQL on to SQLite (Mono.Data.Sqlite), and the
' Data Source of the Jet connection string names a SQLite file (see stubs/make-databases.sh).
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    ''' <summary>A connection to the SQLite file named by the Data Source of a Jet connection string.</summary>
    Public Class OleDbConnection
        Implements IDisposable

        Friend objConnection As New SqliteConnection
        Private strConnectionString As String = ""

        ''' <summary>
        ''' The Jet connection string. Only Data Source is read; the user and password parts are
        ''' ignored. A missing file fails to open, as with Jet; none is created.
        ''' </summary>
        Public Property ConnectionString As String
            Get
                Return strConnectionString
            End Get
            Set(ByVal value As String)
                strConnectionString = value
                For Each strPart As String In value.Split(";"c)
                    If strPart.Trim.StartsWith("Data Source=", StringComparison.OrdinalIgnoreCase) Then
                        objConnection.ConnectionString = "Data Source=" & strPart.Substring(strPart.IndexOf("="c) + 1) & ";FailIfMissing=True"
                        Exit For
                    End If
                Next
            End Set
        End Property

        Public Sub Open()
            Try
                objConnection.Open()
            Catch ex As SqliteException
                Throw New OleDbException(ex)
            End Try
        End Sub

        Public Function GetSchema(ByVal collectionName As String, ByVal restrictionValues As String()) As DataTable
            Try
                Return objConnection.GetSchema(collectionName, restrictionValues)
            Catch ex As SqliteException
                Throw New OleDbException(ex)
            End Try
        End Function

        ''' <summary>
        ''' Tables gives the user tables (TABLE_NAME), which is what the "TABLE" restriction the
        ''' program passes asks for. Columns gives the columns of the table named by the third
        ''' restriction, sorted by name as Jet does, with their Jet types read from the declared
        ''' SQLite types (TEXT(n), MEMO, INT, DOUBLE, YESNO...).
        ''' </summary>
        Public Function GetOleDbSchemaTable(ByVal schema As Guid, ByVal restrictions As Object()) As DataTable
            Try
                If schema = OleDbSchemaGuid.Tables Then
                    Return Query("SELECT name AS TABLE_NAME, 'TABLE' AS TABLE_TYPE FROM sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite!_%' ESCAPE '!' ORDER BY name", Nothing)
                End If
                Dim dtInfo As DataTable = Query("SELECT name, type, [notnull], pk FROM pragma_table_info(@table) ORDER BY name", restrictions(2))
                Dim dtColumns As New DataTable
                dtColumns.Columns.Add("TABLE_NAME", GetType(String))
                dtColumns.Columns.Add("COLUMN_NAME", GetType(String))
                dtColumns.Columns.Add("DESCRIPTION", GetType(String))
                dtColumns.Columns.Add("DATA_TYPE", GetType(Integer))
                dtColumns.Columns.Add("IS_NULLABLE", GetType(Boolean))
                dtColumns.Columns.Add("CHARACTER_MAXIMUM_LENGTH", GetType(Long))
                For Each objRow As DataRow In dtInfo.Rows
                    ' "TEXT(100)" gives the type word TEXT and the size 100.
                    Dim objType As Match = Regex.Match(objRow("type").ToString.ToUpperInvariant, "^(\w*)\s*(?:\((\d+)\))?")
                    Dim typField As OleDbType = OleDbType.Variant
                    Dim objSize As Object = DBNull.Value
                    Select Case objType.Groups(1).Value
                        Case "TEXT"
                            typField = OleDbType.WChar
                            objSize = If(objType.Groups(2).Success, CLng(objType.Groups(2).Value), 255L)
                        Case "MEMO"
                            ' The program reads a WChar of size 0 as a memo.
                            typField = OleDbType.WChar
                            objSize = 0L
                        Case "INT", "INTEGER", "LONG"
                            typField = OleDbType.Integer
                        Case "DOUBLE"
                            typField = OleDbType.Double
                        Case "YESNO", "BIT"
                            typField = OleDbType.Boolean
                    End Select
                    ' A primary key column is not nullable in Jet, though SQLite would let it be.
                    dtColumns.Rows.Add(restrictions(2), objRow("name"), DBNull.Value, CInt(typField),
                                       CLng(objRow("notnull")) = 0 AndAlso CLng(objRow("pk")) = 0, objSize)
                Next
                Return dtColumns
            Catch ex As SqliteException
                Throw New OleDbException(ex)
            End Try
        End Function

        Private Function Query(ByVal strSQL As String, ByVal objTableName As Object) As DataTable
            Query = New DataTable
            Using objCommand As New SqliteCommand(strSQL, objConnection)
                objCommand.Parameters.AddWithValue("@table", objTableName)
                Using objAdapter As New SqliteDataAdapter(objCommand)
                    objAdapter.Fill(Query)
                End Using
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            objConnection.Dispose()
        End Sub
    End Class

    ''' <summary>An SQL command, turned from Jet's forms into SQLite's where the two differ.</summary>
    Public Class OleDbCommand
        Implements IDisposable

        Friend objCommand As SqliteCommand

        Public Sub New(ByVal strSQL As String, ByVal objConnection As OleDbConnection)
            objCommand = New SqliteCommand(ToSQLite(strSQL), objConnection.objConnection)
        End Sub

        Public Property CommandType As CommandType
            Get
                Return objCommand.CommandType
            End Get
            Set(ByVal value As CommandType)
                objCommand.CommandType = value
            End Set
        End Property

        Public Function ExecuteNonQuery() As Integer
            Try
                Return objCommand.ExecuteNonQuery()
            Catch ex As SqliteException
                Throw New OleDbException(ex)
            End Try
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            objCommand.Dispose()
        End Sub

        ''' <summary>
        ''' "SELECT TOP 1 * FROM X" becomes "SELECT * FROM X LIMIT 1", and Jet's string
        ''' concatenation "a & '|' & b" becomes "a || '|' || b" (an &amp; inside a quoted string stays).
        ''' </summary>
        Private Shared Function ToSQLite(ByVal strSQL As String) As String
            Dim objTop As Match = Regex.Match(strSQL, "^\s*SELECT\s+TOP\s+(\d+)\s+(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If objTop.Success Then strSQL = "SELECT " & objTop.Groups(2).Value & " LIMIT " & objTop.Groups(1).Value
            Dim sbSQL As New System.Text.StringBuilder
            Dim blnInString As Boolean = False
            For Each chrX As Char In strSQL
                ' A doubled quote inside a string turns this off and on again, so it stays inside.
                If chrX = "'"c Then blnInString = Not blnInString
                If chrX = "&"c AndAlso Not blnInString Then
                    sbSQL.Append("||")
                Else
                    sbSQL.Append(chrX)
                End If
            Next
            Return sbSQL.ToString
        End Function
    End Class

    ''' <summary>Fills a DataTable from a query and writes changed rows back.</summary>
    Public Class OleDbDataAdapter
        Friend objAdapter As New SqliteDataAdapter
        Private objSelectCommand As OleDbCommand

        Public Sub New()
        End Sub

        Public Sub New(ByVal objCommand As OleDbCommand)
            SelectCommand = objCommand
        End Sub

        Public Sub New(ByVal strSQL As String, ByVal objConnection As OleDbConnection)
            SelectCommand = New OleDbCommand(strSQL, objConnection)
        End Sub

        Public Property SelectCommand As OleDbCommand
            Get
                Return objSelectCommand
            End Get
            Set(ByVal value As OleDbCommand)
                objSelectCommand = value
                objAdapter.SelectCommand = value.objCommand
            End Set
        End Property

        ''' <summary>A closed connection is opened for the fill and closed again.</summary>
        Public Function Fill(ByVal dataTable As DataTable) As Integer
            Try
                Return objAdapter.Fill(dataTable)
            Catch ex As SqliteException
                Throw New OleDbException(ex)
            End Try
        End Function

        ''' <summary>Needs the commands of an OleDbCommandBuilder made on this adapter.</summary>
        Public Function Update(ByVal dataTable As DataTable) As Integer
            Try
                Return objAdapter.Update(dataTable)
            Catch ex As SqliteException
                Throw New OleDbException(ex)
            End Try
        End Function

        Public Sub Dispose()
            objAdapter.Dispose()
        End Sub
    End Class

    ''' <summary>Builds the UPDATE, INSERT and DELETE commands of an adapter from its SELECT, which must return the primary key.</summary>
    Public Class OleDbCommandBuilder
        Private objBuilder As SqliteCommandBuilder

        Public Sub New(ByVal objAdapter As OleDbDataAdapter)
            objBuilder = New SqliteCommandBuilder(objAdapter.objAdapter)
        End Sub

        Public Property QuotePrefix As String
            Get
                Return objBuilder.QuotePrefix
            End Get
            Set(ByVal value As String)
                objBuilder.QuotePrefix = value
            End Set
        End Property

        Public Property QuoteSuffix As String
            Get
                Return objBuilder.QuoteSuffix
            End Get
            Set(ByVal value As String)
                objBuilder.QuoteSuffix = value
            End Set
        End Property
    End Class

    ''' <summary>An error of the database, as Jet reports it; ErrorCode holds SQLite's result code.</summary>
    Public Class OleDbException
        Inherits System.Runtime.InteropServices.ExternalException

        Friend Sub New(ByVal ex As SqliteException)
            MyBase.New(ex.Message, ex)
            HResult = CInt(ex.ErrorCode)
        End Sub
    End Class

    Public NotInheritable Class OleDbSchemaGuid
        Public Shared ReadOnly Tables As New Guid("c8b52229-5cf3-11ce-ade5-00aa0044773d")
        Public Shared ReadOnly Columns As New Guid("c8b52214-5cf3-11ce-ade5-00aa0044773d")
    End Class

End Namespace
