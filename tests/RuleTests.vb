Imports Article_5_Browser.SQL
Imports Article_5_Browser.Database
Imports typ = Article_5_Browser.SQL.Search.typExpression
Imports typOp = Article_5_Browser.SQL.Search.SQLCriteria.typCompOperator

''' <summary>
''' The rules the main window rests on, tested outside it: search SQL (run on WRC23), frequencies, settings, search-tree file, message dialog.
''' </summary>
<TestFixture>
Public Class RuleTests

    ''' <summary>
    ''' Loaded once for the whole fixture; ToSQL uses it to find the tables and joins that link the
    ''' fields of a search.
    ''' </summary>
    Private objSchema As Schema
    ''' <summary>
    ''' Every query in Run goes to the WRC23 database file.
    ''' </summary>
    Private db23 As New AccessDatabase(PATH_DATABASE_23.FullName)

    <OneTimeSetUp>
    Public Sub LoadSchema()
        ' The schema path is read only after Startup has returned True.
        Assert.IsTrue(Initialisation.Initialisation.Startup())
        objSchema = DirectCast(LoadFromSerialization(PATH_SCHEMA.FullName), Schema)
    End Sub

    Private Shared Function Expr(ByVal strValue As String, ByVal typExpr As typ) As Search.SQLExpression
        ' The same string serves as both the expression's name and its value.
        Return New Search.SQLExpression(strValue, strValue, typExpr)
    End Function

    Private Shared Function Crit(ByVal strValue As String, ByVal typExpr As typ, ByVal typOperator As typOp, ByVal objValue As Object) As Search.SQLCriteria
        ' The value is typed like the field, and that type decides how ToSQL writes it as a
        ' literal.
        Return New Search.SQLCriteria(Expr(strValue, typExpr), typOperator, New Search.SQLValue(objValue, typExpr))
    End Function

    ' The first column of the rows the search gives on WRC23, as sorted text.
    Private Function Run(ByVal objSearch As Search) As String()
        ' The values are sorted as text, so ids sort by character: "153" before "252", and "11"
        ' before "14".
        Return db23.PerformQuery(objSearch.ToSQL(objSchema)).Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString).OrderBy(Function(s) s).ToArray
    End Function

    <Test>
    Public Sub ToSQLJoinsTheTablesBetweenOutputAndCriteria()
        Dim objSearch As New Search With {.Criteria = Crit("[notes].[notename]", typ.typString, typOp.equals, "5.282")}
        objSearch.Output.Add(Expr("[alloctypes].[alloctype]", typ.typString))
        ' The tables in FROM are listed alphabetically; the join conditions that link the output
        ' table through freqalloc and freqallocnotes to notes come first, and the search's own
        ' criteria come last in brackets.
        Assert.AreEqual("SELECT DISTINCT [alloctypes].[alloctype] FROM [alloctypes], [freqalloc], [freqallocnotes], [notes] WHERE " &
                        "[freqalloc].[alloctypeid] = [alloctypes].[alloctypeid] AND [freqalloc].[freqallocid] = [freqallocnotes].[freqallocid] AND " &
                        "[freqallocnotes].[noteid] = [notes].[noteid] AND ([notes].[notename] = '5.282')", objSearch.ToSQL(objSchema))
        Assert.AreEqual({"Amateur", "Earth exploration-satellite (active)", "Radiolocation"}, Run(objSearch))
    End Sub

    <Test>
    Public Sub ToSQLBracketsAnOrGroup()
        Dim objOr As New Search.SQLLogical({Crit("[freq].[freq_min]", typ.typNumeric, typOp.equals, 430),
                                            Crit("[alloctypes].[alloctype]", typ.typString, typOp.equals, "Amateur-satellite")}) With {.Type = Search.SQLLogical.typLogical.typOR}
        Dim objSearch As New Search With {.Criteria = objOr}
        objSearch.Output.Add(Expr("[freq].[freqid]", typ.typInteger))
        ' The OR group gets its own brackets after the joins, so the AND joins cannot split it,
        ' and each comparison is bracketed inside it.
        StringAssert.EndsWith(" AND (([freq].[freq_min] = 430) OR ([alloctypes].[alloctype] = 'Amateur-satellite'))", objSearch.ToSQL(objSchema))
        Assert.AreEqual({"11", "14", "21", "24", "31", "34"}, Run(objSearch))
    End Sub

    <Test, SetCulture("de-DE")>
    Public Sub ToSQLWritesValuesAsAccessLiterals()
        Dim objSearch As New Search With {.Criteria = New Search.SQLLogical({
            Crit("[freqalloc].[isprimary]", typ.typBoolean, typOp.equals, False),
            Crit("[freq].[freq_min]", typ.typNumeric, typOp.greaterthanorequals, 431.5),
            Crit("[alloctypes].[alloctype]", typ.typString, typOp.notequals, "Space research's"),
            Crit("[freq].[freqregion]", typ.typInteger, typOp.notequals, Nothing)})}
        objSearch.Output.Add(Expr("[freqalloc].[freqallocid]", typ.typInteger))
        ' Literals are written the same way regardless of culture: a boolean as False, a decimal
        ' with a point even under de-DE, a quote inside a string doubled, and a Nothing value with
        ' <> as Is Not Null.
        StringAssert.EndsWith(" AND (([freqalloc].[isprimary] = False) AND ([freq].[freq_min] >= 431.5) AND " &
                              "([alloctypes].[alloctype] <> 'Space research''s') AND ([freq].[freqregion] Is Not Null))", objSearch.ToSQL(objSchema))
        Assert.AreEqual({"153", "252", "253", "352", "353"}, Run(objSearch))
        ' A Nothing value with equals becomes Is Null, with no brackets when the criterion stands
        ' alone.
        Assert.AreEqual("[notes].[notetext] Is Null", Crit("[notes].[notetext]", typ.typString, typOp.equals, Nothing).ToSQL(objSchema))
    End Sub

    <Test>
    Public Sub FrequencyRangeOutputGivesMinAndMax()
        Dim objSearch As New Search With {.Criteria = Crit("[freq].[freqid]", typ.typInteger, typOp.equals, 14)}
        objSearch.Output.Add(Expr("[freq].[freq_max]", typ.typCUSTOMFREQRANGE))
        ' A frequency-range output selects min and max joined by '|', whatever field the
        ' expression names.
        StringAssert.StartsWith("SELECT DISTINCT [freq].[freq_min] & '|' & [freq].[freq_max] FROM [freq] WHERE ", objSearch.ToSQL(objSchema))
        ' How the database turns a number into text decides whether the trailing ".0" appears, so
        ' both forms are accepted.
        Assert.That(Run(objSearch), [Is].EqualTo({"430.0|432.0"}).Or.EqualTo({"430|432"}))
    End Sub

    <Test, SetCulture("de-DE")>
    Public Sub RangeCriteriaKeepsOverlappingAllocations()
        Dim objSearch As New Search
        objSearch.Output.Add(Expr("[freq].[freqid]", typ.typInteger))
        ' 28-29.7 and 30.005-30.01 only touch the range and are left out.
        objSearch.Criteria = New Search.SQLCriteria(Expr("[freq].[freq_min]", typ.typCUSTOMFREQRANGE), typOp.equals, New Search.SQLRange(29.7, 30.005, typ.typNumeric))
        ' Overlap uses strict comparisons, max above the lower bound and min below the upper
        ' bound, so a range that only touches a bound is excluded.
        StringAssert.EndsWith("(([freq].[freq_max] > 29.7 AND [freq].[freq_min] < 30.005))", objSearch.ToSQL(objSchema))
        Assert.AreEqual({"12", "22", "32"}, Run(objSearch))
        Dim objVHF As FrequencyBands.Band = Options.FreqBands.Bands.Find(Function(b) b.Name = "VHF")
        ' A band criterion takes the Band object as its value and matches ranges that overlap the
        ' band in every region.
        objSearch.Criteria = New Search.SQLCriteria(Expr("[freq].[freq_min]", typ.typCUSTOMFREQBAND), typOp.equals, New Search.SQLValue(objVHF, typ.typCUSTOMFREQBAND))
        Assert.AreEqual({"12", "13", "22", "23", "32", "33"}, Run(objSearch))
    End Sub

    <Test>
    Public Sub LongTextAndPromptAreFound()
        Dim objSearch As New Search
        objSearch.Output.Add(Expr("[notes].[notename]", typ.typString))
        Assert.IsFalse(objSearch.ContainsLongText(objSchema))
        Assert.IsFalse(objSearch.ContainsPrompt)
        objSearch.Criteria = New Search.SQLLogical({Crit("[freq].[freqregion]", typ.typInteger, typOp.equals, 1),
                                                    New Search.SQLCriteria(Expr("[notes].[notetext]", typ.typString), typOp.equals, Nothing)})
        ' notetext in the criteria counts as long text, and a criterion whose value is Nothing
        ' instead of an SQLValue counts as a prompt.
        Assert.IsTrue(objSearch.ContainsLongText(objSchema))
        Assert.IsTrue(objSearch.ContainsPrompt)
        objSearch.Criteria = Nothing
        objSearch.Output.Add(Expr("[notes].[notetext]", typ.typString))
        ' With the criteria removed, notetext in the output alone is enough to count as long text.
        Assert.IsTrue(objSearch.ContainsLongText(objSchema))
    End Sub

    Private Shared Function MHz(ByVal dblMin As Double, ByVal dblMax As Double) As Frequency
        Return New Frequency(dblMin, dblMax, Frequency.enumType.MHz)
    End Function

    <Test>
    Public Sub FrequenciesMergeTouchingOverlappingAndWithinTheGap()
        Dim lst As New List(Of Frequency) From {MHz(439, 440), MHz(432, 434), MHz(430, 432), MHz(436.5, 437), MHz(433, 436)}
        Dim fnRanges = Function(f As Frequencies) f.Data.Select(Function(r) r.MinimumMHz & "-" & r.MaximumMHz).ToArray
        ' Without merging, the ranges are only sorted by their lower bound.
        Assert.AreEqual({"430-432", "432-434", "433-436", "436.5-437", "439-440"}, fnRanges(New Frequencies(lst, False)))
        ' 430-432 touches 432-434, which overlaps 433-436, so the three join; the half-MHz gap to
        ' 436.5 keeps that range separate.
        Assert.AreEqual({"430-436", "436.5-437", "439-440"}, fnRanges(New Frequencies(lst, True)))
        ' With a gap allowance of 1, the 0.5 gap before 436.5 is bridged, giving 430-437, while
        ' the 2 MHz gap to 439 is not.
        Assert.AreEqual({"430-437", "439-440"}, fnRanges(New Frequencies(lst, True, 1)))
        ' The input objects are left unchanged by merging.
        Assert.AreEqual(432, lst(2).MaximumMHz)
    End Sub

    <Test>
    Public Sub RetrieveBandsCountsOverlapNotTouching()
        Dim fnBands = Function(dblMin As Double, dblMax As Double) Options.FreqBands.RetrieveBands(MHz(dblMin, dblMax)).Select(Function(b) b.Name).ToArray
        ' 28-30 only touches the next band at 30, so only HF is returned.
        Assert.AreEqual({"HF"}, fnBands(28, 30))
        Assert.AreEqual({"HF", "VHF"}, fnBands(29.7, 30.005))
        Assert.AreEqual({"UHF"}, fnBands(430, 440))
    End Sub

    <Test>
    Public Sub SettingsKeepValuesAndFallBackToTheDefault()
        Dim objSettings As New Settings
        objSettings.SaveSetting("count", 5)
        objSettings.SaveSetting("count", 6)
        objSettings.SaveSetting("point", New Point(1, 2))
        Assert.AreEqual(6, objSettings.LoadSetting("count", 0))
        Assert.AreEqual(7, objSettings.LoadSetting("missing", 7))
        ' A stored Point asked for with an Integer default gives back the default, not the Point.
        Assert.AreEqual(9, objSettings.LoadSetting("point", 9))
        ' Saving a value that cannot be serialized throws with this message.
        Assert.AreEqual("Specified object is not serializable", Assert.Catch(Sub() objSettings.SaveSetting("control", New Control)).Message)
        Dim strFile As String = Path.GetTempFileName
        objSettings.Save(strFile)
        Dim objLoaded As New Settings
        objLoaded.Load(strFile)
        File.Delete(strFile)
        Assert.AreEqual(6, objLoaded.LoadSetting("count", 0))
        Assert.AreEqual(New Point(1, 2), objLoaded.LoadSetting("point", Point.Empty))
    End Sub

    Private Shared Function SplitForm() As Form
        ' Manual start position keeps the bounds set later from being moved by Show; the form and
        ' splitter names must match between saving and loading.
        Dim frm As New Form With {.Name = "frmTest", .StartPosition = FormStartPosition.Manual}
        frm.Controls.Add(New SplitContainer With {.Name = "split", .Dock = DockStyle.Fill})
        Return frm
    End Function

    <Test>
    Public Sub FormSettingsRestoreSizePositionAndSplitter()
        Dim objSettings As New Settings
        Using frm As Form = SplitForm()
            frm.Show()
            frm.Bounds = New Rectangle(40, 30, 400, 300)
            DirectCast(frm.Controls(0), SplitContainer).SplitterDistance = 123
            ' Saved while the form is shown; a second form with the same layout reads the values
            ' back.
            objSettings.SaveFormSettings(frm, "frmTest")
        End Using
        Using frm As Form = SplitForm()
            frm.Show()
            objSettings.LoadFormSettings(frm, "frmTest")
            Assert.AreEqual(New Rectangle(40, 30, 400, 300), frm.Bounds)
            Assert.AreEqual(123, DirectCast(frm.Controls(0), SplitContainer).SplitterDistance)
        End Using
    End Sub

    <Test>
    Public Sub ShippedSearchTreeGivesFoldersAndTypedSearches()
        Dim objTree As TreeData
        Using frm As New frmMain
            ' SearchTreeDataFromFile is an instance method, so a frmMain is created only to call
            ' it, never shown, and then disposed.
            objTree = frm.SearchTreeDataFromFile(PATH_SEARCHTREE_DEFINITION.FullName)
        End Using
        Assert.AreEqual({"Allocations", "Frequencies", "Footnotes"}, objTree.Children.Select(Function(c) c.ToString).ToArray)
        ' The Ranges folder sits third under Frequencies, after the two searches.
        Dim objRanges As TreeItem = objTree.Children(1).Children(2)
        Assert.IsInstanceOf(Of FolderItem)(objRanges)
        Assert.AreEqual("Ranges", objRanges.ToString)
        ' Top-level children followed by the Ranges children, filtered to SearchItems, give the
        ' searches in file order.
        Dim lstSearches As List(Of SearchItem) = objTree.Children.SelectMany(Function(c) c.Children).Concat(objRanges.Children).OfType(Of SearchItem).ToList
        Assert.AreEqual({"Service", "Primary", "Region", "Frequency Start (MHz)", "Frequency Stop (MHz)", "Footnote",
                         "Frequency Range (MHz)", "Merged Frequency Range (MHz)", "Frequency Band"}, lstSearches.Select(Function(s) s.Name).ToArray)
        Assert.AreEqual({typ.typString, typ.typBoolean, typ.typInteger, typ.typNumeric, typ.typNumeric, typ.typString,
                         typ.typCUSTOMFREQRANGE, typ.typCUSTOMFREQRANGEMERGE, typ.typCUSTOMFREQBAND}, lstSearches.Select(Function(s) s.Data.Output(0).Type).ToArray)
        ' The frequency-range search names freq_min even though its output type yields both
        ' bounds.
        Assert.AreEqual("[freq].[freq_min]", lstSearches(6).Data.Output(0).Value)
        Assert.IsTrue(lstSearches.All(Function(s) s.Favourite))
    End Sub

    <Test>
    Public Sub BadTypeCodeShowsTheErrorAndKeepsEarlierItems()
        Dim strFile As String = Path.GetTempFileName
        ' A line starting with ';' is skipped. The third SEARCH line has a type code that is
        ' rejected, and the line after it is not loaded either. A trailing 1 marks a search as a
        ' favourite.
        File.WriteAllText(strFile, String.Join(vbCrLf, {"; test", "FOLDER,1,Mine", "SEARCH,1,notes,notename,130,Plain", "SEARCH,1,notes,notename,130,Fav,1",
                                                        "SEARCH,1,freq,freqid,128,Bad", "SEARCH,1,freq,freqid,3,After"}))
        Dim strMessage As String = Nothing
        WhenShown(Of frmMessage)(Sub(m)
                                     strMessage = m.Message
                                     m.btn1.PerformClick()
                                 End Sub)
        Dim objTree As TreeData
        Using frm As New frmMain
            objTree = frm.SearchTreeDataFromFile(strFile)
        End Using
        File.Delete(strFile)
        Assert.AreEqual("The following error occurred importing search tree data from file: Data type is not supported", strMessage)
        ' The folder and the items read before the error are kept in the tree.
        Assert.AreEqual(1, objTree.Children.Count)
        Dim lstItems As List(Of SearchItem) = objTree.Children(0).Children.Cast(Of SearchItem).ToList
        Assert.AreEqual({"Plain", "Fav"}, lstItems.Select(Function(s) s.Name).ToArray)
        Assert.AreEqual({False, True}, lstItems.Select(Function(s) s.Favourite).ToArray)
    End Sub

    <Test>
    Public Sub UnreadableSettingsEndTheStartAndKeepTheFile()
        ' The real settings file is backed up first and restored in Finally, so later starts are
        ' not affected.
        Dim bytOld As Byte() = If(File.Exists(CONFIG_APPSETTINGS.FullName), File.ReadAllBytes(CONFIG_APPSETTINGS.FullName), Nothing)
        File.WriteAllText(CONFIG_APPSETTINGS.FullName, "garbage")
        Dim strMessage As String = Nothing
        WhenShown(Of frmMessage)(Sub(m)
                                     strMessage = m.Title & ": " & m.Message
                                     m.btn1.PerformClick()
                                 End Sub)
        Try
            Dim frm As New frmMain
            frm.Show()
            ' The window has to close itself after the error dialog is answered.
            Pump(Function() frm.IsDisposed)
            StringAssert.StartsWith("Error Occurred: The program could not prepare its files and will close: ", strMessage)
            ' The unreadable file is left as it was, not overwritten.
            Assert.AreEqual("garbage", File.ReadAllText(CONFIG_APPSETTINGS.FullName))
        Finally
            If bytOld Is Nothing Then CONFIG_APPSETTINGS.Delete() Else File.WriteAllBytes(CONFIG_APPSETTINGS.FullName, bytOld)
        End Try
    End Sub

    <Test>
    Public Sub SettingsLoadOnlyTheTypesTheProgramWrites()
        Dim strFile As String = Path.GetTempFileName
        Dim objSettings As New Settings
        objSettings.SaveSetting("other", New Version(1, 0))
        objSettings.Save(strFile)
        Dim objLoaded As New Settings
        ' Version can be serialized, but Load rejects it as a type the program does not write.
        Assert.Throws(Of Runtime.Serialization.SerializationException)(Sub() objLoaded.Load(strFile))
        ' The failed load leaves Data empty instead of partly filled.
        Assert.AreEqual(0, objLoaded.Data.Count)
        File.Delete(strFile)
    End Sub

    <Test>
    Public Sub AReusedMessageStartsWithNoAnswerAndShowsTheWarningIcon()
        Using frm As New frmMessage
            WhenShown(Of frmMessage)(Sub(m) m.btn1.PerformClick())
            Assert.AreEqual(frmMessage.enumButton.Button1, frm.ShowDialog(Nothing, "First", frmMessage.enumMessage.typNone, "Answered", "OK"))
            WhenShown(Of frmMessage)(Sub(m) m.Close())
            ' Reusing the instance does not carry over the earlier Button1 answer: closing without
            ' a button gives None, and the warning type sets Image.
            Assert.AreEqual(frmMessage.enumButton.None, frm.ShowDialog(Nothing, "Second", frmMessage.enumMessage.typWarning, "Closed", "OK"))
            Assert.IsNotNull(frm.Image)
        End Using
    End Sub

End Class
