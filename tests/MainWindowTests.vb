''' <summary>
''' What the main window does, each through a real frmMain on the stand-in databases.
''' </summary>
<TestFixture>
Public Class MainWindowTests

    ''' <summary>
    ''' Each test gets a new window from StartMain, which returns only once the About dialog shown
    ''' on start has been answered and closed, so the tree and toolbar are ready to use on the next
    ''' line.
    ''' </summary>
    Private frm As frmMain
    ''' <summary>
    ''' Found by position, not by text: StartShowsDataSourcesAndSavedSearches checks that the four
    ''' editions are listed oldest first, which puts WRC23 at index 3, and most tests run their
    ''' searches under it.
    ''' </summary>
    Private ds23 As TreeNode

    <SetUp>
    Public Sub StartWindow()
        frm = StartMain()
        ds23 = frm.treeOutput.Nodes(3)
    End Sub

    <TearDown>
    Public Sub CloseWindow()
        ' ExitSavesAndTheNextStartRestoresTheWindow disposes the first window and assigns a new
        ' one to frm, so this closes whichever window the test left in the field.
        frm.Close()
    End Sub

    <Test>
    Public Sub StartShowsDataSourcesAndSavedSearches()
        Assert.AreEqual({"Article 5 Database (WRC12)", "Article 5 Database (WRC15)", "Article 5 Database (WRC19)", "Article 5 Database (WRC23)"},
                        frm.treeOutput.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray)
        Assert.AreSame(ds23, frm.treeOutput.SelectedNode)
        Assert.AreEqual({"Allocations", "Frequencies", "Footnotes"}, frm.treeSearch.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray)
        Dim folder As TreeNode = frm.treeSearch.Nodes(1)
        ' Folders and searches use their item's type full name as ImageKey; the last assertion
        ' checks that ilSearch holds an image under both keys.
        Assert.AreEqual(GetType(FolderItem).FullName, folder.ImageKey)
        Assert.AreEqual({"Frequency Start (MHz)", "Frequency Stop (MHz)", "Ranges"}, Texts(folder))
        Assert.AreEqual(GetType(SearchItem).FullName, folder.Nodes(0).ImageKey)
        Assert.IsTrue(frm.ilSearch.Images.ContainsKey(folder.ImageKey) AndAlso frm.ilSearch.Images.ContainsKey(folder.Nodes(0).ImageKey))
    End Sub

    <Test>
    Public Sub SavedSearchGivesLabelAndSortedRows()
        ' The elapsed time varies, so it is matched with .+; the count covers result rows only,
        ' not the label node that heads them.
        StringAssert.IsMatch("^Search completed\. Time taken: .+\. 3 items found\.$", RunSearch(frm, ds23, "Region"))
        ' The first child is a header named after the search, tagged LabelItem, followed by one
        ' OutputItem node per row in sorted order.
        Assert.AreEqual({"Region", "1", "2", "3"}, Texts(ds23))
        Assert.IsInstanceOf(Of LabelItem)(ds23.Nodes(0).Tag)
        Assert.IsInstanceOf(Of OutputItem)(ds23.Nodes(1).Tag)
    End Sub

    <Test>
    Public Sub DrillDownIsLimitedToTheRowAndItsAncestors()
        ' Each run under a result row narrows to that row and its ancestors, so the final search
        ' is limited by both region 1 and the service node.
        RunSearch(frm, ds23, "Region")
        Dim region1 As TreeNode = FindNode(ds23.Nodes, "1")
        RunSearch(frm, region1, "Service")
        Dim eess As TreeNode = FindNode(region1.Nodes, "Earth exploration-satellite (active)")
        RunSearch(frm, eess, "Frequency Range (MHz)")
        ' Only one range comes back, although WRC23 has seven, because the criteria of both
        ' ancestor rows apply together.
        Assert.AreEqual({"Frequency Range (MHz)", "432 - 438"}, Texts(eess))
    End Sub

    <Test>
    Public Sub FrequencyRangeMergeAndBandRowsAndTheirDrillDowns()
        RunSearch(frm, ds23, "Frequency Range (MHz)")
        ' Plain ranges are distinct min-max pairs sorted numerically; overlapping ranges such as
        ' 432 - 438 and 432 - 440 are kept apart.
        Assert.AreEqual({"Frequency Range (MHz)", "28 - 29.7", "29.7 - 30.005", "30.005 - 30.01", "430 - 432", "432 - 438", "432 - 440", "438 - 440"}, Texts(ds23))
        ' Touching and overlapping ranges merge: 28 - 29.7, 29.7 - 30.005 and 30.005 - 30.01 chain
        ' into 28 - 30.01, and the four from 430 up give 430 - 440, so two items are found.
        StringAssert.EndsWith(" 2 items found.", RunSearch(frm, ds23, "Merged Frequency Range (MHz)"))
        Assert.AreEqual({"Merged Frequency Range (MHz)", "28 - 30.01", "430 - 440"}, Texts(ds23))
        Dim merged As TreeNode = FindNode(ds23.Nodes, "430 - 440")
        ' Drilling into a merged row returns the unmerged ranges that lie inside it.
        RunSearch(frm, merged, "Frequency Range (MHz)")
        Assert.AreEqual({"Frequency Range (MHz)", "430 - 432", "432 - 438", "432 - 440", "438 - 440"}, Texts(merged))

        Dim ds19 As TreeNode = frm.treeOutput.Nodes(2)
        RunSearch(frm, ds19, "Frequency Band")
        ' Bands come in frequency order, not alphabetical order.
        Assert.AreEqual({"Frequency Band", "HF", "VHF", "UHF"}, Texts(ds19))
        Dim vhf As TreeNode = FindNode(ds19.Nodes, "VHF")
        RunSearch(frm, vhf, "Frequency Range (MHz)")
        ' Only ranges overlapping VHF are returned; 28 - 29.7 falls in HF alone and is left out.
        Assert.AreEqual({"Frequency Range (MHz)", "29.7 - 30.005", "30.005 - 30.01"}, Texts(vhf))

        ' A second merged-range column, with no band column, repeats the first.
        Dim objTwo As New SearchItem("Two Merged", "Two Merged", New SQL.Search.SQLExpression("Merged", "[freq].[freq_min]", SQL.Search.typExpression.typCUSTOMFREQRANGEMERGE))
        ' Adding the same merged expression to Output gives the search a second output column.
        objTwo.Data.Output.Add(New SQL.Search.SQLExpression("Merged", "[freq].[freq_min]", SQL.Search.typExpression.typCUSTOMFREQRANGEMERGE))
        Dim nodeTwo As TreeNode = frm.treeSearch.Nodes.Add("Two Merged")
        ' RunSearch finds the search by its text, and the SearchItem in Tag is what gets run.
        nodeTwo.Tag = objTwo
        Dim ds15 As TreeNode = frm.treeOutput.Nodes(1)
        RunSearch(frm, ds15, "Two Merged")
        nodeTwo.Remove()
        ' Each merged column gives the same two ranges, and the column values of a row are joined
        ' with " | ", as in the header.
        Assert.AreEqual({"Merged | Merged", "28 - 30.01 | 28 - 30.01", "430 - 440 | 430 - 440"}, Texts(ds15))
    End Sub

    <Test>
    Public Sub SearchWithNoRowsGivesOneNullRow()
        RunSearch(frm, ds23, "Service")
        Dim node As TreeNode = FindNode(ds23.Nodes, "Amateur-satellite")
        ' The status reports 0 items even though a node is added for the empty result.
        StringAssert.EndsWith(" 0 items found.", RunSearch(frm, node, "Footnote"))
        ' An empty result still adds the label node plus one NullOutputItem node, so the count is
        ' 2.
        Assert.AreEqual(2, node.Nodes.Count)
        Assert.IsInstanceOf(Of NullOutputItem)(node.Nodes(1).Tag)
    End Sub

    <Test>
    Public Sub FailingSearchShowsErrorOffersSupportAndRestoresTheNode()
        RunSearch(frm, ds23, "Region")
        ' The field named here is not in the freq table, so the query fails when it runs.
        Dim bad As New SearchItem("Bad", "Bad", New SQL.Search.SQLExpression("Bad", "[freq].[nosuchfield]", SQL.Search.typExpression.typString))
        frm.treeSearch.Nodes.Add(bad.ToNode)
        Dim strMessage As String = Nothing
        Dim intWidth, intPanelWidth As Integer
        ' WhenShown calls this from a timer inside the dialog's modal loop, so the handler can
        ' read the dialog's layout while it is up; btn1 is the answer that makes the program open
        ' the support mail link.
        WhenShown(Of frmMessage)(Sub(m)
                                     strMessage = m.Message
                                     intWidth = m.lbl.Width
                                     intPanelWidth = m.splitMain.Panel2.Width
                                     m.btn1.PerformClick()
                                 End Sub)
        ' Opened waits for the log to grow past this count, so only links opened from here on are
        ' read.
        Dim intOpened As Integer = OpenedCount()

        Assert.AreEqual("An error occurred performing search which resulted in the search being cancelled.", RunSearch(frm, ds23, "Bad"))
        ' With no row selected as a parent, the generated SQL has no WHERE clause and selects from
        ' the field's table alone.
        StringAssert.Contains("The following SQL statement was generated: SELECT DISTINCT [freq].[nosuchfield] FROM [freq]", strMessage)
        ' The message label must be laid out with a width between 1 and the width of the dialog's
        ' right panel.
        Assert.That(intWidth, [Is].InRange(1, intPanelWidth))
        Assert.IsTrue(frm.Enabled)
        StringAssert.StartsWith("mailto:support@zendador.example?subject=ZendaDor%20Support%20Request&body=", Opened(intOpened))
        ' The earlier Region results survive the failed run, and the node's SearchResult still
        ' holds the Region search rather than the failed one.
        Assert.AreEqual({"Region", "1", "2", "3"}, Texts(ds23))
        Assert.AreEqual("Region", DirectCast(ds23.Tag, SearchResult).Search.Output(0).Name)
    End Sub

    <Test>
    Public Sub CopyPutsTheIndentedBranchOnTheClipboard()
        RunSearch(frm, ds23, "Region")
        RunSearch(frm, FindNode(ds23.Nodes, "2"), "Frequency Range (MHz)")
        frm.treeOutput.SelectedNode = ds23
        ' The expected text starts at the selected node and indents each deeper level by one more
        ' tab; the label rows are copied as well.
        frm.toolCopy.PerformClick()
        Assert.AreEqual(String.Join(vbCrLf, "Article 5 Database (WRC23)", vbTab & "Region", vbTab & "1", vbTab & "2",
                                    vbTab & vbTab & "Frequency Range (MHz)", vbTab & vbTab & "28 - 29.7", vbTab & vbTab & "29.7 - 30.005",
                                    vbTab & vbTab & "30.005 - 30.01", vbTab & vbTab & "430 - 432", vbTab & vbTab & "432 - 440", vbTab & "3"),
                        Clipboard.GetText)
    End Sub

    <Test>
    Public Sub ClearRemovesTheResults()
        RunSearch(frm, ds23, "Region")
        frm.treeOutput.SelectedNode = ds23
        frm.toolClear.PerformClick()
        ' Clear removes the result nodes and sets Search to Nothing on the existing SearchResult
        ' tag; the icon key returns to the data-source type, and Clear is then disabled.
        Assert.AreEqual(0, ds23.Nodes.Count)
        Assert.IsNull(DirectCast(ds23.Tag, SearchResult).Search)
        Assert.AreEqual(GetType(DataSourceItem).FullName, ds23.ImageKey)
        Assert.IsFalse(frm.toolClear.Enabled)
    End Sub

    <Test>
    Public Sub ExportWritesTabularTextAndCsvFilesAndOpensThem()
        RunSearch(frm, ds23, "Region")
        RunSearch(frm, FindNode(ds23.Nodes, "1"), "Frequency Band")
        ' Rows 1 and 3 get drill-downs with different searches, and row 2 is left with none, so
        ' the export has to cover uneven depths.
        RunSearch(frm, FindNode(ds23.Nodes, "3"), "Primary")
        frm.treeOutput.SelectedNode = ds23
        Dim intOpened As Integer = OpenedCount()

        frm.toolExportText.PerformClick()
        ' The export file is opened through the PATH opener, so its logged argument is the path of
        ' the file just written.
        Dim strText As String = Opened(intOpened)
        Assert.AreEqual(".txt", Path.GetExtension(strText))
        ' Each leaf becomes one line listing its ancestors' values and then its own. A new header
        ' line starts where the columns change, as for Primary under 3, and row 2, which has no
        ' children, stands alone. The booleans are written as False and True.
        Assert.AreEqual(String.Join(vbCrLf, "Region" & vbTab & "Frequency Band", "1" & vbTab & "HF", "1" & vbTab & "VHF", "1" & vbTab & "UHF", "2",
                                    "Region" & vbTab & "Primary", "3" & vbTab & "False", "3" & vbTab & "True"), File.ReadAllText(strText))

        frm.mnuExportCSV.PerformClick()
        ' intOpened + 1 makes this wait for the second new entry, which is the CSV written after
        ' the text file.
        Dim strCSV As String = Opened(intOpened + 1)
        Assert.AreEqual(".csv", Path.GetExtension(strCSV))
        StringAssert.StartsWith("Region,Frequency Band" & vbCrLf & "1,HF" & vbCrLf, File.ReadAllText(strCSV))
    End Sub

    <Test, SetCulture("de-DE")>
    Public Sub CsvExportKeepsADecimalCommaInItsField()
        RunSearch(frm, ds23, "Frequency Start (MHz)")
        Dim intOpened As Integer = OpenedCount()
        frm.mnuExportCSV.PerformClick()
        ' Under de-DE, 29.7 and 30.005 are written with a decimal comma and quoted so that each
        ' stays one CSV field, while the whole numbers are written bare; the values stay in
        ' numeric order.
        Assert.AreEqual(String.Join(vbCrLf, "Frequency Start (MHz)", "28", """29,7""", """30,005""", "430", "432", "438"), File.ReadAllText(Opened(intOpened)))
    End Sub

    <Test>
    Public Sub SummaryPageSpansRegionsAndOrdersNotes()
        frm.treeOutput.SelectedNode = ds23
        Dim intOpened As Integer = OpenedCount()
        ' With no search run under the node, the summary covers the whole data source.
        frm.toolSummary.PerformClick()
        Dim strHTML As String = File.ReadAllText(Opened(intOpened))

        ' One header cell per region, each a third of the width.
        StringAssert.Contains("<th width='33%'><p>Region 1</p></th><th width='33%'><p>Region 2</p></th><th width='33%'><p>Region 3</p></th>", strHTML)
        ' 28-29.7 MHz is the same in all three regions; 432-440 MHz spans two rows of Region 1 and
        ' is the same in Regions 2 and 3.
        StringAssert.Contains("<td colspan='3'><table class='int'><tr><td><p><b>28 - 29.7 MHz</b></p></td></tr><tr><td height='100%'><p>AMATEUR<br />AMATEUR-SATELLITE<br />", strHTML)
        StringAssert.Contains("<td rowspan='2' colspan='2'><table class='int'><tr><td><p><b>432 - 440 MHz</b>", strHTML)
        ' A footnote reference in a cell links to an in-page anchor named after the note.
        StringAssert.Contains("RADIOLOCATION<br />Amateur<br />Earth exploration-satellite (active) <a href='#5.279A'", strHTML)
        ' No cell is written for the span between the ranges that have allocations.
        StringAssert.DoesNotContain("30.01 - 430", strHTML)
        ' Collects each footnote anchor in the order it appears in the page.
        Dim lstNotes As String() = (From m As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(strHTML, "<a name='([^']+)'>") Select m.Groups(1).Value).ToArray
        ' The notes come in number order, with 5.279A directly after 5.279.
        Assert.AreEqual({"5.138", "5.271", "5.272", "5.276", "5.278", "5.279", "5.279A", "5.282"}, lstNotes)

        RunSearch(frm, ds23, "Footnote")
        ' A footnote row is selected here; the summary for it produces a "No Output Generated"
        ' dialog instead of a page.
        frm.treeOutput.SelectedNode = FindNode(ds23.Nodes, "5.53")
        Dim strTitle As String = Nothing
        Dim intWidth, intPanelWidth, intHeight, intTextHeight As Integer
        WhenShown(Of frmMessage)(Sub(m)
                                     strTitle = m.Title
                                     intWidth = m.lbl.Width
                                     intPanelWidth = m.splitMain.Panel2.Width
                                     intHeight = m.lbl.Height
                                     ' The height the label's text needs when wrapped to the
                                     ' label's width; the label must be at least this tall so no
                                     ' line is cut off.
                                     intTextHeight = TextRenderer.MeasureText(m.lbl.Text, m.lbl.Font, New Size(intWidth, 0), TextFormatFlags.WordBreak).Height
                                     m.btn1.PerformClick()
                                 End Sub)
        frm.toolSummary.PerformClick()
        Assert.AreEqual("No Output Generated", strTitle)
        Assert.That(intWidth, [Is].InRange(1, intPanelWidth))
        Assert.That(intHeight, [Is].AtLeast(intTextHeight))
        Assert.IsTrue(frm.Enabled)
        ' Only the first summary opened a file; the empty one added nothing to the log.
        Assert.AreEqual(intOpened + 1, OpenedCount())
    End Sub

    <Test>
    Public Sub FilteredSummaryHoldsOnlyTheMatchedAllocations()
        RunSearch(frm, ds23, "Service")
        frm.treeOutput.SelectedNode = FindNode(ds23.Nodes, "Earth exploration-satellite (active)")
        Dim intOpened As Integer = OpenedCount()
        ' The filtered summary keeps only the allocations that match the selected service row.
        frm.mnuSummaryFiltered.PerformClick()
        Dim strHTML As String = File.ReadAllText(Opened(intOpened))
        ' The 432 - 438 cell lists only the selected service.
        StringAssert.Contains("<b>432 - 438 MHz</b></p></td></tr><tr><td height='100%'><p>Earth exploration-satellite (active) <a href='#5.279A'", strHTML)
        StringAssert.Contains("<b>432 - 440 MHz</b>", strHTML)
        ' Ranges and services that do not match, such as 28 - 29.7 and radiolocation, are dropped
        ' from the page entirely.
        StringAssert.DoesNotContain("28 - 29.7", strHTML)
        StringAssert.DoesNotContain("RADIOLOCATION", strHTML)
    End Sub

    <Test>
    Public Sub RightClickSelectsTheNodeAndEnablesTheMenuAsTheSelectionAllows()
        RunSearch(frm, ds23, "Region")
        Dim ds12 As TreeNode = frm.treeOutput.Nodes(0)
        RightClick(ds12)
        Assert.AreSame(ds12, frm.treeOutput.SelectedNode)
        Assert.IsTrue(frm.context.Visible)
        ' For WRC12, which has no results: Copy and both summaries are enabled, while Clear and
        ' Export are off because there is nothing to clear or export.
        Assert.AreEqual({True, False, False, True, True}, {frm.mnuCopy.Enabled, frm.mnuClear.Enabled, frm.mnuExport.Enabled, frm.mnuSummary.Enabled, frm.mnuSummaryFiltered.Enabled})
        RightClick(ds23)
        ' The toolbar buttons follow the same rules as the menu; with results under ds23, every
        ' one is enabled.
        Assert.AreEqual({True, True, True, True, True}, {frm.toolCopy.Enabled, frm.toolClear.Enabled, frm.toolExport.Enabled, frm.toolSummary.Enabled, frm.mnuExport.Enabled})
        RightClick(ds23.Nodes(0))
        ' A label row cannot be copied or cleared, but a summary can still be made from it.
        Assert.AreEqual({False, False, True}, {frm.mnuCopy.Enabled, frm.mnuClear.Enabled, frm.mnuSummary.Enabled})
        frm.context.Close()
    End Sub

    Private Sub RightClick(ByVal node As TreeNode)
        ' Three pixels inside the node's top-left corner, so the tree's hit test lands on this
        ' node and not on its neighbour.
        Dim pt As Point = node.Bounds.Location + New Size(3, 3)
        Raise(frm.treeOutput, "OnMouseUp", New MouseEventArgs(MouseButtons.Right, 1, pt.X, pt.Y, 0))
    End Sub

    <Test>
    Public Sub AboutShowsTheVersionOpensBothLinksAndCloses()
        Dim strVersion As String = Nothing
        WhenShown(Of frmAbout)(Sub(a)
                                   strVersion = a.lblVersion.Text
                                   ' Both links are clicked while the dialog is still modal; each
                                   ' should send one URL to the opener.
                                   Raise(a.lblLicenceLink, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(a.lblLicenceLink.Links(0)))
                                   Raise(a.lblLinkZendaDor, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(a.lblLinkZendaDor.Links(0)))
                                   a.btnClose.PerformClick()
                               End Sub)
        Dim intOpened As Integer = OpenedCount()
        frm.mnuHelpAbout.PerformClick()
        ' The version is a major number followed by two two-digit parts.
        StringAssert.IsMatch("^Version \d+\.\d\d\.\d\d$", strVersion)
        ' Waits for the second link; the two may be logged in either order, so they are sorted
        ' before comparing.
        Opened(intOpened + 1)
        Assert.AreEqual({"http://www.zendador.example", "http://www.zendador.example/art5_licence.txt"}, OpenedLines.Skip(intOpened).OrderBy(Function(s) s).ToArray)
        Assert.IsFalse(Application.OpenForms.OfType(Of frmAbout).Any)
    End Sub

    <Test>
    Public Sub ExitSavesAndTheNextStartRestoresTheWindow()
        RunSearch(frm, ds23, "Region")
        frm.Location = New Point(40, 30)
        frm.Size = New Size(700, 520)
        frm.splitMain.SplitterDistance = 200
        frm.mnuFileExit.PerformClick()
        ' Exit disposes the window, so TearDown would otherwise close a dead form; frm is
        ' reassigned below.
        Assert.IsTrue(frm.IsDisposed)
        Dim saved As TreeViewData = DirectCast(LoadFromSerialization(PATH_OUTPUTTREE.FullName), TreeViewData)
        ' On exit, the output tree is written to PATH_OUTPUTTREE with the Region results under the
        ' WRC23 node.
        Assert.AreEqual({"Region", "1", "2", "3"}, saved.Nodes(3).Nodes.Select(Function(n) n.Text).ToArray)

        frm = StartMain()
        ' The new window takes its position, size and splitter from what the previous window saved
        ' on exit.
        Assert.AreEqual(New Point(40, 30), frm.Location)
        Assert.AreEqual(New Size(700, 520), frm.Size)
        Assert.AreEqual(200, frm.splitMain.SplitterDistance)
    End Sub

    <Test>
    Public Sub SearchTreeFoldersOpenAndSearchesMoveByDragAndDrop()
        Dim footnotes As TreeNode = frm.treeSearch.Nodes(2)
        footnotes.Expand()
        ' An expanded folder uses the OFOLDER icon key, and collapsing it restores the type-name
        ' key.
        Assert.AreEqual("OFOLDER", footnotes.ImageKey)
        footnotes.Collapse()
        Assert.AreEqual(GetType(FolderItem).FullName, footnotes.ImageKey)

        Dim region As TreeNode = FindNode(frm.treeSearch.Nodes, "Region")
        ' A drop at the middle of a folder moves the node into that folder.
        Drop(region, footnotes, 0.5)
        Assert.AreSame(footnotes, region.Parent)
        ' A drop near the top of a node inserts before it; here that means first place at the
        ' root.
        Drop(region, frm.treeSearch.Nodes(0), 0.1)
        Assert.AreSame(region, frm.treeSearch.Nodes(0))
        Dim service As TreeNode = FindNode(frm.treeSearch.Nodes, "Service")
        ' A drop near the bottom of a node inserts after it, as its next sibling.
        Drop(region, service, 0.9)
        Assert.AreSame(service.Parent, region.Parent)
        Assert.AreEqual(service.Index + 1, region.Index)
    End Sub

    ''' <summary>
    ''' Drops the node on the target at the given fraction of the target's height.
    ''' </summary>
    Private Sub Drop(ByVal node As TreeNode, ByVal target As TreeNode, ByVal dblHeight As Double)
        ' Scrolls the target into view so that its Bounds give a point the tree can hit-test.
        target.EnsureVisible()
        ' DragEventArgs carries screen coordinates, so the point in the tree's client area is
        ' converted first.
        Dim pt As Point = frm.treeSearch.PointToScreen(New Point(target.Bounds.Left + 2, target.Bounds.Top + CInt(target.Bounds.Height * dblHeight)))
        Raise(frm.treeSearch, "OnDragDrop", New DragEventArgs(New DataObject(node), 0, pt.X, pt.Y, DragDropEffects.Move, DragDropEffects.Move))
    End Sub

End Class
