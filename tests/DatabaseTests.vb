Imports System.Data.OleDb
Imports Article_5_Browser.Database
Imports Field = Article_5_Browser.Database.AccessDatabase.Field

''' <summary>
''' The database calls on the stand-in files. Tests that write use a temp copy of WRC23.
''' </summary>
<TestFixture>
Public Class DatabaseTests

    ''' <summary>
    ''' db23 opens the shared WRC23 file and is only read; every test that writes goes through
    ''' dbCopy, so the shared file keeps its data for the other tests.
    ''' </summary>
    Private db23 As New AccessDatabase(PATH_DATABASE_23.FullName)
    Private strTemp As String
    Private dbCopy As AccessDatabase

    <SetUp>
    Public Sub CopyDatabase()
        ' Each test gets its own folder named by a new GUID in the "N" form, so copies from
        ' different tests never meet, and a path inside it that was never written is sure not to
        ' exist.
        strTemp = Path.Combine(Path.GetTempPath, "a5b-db-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(strTemp)
        File.Copy(PATH_DATABASE_23.FullName, Path.Combine(strTemp, "WRC23.mdb"))
        ' SetUp runs before every test, so each test starts from a fresh copy and sees no write
        ' made by another.
        dbCopy = New AccessDatabase(Path.Combine(strTemp, "WRC23.mdb"))
    End Sub

    <TearDown>
    Public Sub DeleteCopy()
        ' The recursive delete removes the copy together with anything a test created beside it.
        Directory.Delete(strTemp, True)
    End Sub

    ''' <summary>
    ''' Returns the values of the first column in row order, so a query result can be compared with
    ''' an array literal; rows holding 12 and 23 give {12, 23}.
    ''' </summary>
    Private Function Column(ByVal dt As DataTable) As Object()
        Return dt.Rows.Cast(Of DataRow).Select(Function(r) r(0)).ToArray
    End Function

    <Test>
    Public Sub TestOpensOnlyAnExistingFile()
        Assert.IsTrue(db23.Test())
        ' The path lies inside the new temp folder, so it cannot exist; the failed open must fill
        ' strError, and the final check shows that opening created no file.
        Dim strMissing As String = Path.Combine(strTemp, "missing.mdb")
        Dim strError As String = ""
        Assert.IsFalse(New AccessDatabase(strMissing).Test(strError))
        Assert.AreNotEqual("", strError)
        Assert.IsFalse(File.Exists(strMissing))
    End Sub

    <Test>
    Public Sub PerformQueryOnOneDatabase()
        ' With alloctypeid descending, row 0 is the type with the highest id among the 8 rows.
        Dim dt As DataTable = db23.PerformQuery("SELECT alloctype FROM alloctypes ORDER BY alloctypeid DESC")
        Assert.AreEqual(8, dt.Rows.Count)
        Assert.AreEqual("Earth exploration-satellite (active)", dt.Rows(0)(0))
        ' An empty query is rejected with a plain Exception and that exact message, while a bad
        ' table surfaces as OleDbException; Assert.Catch accepts derived types, so the type name
        ' is compared separately.
        Dim ex As Exception = Assert.Throws(Of Exception)(Sub() db23.PerformQuery(""))
        Assert.AreEqual("No SQL query specified", ex.Message)
        Assert.AreEqual("OleDbException", Assert.Catch(Sub() db23.PerformQuery("SELECT nothing FROM nowhere")).GetType.Name)
    End Sub

    <Test>
    Public Sub SharedPerformQuerySkipsMissingAndMergesSortedDistinct()
        ' A path that was never created, used to check that an unreadable database is skipped.
        Dim dbMissing As New AccessDatabase(Path.Combine(strTemp, "missing.mdb"))
        Dim db12 As New AccessDatabase(PATH_DATABASE_12.FullName)
        ' One database keeps the query's order and its duplicate rows.
        Dim dtOne As DataTable = AccessDatabase.PerformQuery("SELECT freqregion FROM freq ORDER BY freqregion DESC", db23)
        ' With one database the rows come back as the query gave them, 16 of them in descending
        ' order with duplicates kept, so row 0 holds region 3.
        Assert.AreEqual(16, dtOne.Rows.Count)
        Assert.AreEqual(3, dtOne.Rows(0)(0))
        ' Two files: rows of both, sorted and distinct.
        Assert.AreEqual({12, 23}, Column(AccessDatabase.PerformQuery("SELECT version_no FROM srs_ooak", db23, db12)))
        ' With two databases the DESC in the query is lost: the merged rows are sorted ascending
        ' and made distinct, giving 1, 2, 3.
        Assert.AreEqual({1, 2, 3}, Column(AccessDatabase.PerformQuery("SELECT freqregion FROM freq ORDER BY freqregion DESC", db23, db12)))
        ' The missing database is skipped instead of failing the call, so only the 23 of the open
        ' file is returned.
        Assert.AreEqual({23}, Column(AccessDatabase.PerformQuery("SELECT version_no FROM srs_ooak", dbMissing, db23)))
        ' When no database opens, the result is a DataTable with no columns, not Nothing.
        Assert.AreEqual(0, AccessDatabase.PerformQuery("SELECT version_no FROM srs_ooak", dbMissing).Columns.Count)
    End Sub

    <Test>
    Public Sub PerformNonQueryChangesTheFile()
        dbCopy.PerformNonQuery("UPDATE alloctypes SET alloctype = 'Fixed service' WHERE alloctypeid = 3")
        Assert.AreEqual({"Fixed service"}, Column(dbCopy.PerformQuery("SELECT alloctype FROM alloctypes WHERE alloctypeid = 3")))
        Assert.AreEqual("No SQL query specified", Assert.Throws(Of Exception)(Sub() dbCopy.PerformNonQuery("")).Message)
        Assert.AreEqual("OleDbException", Assert.Catch(Sub() dbCopy.PerformNonQuery("UPDATE nowhere SET a = 1")).GetType.Name)
        ' Reading the shared file after writing to the copy shows the two are separate: id 3 still
        ' reads "Fixed".
        Assert.AreEqual({"Fixed"}, Column(db23.PerformQuery("SELECT alloctype FROM alloctypes WHERE alloctypeid = 3")))
    End Sub

    <Test>
    Public Sub UpdateDataWritesChangedAndAddedRowsBack()
        ' The same SELECT is used to read the rows and to write them back, and it returns every
        ' column, key included.
        Const SQL As String = "SELECT * FROM alloctypes ORDER BY alloctypeid"
        Dim dt As DataTable = dbCopy.PerformQuery(SQL)
        dt.Rows(2)("alloctype") = "Fixed service"
        ' Id 9 is above every existing id, so with the ORDER BY the new row comes back last, at
        ' index 8 of the 9 rows.
        dt.Rows.Add(9, "Radio astronomy")
        dbCopy.UpdateData(SQL, dt)
        Dim dtAfter As DataTable = dbCopy.PerformQuery(SQL)
        Assert.AreEqual(9, dtAfter.Rows.Count)
        Assert.AreEqual("Fixed service", dtAfter.Rows(2)("alloctype"))
        Assert.AreEqual("Radio astronomy", dtAfter.Rows(8)("alloctype"))
    End Sub

    <Test>
    Public Sub CreateTableSQLGivesEveryTypeAndRejectsOthers()
        Dim objTable As New AccessDatabase.Table("all")
        ' Size -1 on an Integer gives AUTOINCREMENT, a WChar with size 10 and False gives TEXT(10)
        ' NOT NULL, and a WChar with no size gives MEMO.
        objTable.Fields.AddRange({New Field("id", OleDbType.Integer, -1), New Field("code", "", OleDbType.WChar, False, 10),
            New Field("memo", OleDbType.WChar), New Field("yes", OleDbType.Boolean), New Field("cur", OleDbType.Currency),
            New Field("dt", OleDbType.Date), New Field("byt", OleDbType.UnsignedTinyInt), New Field("sml", OleDbType.SmallInt),
            New Field("int", OleDbType.Integer, 4), New Field("sng", OleDbType.Single), New Field("dbl", OleDbType.Double),
            New Field("dec", OleDbType.Numeric)})
        ' Table and field names are bracketed, which lets a keyword such as all serve as a name.
        Assert.AreEqual("CREATE TABLE [all] ([id] AUTOINCREMENT,[code] TEXT(10) NOT NULL,[memo] MEMO,[yes] YESNO,[cur] CURRENCY,[dt] DATETIME," &
                        "[byt] BYTE,[sml] SMALLINT,[int] INTEGER,[sng] SINGLE,[dbl] DOUBLE,[dec] DECIMAL)", objTable.ToCreateTableSQL)
        Assert.AreEqual("DROP TABLE [all]", objTable.ToRemoveTableSQL)
        objTable.Fields.Add(New Field("bin", OleDbType.Binary))
        ' Binary has no SQL type, so building the statement throws once such a field is present.
        Assert.AreEqual("Data type is not supported", Assert.Throws(Of Exception)(Sub() objTable.ToCreateTableSQL()).Message)
    End Sub

    <Test>
    Public Sub CreatedTableIsSeenAndDropped()
        Dim objTable As New AccessDatabase.Table("extra")
        objTable.Fields.AddRange({New Field("code", "", OleDbType.WChar, False, 10), New Field("flag", OleDbType.Boolean),
                                  New Field("memo", OleDbType.WChar), New Field("num", OleDbType.Double)})
        Assert.IsFalse(dbCopy.DoesTableExist("extra"))
        dbCopy.PerformNonQuery(objTable.ToCreateTableSQL)
        Assert.IsTrue(dbCopy.DoesTableExist("extra"))
        ' "Memo" finds the field memo, so the name check ignores case.
        Assert.IsTrue(dbCopy.DoesFieldExist("extra", "Memo"))
        Assert.IsFalse(dbCopy.DoesFieldExist("extra", "other"))
        ' Read back, the table gives the same SQL: the memo is a WChar of size 0, code stays NOT NULL.
        Assert.AreEqual(objTable.ToCreateTableSQL, dbCopy.RetrieveTableFieldsFromDB().Find(Function(t) t.Name = "extra").ToCreateTableSQL)
        dbCopy.PerformNonQuery(objTable.ToRemoveTableSQL)
        Assert.IsFalse(dbCopy.DoesTableExist("extra"))
        ' Once the table is dropped, asking about one of its fields throws instead of returning
        ' False.
        Assert.Catch(Sub() dbCopy.DoesFieldExist("extra", "memo"))
    End Sub

    <Test>
    Public Sub SNSTypeReadsTheVersionRow()
        Dim strError As String = ""
        ' The version number and sub-number are joined as "SNS23_0"; with the sub column dropped
        ' only "SNS23" is left.
        Assert.AreEqual("SNS23_0", db23.SNSType(strError))
        dbCopy.PerformNonQuery("ALTER TABLE srs_ooak DROP COLUMN version_no_sub")
        Assert.AreEqual("SNS23", dbCopy.SNSType(strError))
        dbCopy.PerformNonQuery("DELETE FROM srs_ooak")
        Assert.AreEqual("", dbCopy.SNSType(strError))
        dbCopy.PerformNonQuery("DROP TABLE srs_ooak")
        Assert.AreEqual("", dbCopy.SNSType(strError))
        ' A missing row or table gives "" without an error; only a file that cannot be opened sets
        ' strError.
        Assert.AreEqual("", strError)
        Assert.AreEqual("", New AccessDatabase(Path.Combine(strTemp, "missing.mdb")).SNSType(strError))
        Assert.AreNotEqual("", strError)
    End Sub

    <Test>
    Public Sub LookupTableFindsRows()
        Dim lkpTypes As New AccessDatabase.LookupTable("alloctypes", db23)
        ' With no key, Lookup returns the first row as a dictionary of column name to value.
        Assert.AreEqual(New Dictionary(Of String, Object) From {{"alloctypeid", 1}, {"alloctype", "Amateur"}}, lkpTypes.Lookup())
        Assert.AreEqual("Fixed", lkpTypes.LookupFromKey(Of Integer)("alloctypeid", 3)("alloctype"))
        ' A key that matches no row gives an empty dictionary, not Nothing.
        Assert.AreEqual(0, lkpTypes.LookupFromKey(Of Integer)("alloctypeid", 99).Count)
        Dim lkpAllocs As New AccessDatabase.LookupTable("freqalloc", db23)
        ' Lookup(Of T) returns every matching row in table order, while LookupFromKey returns only
        ' the first, here 142.
        Assert.AreEqual({142, 152, 162, 241, 251, 341, 351}, lkpAllocs.Lookup(Of Integer)("alloctypeid", 7).Select(Function(d) d("freqallocid")).ToArray)
        Assert.AreEqual(142, lkpAllocs.LookupFromKey(Of Integer)("alloctypeid", 7)("freqallocid"))
    End Sub

    <Test>
    Public Sub LookupOfAnEmptyTableIsNothingAndNullIsNothing()
        dbCopy.PerformNonQuery("CREATE TABLE pairs (a INT, b TEXT(5))")
        ' On an empty table Lookup returns Nothing.
        Assert.IsNull(New AccessDatabase.LookupTable("pairs", dbCopy).Lookup())
        dbCopy.PerformNonQuery("INSERT INTO pairs VALUES (1, NULL)")
        Dim dict As Dictionary(Of String, Object) = New AccessDatabase.LookupTable("pairs", dbCopy).Lookup()
        Assert.IsTrue(dict.ContainsKey("b"))
        ' A DBNull cell keeps its key in the dictionary, with Nothing as its value.
        Assert.IsNull(dict("b"))
        Assert.IsNull(New AccessDatabase.LookupTable("pairs", dbCopy).LookupFromKey(Of Integer)("a", 1)("b"))
        ' A null in the looked-up column matches nothing.
        dbCopy.PerformNonQuery("INSERT INTO pairs VALUES (NULL, 'x')")
        Dim lkpPairs As New AccessDatabase.LookupTable("pairs", dbCopy)
        ' Only the row with a = 1 matches; the row whose a is NULL is skipped.
        Assert.AreEqual(1, lkpPairs.Lookup(Of Integer)("a", 1).Count)
        Assert.AreEqual("x", lkpPairs.LookupFromKey(Of String)("b", "x")("b"))
    End Sub

    <Test>
    Public Sub SortDataTableSortsAllColumnsOrByExpressionAndDropsDuplicates()
        Dim dt As New DataTable
        dt.Columns.Add("a", GetType(Integer))
        dt.Columns.Add("b", GetType(String))
        dt.Rows.Add(2, "x")
        dt.Rows.Add(1, "y")
        dt.Rows.Add(2, "x")
        dt.Rows.Add(1, "a")
        Dim dtSorted As DataTable = AccessDatabase.SortDataTable(dt)
        ' With no expression the rows sort by every column in order, a then b, and the duplicate
        ' (2, "x") appears once.
        Assert.AreEqual({"1a", "1y", "2x"}, dtSorted.Rows.Cast(Of DataRow).Select(Function(r) r("a").ToString & r("b").ToString).ToArray)
        dtSorted = AccessDatabase.SortDataTable(dt, "b DESC")
        ' With "b DESC" the order follows b alone, y then x then a, and duplicates are still
        ' removed.
        Assert.AreEqual({"1y", "2x", "1a"}, dtSorted.Rows.Cast(Of DataRow).Select(Function(r) r("a").ToString & r("b").ToString).ToArray)
        Dim dtEmpty As DataTable = dt.Clone
        ' An empty table comes back as the same instance, and Nothing gives Nothing.
        Assert.AreSame(dtEmpty, AccessDatabase.SortDataTable(dtEmpty))
        Assert.IsNull(AccessDatabase.SortDataTable(Nothing))
    End Sub

    <Test>
    Public Sub InsertValueIntoRowConvertsByColumnType()
        Dim dt As New DataTable
        dt.Columns.Add("int", GetType(Integer))
        dt.Columns.Add("dbl", GetType(Double))
        dt.Columns.Add("str", GetType(String))
        dt.Columns.Add("yes", GetType(Boolean))
        dt.Columns.Add("id", GetType(Guid))
        Dim row As DataRow = dt.NewRow
        AccessDatabase.InsertValueIntoRow("42", row, "int")
        AccessDatabase.InsertValueIntoRow(7, row, "dbl")
        AccessDatabase.InsertValueIntoRow(5, row, "str")
        AccessDatabase.InsertValueIntoRow("True", row, "yes")
        ' Each value is converted to its column's type: "42" to 42, 7 to 7.0, 5 to "5" and "True"
        ' to True.
        Assert.AreEqual({42, 7.0, "5", True}, {row("int"), row("dbl"), row("str"), row("yes")})
        ' Blank and null values keep what the cell held; an unknown column is ignored.
        AccessDatabase.InsertValueIntoRow("", row, "int")
        AccessDatabase.InsertValueIntoRow(DBNull.Value, row, "int")
        AccessDatabase.InsertValueIntoRow(Nothing, row, "int")
        AccessDatabase.InsertValueIntoRow("1", row, "nosuch")
        Assert.AreEqual(42, row("int"))
        ' A string that cannot be converted to the column type throws.
        Assert.Catch(Sub() AccessDatabase.InsertValueIntoRow("abc", row, "int"))
        ' A Guid column has no conversion, and the message names the type.
        Assert.AreEqual("System.Guid not found.", Assert.Catch(Sub() AccessDatabase.InsertValueIntoRow("x", row, "id")).Message)
    End Sub

End Class
