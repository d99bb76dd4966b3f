' Drives a browser with two trees: an output tree with one root per database and search results
' nested below, and a search tree of saved searches. Double-clicking a search queues it on the
' threading manager along with a snapshot of the target node. The worker adds equality criteria
' from the result rows above that node, queries the database found at the root, and turns rows
' into nodes, splitting or merging frequency ranges where output columns ask for it. Progress and
' completion events are marshalled to the UI thread, which swaps in a placeholder, fills the node,
' or restores the snapshot. Summaries render an HTML grid of regions by frequency; copy and export
' flatten a branch into delimited lines.
Option Strict On

Imports System.Threading

Imports Article_5_Browser.IconExtraction
Imports Article_5_Browser.Options
Imports Article_5_Browser.SQL
Imports Article_5_Browser.FileOperations
Imports Article_5_Browser.Database

Public Class frmMain

    ''' <summary>
    ''' Declared WithEvents so the ThreadProgress, ThreadComplete and AllThreadsComplete handlers at
    ''' the end of the class are wired to it. Every search started from the search tree runs through
    ''' this manager. Its events arrive on worker threads, which is why those handlers re-invoke
    ''' themselves on the form.
    ''' </summary>
    Private WithEvents threadManager As New Threading

    ''' <summary>
    ''' Assigned in Load only when the schema file deserializes to a Schema; otherwise it stays
    ''' Nothing. It is passed as it stands to every ToSQL call in this form.
    ''' </summary>
    Private SCHEMA As SQL.Schema

    ''' <summary>
    ''' The four data sources are created in Load, each wrapping one database file. Their nodes
    ''' become the roots of treeOutput, and FindDataSourceItem walks up to one of them to decide
    ''' which database a search or summary queries.
    ''' </summary>
    Private objDataSource12 As DataSourceItem
    Private objDataSource15 As DataSourceItem
    Private objDataSource19 As DataSourceItem
    Private objDataSource23 As DataSourceItem

    ''' <summary>
    ''' Set in Load from the start-up result. When True, Shown returns at once and FormClosing
    ''' writes neither the output tree nor the settings, so a failed start does not overwrite saved
    ''' state.
    ''' </summary>
    Private blnCancel As Boolean = False

    ''' <summary>
    ''' Input handed to a search thread. It is built in treeSearch_DoubleClick on the UI thread
    ''' before the thread starts, so the two snapshots record the target node and its tree as they
    ''' were before StartSearch replaces the children. CancelSearch restores the node from
    ''' originalTreeData after a cancel or an error.
    ''' </summary>
    Private Class RunSearchStructure
        Public originalTreeData As TreeNodeData
        Public originalTreeViewData As TreeViewData
        Public objSearch As SearchItem
        Public objSearchData As SQL.Search
        Public objNode As TreeNode
        Public Sub New(ByVal objSearchItem As SearchItem, ByVal node As TreeNode)
            objSearch = objSearchItem
            ' The Search read from the item when the search is queued is what RunSearch turns into
            ' SQL. CompleteSearch later updates the usage counters on objSearch, the item itself.
            objSearchData = objSearch.Data
            objNode = node
            originalTreeData = New TreeNodeData(node)
            originalTreeViewData = New TreeViewData(node.TreeView)
        End Sub
    End Class

    ''' <summary>
    ''' Everything is disabled first and then enabled from the current selection, so each call
    ''' reflects only the present state. Copy needs a selected node tagged SearchResult; Export and
    ''' Clear also need that node to have children; both Summary commands need any selected node.
    ''' The toolbar buttons and the context-menu items are kept in step.
    ''' </summary>
    Private Sub UpdateButtonsOutput()
        'disable
        toolCopy.Enabled = False
        toolClear.Enabled = False
        toolExport.Enabled = False
        toolSummaryFiltered.Enabled = False
        toolSummary.Enabled = False

        mnuCopy.Enabled = False
        mnuClear.Enabled = False
        mnuExport.Enabled = False
        mnuSummaryFiltered.Enabled = False
        mnuSummary.Enabled = False

        'enable
        If treeOutput.SelectedNode IsNot Nothing AndAlso TypeOf treeOutput.SelectedNode.Tag Is SearchResult Then
            toolCopy.Enabled = True
            mnuCopy.Enabled = True


            ' A result node gains children only when a search has completed into it, so Export and
            ' Clear stay off for a result that has not been run or has been cleared.
            If treeOutput.SelectedNode.Nodes.Count > 0 Then
                toolExport.Enabled = True
                toolClear.Enabled = True
                mnuExport.Enabled = True
                mnuClear.Enabled = True
            End If
        End If
        If treeOutput.SelectedNode IsNot Nothing Then
            toolSummary.Enabled = True
            toolSummaryFiltered.Enabled = True
            mnuSummary.Enabled = True
            mnuSummaryFiltered.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Depth-first text dump used by Copy. Each row is prefixed with one delimiter per level below
    ''' the start node. Rows tagged LabelItem are not printed; instead, when labels are on, the
    ''' first child of each parent is preceded by a header built from the parent's
    ''' SearchResult.Search. For example, a result R with children [label, A, B] gives "R", then tab
    ''' plus R's column labels, then tab "A" and tab "B". The start node is also treated as a first
    ''' child, so when it has a parent, that parent's Tag is cast to SearchResult as well.
    ''' </summary>
    Private Sub RecCopyBranch(ByVal node As TreeNode, ByRef output As List(Of String), Optional ByVal blnShowLabels As Boolean = True, Optional ByVal delimiter As String = vbTab, Optional ByVal indent As Integer = 0, Optional ByVal isFirstNode As Boolean = True)

        If blnShowLabels Then
            'show column labels
            If isFirstNode AndAlso node.Parent IsNot Nothing Then 'and is first child
                'show column labels
                Dim parentSearchResult As SearchResult = DirectCast(node.Parent.Tag, SearchResult)
                ' The header row comes from the parent's search rather than from this node's text.
                ' Because the first child of a result is a LabelItem node, and label nodes are
                ' never printed as rows, this header takes the label node's place.
                Dim lblItem As New LabelItem(parentSearchResult.Search)
                Dim indentString As String = ""
                For i1 As Integer = 1 To indent
                    indentString &= delimiter
                Next
                indentString &= lblItem.ToString
                output.Add(indentString)

            End If
        End If

        If Not TypeOf node.Tag Is LabelItem Then
            'output this row
            Dim indentString As String = ""
            For i1 As Integer = 1 To indent
                indentString &= delimiter
            Next
            indentString &= node.Text
            output.Add(indentString)

        End If

        'call for children recursively, add delimter
        'call for children
        For Each subNode As TreeNode In node.Nodes
            ' The reference comparison with Nodes(0) gives isFirstNode True to the first child
            ' only, so each group of siblings gets exactly one header line.
            If subNode Is node.Nodes(0) Then
                'first child
                RecCopyBranch(subNode, output, blnShowLabels, delimiter, indent + 1)
            Else
                'not first child
                RecCopyBranch(subNode, output, blnShowLabels, delimiter, indent + 1, False)

            End If
        Next


    End Sub

    ''' <summary>
    ''' Flattens the branch into a table. Each leaf row lists the texts of its ancestors from the
    ''' level just below the start node, joined by the delimiter. lstTitle holds the current column
    ''' title for each depth, at index depth-1. titleLocation (ByRef, shared across the recursion)
    ''' is the output row holding the header that is being extended. For example, a start node S
    ''' with children [label, A, B], where B has children [label2, x], gives "T1&lt;d&gt;T2", "A",
    ''' "B&lt;d&gt;x". The header row grows in place as deeper titles first appear.
    ''' </summary>
    Private Sub RecCopyBranchTabular(ByVal node As TreeNode, ByRef output As List(Of String), Optional ByVal blnShowLabels As Boolean = True, Optional ByVal delimiter As String = vbTab, Optional ByVal lstTitle As List(Of String) = Nothing, Optional ByRef titleLocation As Integer = 0, Optional ByVal indent As Integer = 0)

        ' The list is created once at the top call and then passed down the recursion, so every
        ' level reads and edits the same titles.
        If lstTitle Is Nothing Then lstTitle = New List(Of String)

        If blnShowLabels Then
            'show column labels

            Dim colTitleString As String = ""
            If node.Parent IsNot Nothing Then
                Dim parentSR As SearchResult = DirectCast(node.Parent.Tag, SearchResult)
                ' The title is the parent's column labels, quoted for CSV where needed. It is
                ' empty only for a node with no parent.
                colTitleString = QuoteField(New LabelItem(parentSR.Search).ToString, delimiter)
            End If


            ' The first time the recursion reaches a depth, its title is appended and the header
            ' row at titleLocation is rewritten. A blank first row is added to an empty list so
            ' that output(0) exists when titleLocation is still 0.
            If lstTitle.Count < indent Then
                'first call
                lstTitle.Add(colTitleString)
                'add row 
                If output Is Nothing OrElse output.Count = 0 Then
                    output.Add("")
                End If
                output(titleLocation) = String.Join(delimiter, lstTitle.ToArray)

            End If

            If indent > 0 Then
                ' Titles are added one depth at a time on the way down, and trimming never leaves
                ' fewer than indent entries. Reaching this throw therefore means a depth was
                ' skipped.
                If lstTitle.Count < indent Then Throw New Exception("Error occurred outputting string.")

                ' A different title at this depth means a new result set begins (for example, a
                ' sibling row drilled into another search). Deeper titles are dropped and a new
                ' header row is appended. titleLocation moves to that row, so titles that first
                ' appear deeper down extend it instead of the first header.
                If lstTitle(indent - 1) <> colTitleString Then
                    'reset titles from this col on
                    lstTitle(indent - 1) = colTitleString
                    If lstTitle.Count > indent Then lstTitle.RemoveRange(indent, lstTitle.Count - indent)

                    'add row
                    output.Add(String.Join(delimiter, lstTitle.ToArray))
                    titleLocation = output.Count - 1
                End If

            End If

            ' Only leaves that are not labels produce data rows. Inner nodes appear only as the
            ' leading cells of their descendants' rows, and a result that was never run
            ' contributes nothing.
            If Not TypeOf node.Tag Is LabelItem AndAlso node.Nodes.Count = 0 Then
                'not label or no children
                'if not label add output line
                Dim curNode As TreeNode = node
                Dim rowString As New List(Of String)
                ' Walks up indent steps collecting texts leaf-first, then reverses them to
                ' root-first order. The start node sits at depth 0, so it never appears in any
                ' row.
                For i1 As Integer = 0 To indent - 1
                    rowString.Add(QuoteField(curNode.Text, delimiter))
                    curNode = curNode.Parent
                Next
                rowString.Reverse()

                output.Add(String.Join(delimiter, rowString.ToArray))
            End If


        End If

        'call for children recursively, add delimter
        'call for children
        For Each subNode As TreeNode In node.Nodes
            RecCopyBranchTabular(subNode, output, blnShowLabels, delimiter, lstTitle, titleLocation, indent + 1)
        Next

    End Sub

    ''' <summary>
    ''' In CSV, a field that holds a comma, a quote or a line break is put in quotes, its quotes
    ''' doubled. With any other delimiter the field stays as it is.
    ''' </summary>
    Private Shared Function QuoteField(ByVal strField As String, ByVal delimiter As String) As String
        ' For example, with a comma delimiter the field a,b is written as "a,b" and the field say
        ' "x" is written as "say ""x"""; with a tab delimiter both are written unchanged.
        If delimiter <> "," OrElse strField.IndexOfAny({","c, """"c, ControlChars.Cr, ControlChars.Lf}) < 0 Then Return strField
        Return """" & strField.Replace("""", """""") & """"
    End Function

    ''' <summary>
    ''' Builds a TreeData from a comma-separated definition file. FOLDER lines add root folders,
    ''' FOLDERSUB lines nest a folder under a folder or subfolder key, and SEARCH lines add a
    ''' SearchItem under a key. Parents are looked up as each line is read, so a parent must come
    ''' earlier in the file than its children. A child whose parent key is unknown is created but
    ''' attached nowhere, so it is lost. Any exception shows a message and returns the tree built up
    ''' to that line.
    ''' </summary>
    Public Function SearchTreeDataFromFile(ByVal strPath As String) As TreeData
        '------------------------------------------------------------------------------------------------------------------------------------------------------------
        'Purpose:   creates a treeview items from a file
        'Inputs:    strPath - string, filepath to load from

        'Returns:   TreeView items
        '------------------------------------------------------------------------------------------------------------------------------------------------------------
        Dim result As New TreeData
        ' Errors are caught for the whole file, so a bad type code or number part-way through
        ' stops the reading. The entries already added are still returned.
        Try

            Using oRead As New IO.StreamReader(strPath)
                'read all from file
                Dim strSplit() As String = Split(oRead.ReadToEnd, vbNewLine)

                ' Folders and subfolders are keyed in separate dictionaries, so the same key may
                ' name one of each. A parent key is looked up among folders first.
                Dim folders As New Dictionary(Of String, TreeItem)
                Dim subfolders As New Dictionary(Of String, TreeItem)

                'seperate all strings in split by seperator determined in control
                For Each strLine As String In strSplit
                    ' Lines that are empty or start with a semicolon are skipped as comments.
                    If strLine.Length > 0 AndAlso Not strLine.Substring(0, 1) = ";" Then
                        'not comment line, not empty line
                        Dim strRow() As String = Split(strLine, ",")

                        If strRow.Count > 0 Then
                            'line type

                            Select Case strRow(0)
                                Case "FOLDER"
                                    ' Format: FOLDER,key,name. At least three fields are needed. A
                                    ' repeated key is ignored and the first definition is kept.
                                    If strRow.Count > 2 Then
                                        If Not folders.ContainsKey(strRow(1)) Then
                                            'add folder
                                            Dim objFolder As New FolderItem(strRow(2))
                                            folders.Add(strRow(1), objFolder)
                                            'add to root
                                            result.Children.Add(objFolder)
                                        End If
                                    End If

                                Case "FOLDERSUB"
                                    ' Format: FOLDERSUB,parentKey,key,name. The subfolder is
                                    ' registered under its own key even when its parent is not
                                    ' found, so later lines can still nest under it, but that
                                    ' whole branch stays detached.
                                    If strRow.Count > 3 Then
                                        If Not subfolders.ContainsKey(strRow(2)) Then
                                            'add subfolder
                                            Dim objSubFolder As New FolderItem(strRow(3))
                                            subfolders.Add(strRow(2), objSubFolder)

                                            If folders.ContainsKey(strRow(1)) Then
                                                'parent folder present
                                                folders(strRow(1)).Children.Add(objSubFolder)
                                            ElseIf subfolders.ContainsKey(strRow(1)) Then
                                                'parent subfolder resent
                                                subfolders(strRow(1)).Children.Add(objSubFolder)
                                            End If
                                        End If
                                    End If


                                Case "SEARCH"
                                    ' Format:
                                    ' SEARCH,parentKey,table,field,typeCode,name[,favourite[,userGenerated]].
                                    ' At least six fields are needed. The expression value is the
                                    ' bracketed table and field, for example [freq].[freq_min].
                                    If strRow.Count > 5 Then
                                        'base expression
                                        Dim strExpDBTable As String = strRow(2)
                                        Dim strExpDBfield As String = strRow(3)
                                        Dim objExpression As New Search.SQLExpression
                                        objExpression.Name = strRow(5)
                                        objExpression.Value = "[" & strExpDBTable & "].[" & strExpDBfield & "]"

                                        ' Negative codes -1, -2 and -3 select the three custom
                                        ' frequency types. Any other code is read as an OleDbType
                                        ' number and mapped to a general expression type. A
                                        ' non-numeric code makes CInt throw, and an unmapped code
                                        ' throws here; both end the file read in the outer Catch.
                                        Select Case CInt(strRow(4))
                                            Case -1
                                                objExpression.Type = Search.typExpression.typCUSTOMFREQRANGE
                                            Case -2
                                                objExpression.Type = Search.typExpression.typCUSTOMFREQRANGEMERGE
                                            Case -3
                                                objExpression.Type = Search.typExpression.typCUSTOMFREQBAND
                                            Case Else
                                                Select Case CInt(strRow(4))
                                                    Case OleDb.OleDbType.WChar
                                                        objExpression.Type = Search.typExpression.typString
                                                    Case OleDb.OleDbType.Boolean
                                                        objExpression.Type = Search.typExpression.typBoolean
                                                    Case OleDb.OleDbType.Currency
                                                        objExpression.Type = Search.typExpression.typNumeric
                                                    Case OleDb.OleDbType.Date
                                                        objExpression.Type = Search.typExpression.typDate
                                                    Case OleDb.OleDbType.UnsignedTinyInt
                                                        objExpression.Type = Search.typExpression.typInteger
                                                    Case OleDb.OleDbType.SmallInt
                                                        objExpression.Type = Search.typExpression.typInteger
                                                    Case OleDb.OleDbType.Integer
                                                        objExpression.Type = Search.typExpression.typInteger
                                                    Case OleDb.OleDbType.Single
                                                        objExpression.Type = Search.typExpression.typNumeric
                                                    Case OleDb.OleDbType.Double
                                                        objExpression.Type = Search.typExpression.typNumeric
                                                    Case OleDb.OleDbType.Numeric
                                                        objExpression.Type = Search.typExpression.typNumeric
                                                    Case Else
                                                        Throw New Exception("Data type is not supported")
                                                End Select
                                        End Select

                                        'create searcheveryitem
                                        Dim objSearchItem As New SearchItem(strRow(5), strRow(5), objExpression)
                                        '--------------------------------------------------------------------------------------------------------------------------------------
                                        'favourite
                                        objSearchItem.Favourite = False
                                        ' Only the exact text "1" in the seventh field marks a
                                        ' favourite; a missing field or any other value leaves it
                                        ' False.
                                        If strRow.Count > 6 Then
                                            If strRow(6) = "1" Then
                                                objSearchItem.Favourite = True
                                            End If
                                        End If
                                        '--------------------------------------------------------------------------------------------------------------------------------------
                                        'user generated
                                        objSearchItem.UserGenerated = False
                                        If strRow.Count > 7 Then
                                            If strRow(7) = "1" Then
                                                objSearchItem.UserGenerated = True
                                            End If
                                        End If

                                        'default to not user generated (i.e. hardcoded db searches)
                                        objSearchItem.UserGenerated = False
                                        '--------------------------------------------------------------------------------------------------------------------------------------
                                        'add item to parent
                                        If folders.ContainsKey(strRow(1)) Then
                                            'parent folder present
                                            folders(strRow(1)).Children.Add(objSearchItem)
                                        ElseIf subfolders.ContainsKey(strRow(1)) Then
                                            'parent subfolder resent
                                            subfolders(strRow(1)).Children.Add(objSearchItem)
                                        End If

                                    End If

                            End Select
                        End If
                    End If
                Next
            End Using

        Catch ex As Exception
            ' The message has no owner form because this can run before any window is shown.
            MessageBox(Nothing, "ctrlSearchTree.SearchTreeDataFromFile.Error", "Error Occurred", frmMessage.enumMessage.typError, "The following error occurred importing search tree data from file: " & ex.Message, "OK", "", "", "", False)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Thread entry point passed to AddThread. It unwraps the ThreadInfo and its RunSearchStructure
    ''' and does nothing for any other input. The inner overload's return value is discarded here
    ''' because threaded results reach the UI through threadManager.Complete.
    ''' </summary>
    Private Sub RunSearch(ByVal input As Object)

        If TypeOf input Is Threading.ThreadInfo Then
            Dim tInfo As Threading.ThreadInfo = DirectCast(input, Threading.ThreadInfo)
            If TypeOf tInfo.input Is RunSearchStructure Then
                Dim oInput As RunSearchStructure = DirectCast(tInfo.input, RunSearchStructure)

                RunSearch(oInput.objSearch, oInput.objSearchData, oInput.objNode, tInfo)

            End If
        End If

    End Sub

    ''' <summary>
    ''' Starts with the node itself, so a root node returns its own data source. Returns Nothing for
    ''' a Nothing node or when no ancestor holds a DataSourceItem, and callers then skip the query.
    ''' </summary>
    Private Function FindDataSourceItem(ByVal node As TreeNode) As DataSourceItem
        'work up tree until a data source item is found

        While node IsNot Nothing
            If TypeOf node.Tag Is DataSourceItem Then
                Return DirectCast(node.Tag, DataSourceItem)
            End If
            node = node.Parent
        End While

        Return Nothing
    End Function

    ''' <summary>
    ''' The search body. It reports progress, builds SQL from the search plus criteria taken from
    ''' the tree, finds the database at the root, queries it and converts the rows to nodes. With a
    ''' ThreadInfo the nodes go to threadManager.Complete and Nothing is returned; without one they
    ''' are returned directly. When no data source is found, no query runs and Nothing is returned.
    ''' </summary>
    Private Function RunSearch(ByVal obj As SearchItem, ByVal objSearch As Search, ByVal objNode As TreeNode, ByVal tInfo As Threading.ThreadInfo) As List(Of TreeNode)

        ' The node sent with this first progress call is the signal for ThreadProgress to call
        ' StartSearch, which clears the target node and shows this placeholder. Later progress
        ' calls carry no node, so the placeholder is set only once.
        If threadManager IsNot Nothing Then threadManager.Progress(tInfo, -1, "Initializing...", New LabelItem("performing search...").ToNode)

        If threadManager IsNot Nothing Then threadManager.Progress(tInfo, -1, "Constructing search...")
        '------------------------------------------------------------------------------------------------------------------------------------------
        'construct search
        Dim strSearch As String = SearchFromTreeNode(objSearch, objNode).ToSQL(SCHEMA)

        ' The SQL text is built before the Try, so strSearch is already filled when the Catch
        ' blocks pass it to Failed for display.
        If threadManager IsNot Nothing Then threadManager.Progress(tInfo, -1, "Performing search...")
        Try

            'define query output
            Dim objDT As DataTable
            '------------------------------------------------------------------------------------------------------------------------------------------
            Dim objDS As DataSourceItem = FindDataSourceItem(objNode)

            If objDS IsNot Nothing Then
                ' Every database held by the data source is passed to the query.
                objDT = Database.AccessDatabase.PerformQuery(strSearch, objDS.Data.ToArray)
                '--------------------------------------------------------------------------------------------------------------------------------------
                'populate results
                If threadManager IsNot Nothing Then threadManager.Progress(tInfo, -1, "Constructing output from search...")

                Dim objResults As List(Of TreeNode) = ConvertDataTableToOutputItems(objDT, obj.Data)

                '--------------------------------------------------------------------------------------------------------------------------------------
                If tInfo Is Nothing Then
                    Return objResults
                Else
                    ' Counts only nodes tagged OutputItem, so the leading label node does not
                    ' count. The count is passed as the completion message and shown as the number
                    ' of items found.
                    Dim intCount As Integer = 0
                    For Each nd As TreeNode In objResults
                        If TypeOf nd.Tag Is OutputItem Then intCount += 1
                    Next
                    threadManager.Complete(tInfo, objResults, intCount.ToString)
                End If
            End If
        Catch ex As System.Threading.ThreadAbortException
            'code by default will stop in its tracks, but we want to finish up the stuff below, but without setting the X.ErrorHandled to true
        Catch ex As OleDb.OleDbException
            'a) just after a search A5B (or S-C) has been open a while and then goes to do a search (on an seems to be only fairly larger jobs), it fails 
            'and reports a problem with ReadMemory???? or Read Memory?????  It appears that the Access database or something is reporting a memory problem???  
            'This only happens intermittently, and if you simply do the same search again immediately, it seems to work that time pretty much every time.  
            'Unclear why this is the case
            'you can get this issue as well from joining fields which are too large for access to handle

            If ex.ErrorCode = -2147217833 Then
                'code is ambigious but due to exceeding 255 characters
                threadManager.Failed(tInfo, strSearch, "ERROR01")
            Else
                ' Failed receives the SQL text as its result; ThreadComplete shows it in the error
                ' dialog and the support request. The sentinel ERROR01 in the other branch makes
                ' ThreadComplete show a dedicated message instead of the raw one.
                threadManager.Failed(tInfo, strSearch, ex.Message)
            End If
        Catch ex As Exception
            threadManager.Failed(tInfo, strSearch, ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' The stored search is cloned so that adding tree criteria never changes the saved SearchItem.
    ''' Both criteria present: they are wrapped together in a new SQLLogical. Only tree criteria:
    ''' they become the clone's criteria. Only the search's own criteria: the clone keeps them.
    ''' Neither: the clone has no criteria.
    ''' </summary>
    Private Function SearchFromTreeNode(ByVal objSearch As Search, ByVal objNode As TreeNode) As Search
        '------------------------------------------------------------------------------------------------------------------------------------------
        'construct search
        Dim objSearchCriteria As Search.interfaceCriteria = CriteriaFromTreeNode(objNode)
        '------------------------------------------------------------------------------------------------------------------------------------------
        'clone search
        Dim objClone As Search = objSearch.Clone
        '------------------------------------------------------------------------------------------------------------------------------------------
        'add criteria
        If objSearch.Criteria IsNot Nothing Then
            If objSearchCriteria IsNot Nothing Then
                objClone.Criteria = New Search.SQLLogical({objClone.Criteria, objSearchCriteria})
            End If
        Else
            objClone.Criteria = objSearchCriteria
        End If

        Return objClone
    End Function

    ''' <summary>
    ''' Walks from the node upward and stops before the root, so the data-source root is never
    ''' examined. For each OutputItem node whose parent is a SearchResult, it adds one equals
    ''' criterion per output column, pairing column expression with row value, plus that parent
    ''' search's own criteria. A drill-down search is thereby restricted to rows consistent with
    ''' every result row above it. For example, a row ("Fixed", 1) under a search with outputs
    ''' [Service, Region] adds Service = "Fixed" and Region = 1.
    ''' </summary>
    Private Function CriteriaFromTreeNode(ByVal objNode As TreeNode) As Search.interfaceCriteria
        '------------------------------------------------------------------------------------------------------------------------------------------
        'create criteria
        Dim objSearchCriteria As New Search.SQLLogical
        Dim currentNode As TreeNode = objNode
        Do Until currentNode Is Nothing OrElse currentNode.Parent Is Nothing
            If TypeOf currentNode.Tag Is OutputItem Then

                Dim objOutputItem As OutputItem = DirectCast(currentNode.Tag, OutputItem)

                If TypeOf currentNode.Parent.Tag Is SearchResult Then
                    Dim objSR As SearchResult = DirectCast(currentNode.Parent.Tag, SearchResult)
                    ' Values pair with output columns by position, so a row whose value count
                    ' differs from the column count is ignored instead of giving misaligned
                    ' criteria.
                    If objSR.Search IsNot Nothing AndAlso objSR.Search.Output.Count = objOutputItem.Data.Count Then

                        For n1 As Integer = 0 To objOutputItem.Data.Count - 1
                            objSearchCriteria.Children.Add(
                                  New Search.SQLCriteria(objSR.Search.Output(n1),
                                                         Search.SQLCriteria.typCompOperator.equals,
                                                         objOutputItem.Data(n1)))
                        Next

                        ' The parent search's own filter is added too, because the row values
                        ' alone would also match rows that search excluded.
                        If objSR.Search.Criteria IsNot Nothing Then objSearchCriteria.Children.Add(objSR.Search.Criteria)

                    End If
                End If
            End If
            currentNode = currentNode.Parent
        Loop

        ' Returns Nothing rather than an empty logical node, so callers can test for the absence
        ' of criteria and leave the search unchanged.
        If objSearchCriteria.Children.Count = 0 Then
            Return Nothing
        Else
            Return objSearchCriteria
        End If
    End Function

    ''' <summary>
    ''' The list always starts with a label node for the search, followed by one node per item, or
    ''' by a single NullOutputItem node when nothing came back. The result is therefore never empty,
    ''' and the label is always the first child, which is what lets RecCopyBranch print it as the
    ''' header.
    ''' </summary>
    Private Function ConvertDataTableToOutputItems(ByVal dt As DataTable, ByVal objSearch As Search) As List(Of TreeNode)
        Dim lstItems As List(Of OutputItem) = ConstructOutputItemsFromDataTable(dt, objSearch)

        Dim result As New List(Of TreeNode)
        result.Add(New LabelItem(objSearch).ToNode)
        '----------------------------------------------------------------------------------------------------------------------
        If lstItems Is Nothing OrElse lstItems.Count = 0 Then
            result.Add(New NullOutputItem().ToNode)
        Else
            For Each objItem As OutputItem In lstItems
                result.Add(objItem.ToNode)
            Next
        End If

        Return result
    End Function

    ''' <summary>
    ''' One OutputItem per DataRow, with values paired with objSearch.Output by column index. The
    ''' column count must equal the output count; otherwise the list stays empty and the caller
    ''' shows the null node. Custom frequency columns hold text "min|max", which becomes an
    ''' SQLRange; for example "1.5|2.5" gives the range 1.5 to 2.5. Exceptions thrown here propagate
    ''' to RunSearch and are reported through Failed.
    ''' </summary>
    Private Function ConstructOutputItemsFromDataTable(ByVal dt As DataTable, ByVal objSearch As Search) As List(Of OutputItem)

        Dim result As New List(Of OutputItem)
        Dim blnCustomOutputSearch As Boolean = False


        ' The output-count check guarantees objSearch.Output(m1) exists for every column index
        ' used below.
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso objSearch.Output.Count = dt.Columns.Count Then
            For Each objDR As DataRow In dt.Rows
                '----------------------------------------------------------------------------------------------------------------------

                'generate output lists
                Dim lstData As New List(Of Search.interfaceCriteriaValue)

                For m1 As Integer = 0 To dt.Columns.Count - 1 'loop through each column in dt, columns should have corresponding entry in output
                    Select Case objSearch.Output(m1).Type
                        Case Search.typExpression.typCUSTOMFREQRANGE

                            ' A null custom range cannot be split, so it aborts the whole search.
                            ' Text without a "|" fails on splitItem(1) in the same way.
                            If IsDBNull(objDR(m1)) Then Throw New Exception("Empty frequency range")

                            Dim splitItem() As String = Split(objDR(m1).ToString, "|")
                            Dim objSQLRange As New Search.SQLRange(CDbl(splitItem(0)), CDbl(splitItem(1)), Search.typExpression.typNumeric)

                            If objSQLRange IsNot Nothing Then
                                lstData.Add(objSQLRange)
                            End If

                        Case Search.typExpression.typCUSTOMFREQRANGEMERGE,
                         Search.typExpression.typCUSTOMFREQBAND
                            ' Set only while rows exist, so the transform step runs only when
                            ' there is data to transform.
                            blnCustomOutputSearch = True

                            If IsDBNull(objDR(m1)) Then Throw New Exception("Empty frequency range")

                            Dim splitItem() As String = Split(objDR(m1).ToString, "|")
                            Dim objSQLRange As New Search.SQLRange(CDbl(splitItem(0)), CDbl(splitItem(1)), Search.typExpression.typNumeric)

                            If objSQLRange IsNot Nothing Then
                                lstData.Add(objSQLRange)
                            End If

                        Case Else

                            Dim objInterfaceCriteriaValue As Search.SQLValue
                            If IsDBNull(objDR(m1)) Then
                                ' A database null becomes a value holding Nothing instead of being
                                ' skipped, so every row keeps one value per output column and
                                ' positions stay aligned.
                                objInterfaceCriteriaValue = New Search.SQLValue(Nothing, objSearch.Output(m1).Type)
                            Else
                                objInterfaceCriteriaValue = New Search.SQLValue(objDR(m1), objSearch.Output(m1).Type)
                            End If

                            If objInterfaceCriteriaValue IsNot Nothing Then
                                lstData.Add(objInterfaceCriteriaValue)
                            End If
                    End Select
                Next
                '----------------------------------------------------------------------------------------------------------------------
                'add row
                Dim objOutputItem As New OutputItem()
                objOutputItem.Data = lstData

                result.Add(objOutputItem)

            Next
        End If
        '---------------------------------------------------------------------------------------------------------------------------------
        If blnCustomOutputSearch Then
            'custom transformation
            result = TransformCustomOutputItems(objSearch, result)
            '---------------------------------------------------------------------------------------------------------------------------------
        End If

        ' Sorting uses OutputItem's own comparison and runs after any transform, so band or merged
        ' rows are ordered too.
        result.Sort()

        Return result
    End Function

    ''' <summary>
    ''' With several band columns, or several merge columns, only the lowest-index column of each
    ''' kind is transformed. The others are removed before the transform and re-inserted afterwards
    ''' as clones of that column's value, so all columns of one kind end up with identical values.
    ''' For example, outputs [Text, BAND, BAND] give band indexes [1, 2]: column 2 is removed,
    ''' column 1 is split into bands, then column 2 is re-inserted as a copy of column 1.
    ''' </summary>
    Private Function TransformCustomOutputItems(ByVal objSearch As Search, ByVal lstINPUT As List(Of OutputItem)) As List(Of OutputItem)
        'clone input list
        Dim lstOutput As List(Of OutputItem) = CloneOutputItemList(lstINPUT)
        '-----------------------------------------------------------------------------------------------------------------------------------------------------

        'merge frequencies
        'populate band frequencies
        Dim blnMergeCustomOutput As Boolean = False

        Dim lstBandIndexes As New List(Of Integer)
        Dim lstRangeIndexes As New List(Of Integer)

        ' Plain range columns (typCUSTOMFREQRANGE) are left as read; only merge and band columns
        ' are collected here.
        For n1 As Integer = 0 To objSearch.Output.Count - 1
            Select Case objSearch.Output(n1).Type
                Case Search.typExpression.typCUSTOMFREQRANGE

                Case Search.typExpression.typCUSTOMFREQRANGEMERGE
                    'merge contiguous frequencies range customization
                    lstRangeIndexes.Add(n1)

                Case Search.typExpression.typCUSTOMFREQBAND
                    'merge to frequency band customization
                    lstBandIndexes.Add(n1)
                    blnMergeCustomOutput = True
            End Select
        Next
        'get list of output items minus customizations
        Dim lstOutputTemp As List(Of OutputItem) = CloneOutputItemList(lstOutput)

        ' Columns are removed from the highest index down, so each removal leaves the lower
        ' indexes, including the first column of each kind, where they were.
        For n1 As Integer = objSearch.Output.Count - 1 To 0 Step -1
            'if more than one customization and this isnt the last customization column
            If lstBandIndexes.Count > 1 AndAlso lstBandIndexes.Contains(n1) AndAlso lstBandIndexes(0) <> n1 Then
                For Each objOutputItem As OutputItem In lstOutputTemp
                    objOutputItem.Data.Remove(objOutputItem.Data(n1))
                Next
            End If

            'if more than one customization and this isnt the last customization column
            If lstRangeIndexes.Count > 1 AndAlso lstRangeIndexes.Contains(n1) AndAlso lstRangeIndexes(0) <> n1 Then

                For Each objOutputItem As OutputItem In lstOutputTemp
                    objOutputItem.Data.Remove(objOutputItem.Data(n1))
                Next
            End If
        Next
        '-----------------------------------------------------------------------------------------------------------------------------------------------------
        'perform band breakdown customization
        If lstBandIndexes.Count > 0 Then
            ' The band split replaces the working list completely. Rows with no range in the band
            ' column, or whose range matches no band, are dropped.
            lstOutput.Clear()
            lstOutput.AddRange(TransformOutputFreqBand(lstBandIndexes(0), lstOutputTemp))
        End If
        '-----------------------------------------------------------------------------------------------------------------------------------------------------
        'perform range merge customization
        If lstRangeIndexes.Count > 0 Then
            ' The merge runs on the band-split rows, so a search with both kinds bands first and
            ' then merges ranges. Without a band column it runs on the rows with the extra range
            ' columns removed.
            If lstBandIndexes.Count > 0 Then lstOutputTemp = CloneOutputItemList(lstOutput)
            lstOutput.Clear()
            ' Each merged range becomes its own row, inserted at the first merge column index.
            lstOutput.AddRange(TransformOutputFreqMerged(lstRangeIndexes(0), lstOutputTemp))
        End If
        '-----------------------------------------------------------------------------------------------------------------------------------------------------

        For n1 As Integer = 0 To objSearch.Output.Count - 1
            'duplicate values
            'if more than one customization and this isnt the last customization column
            If lstBandIndexes.Count > 1 AndAlso lstBandIndexes.Contains(n1) AndAlso lstBandIndexes(0) <> n1 Then

                For Each objOutputItem As OutputItem In lstOutput
                    Dim objCritVal As Search.interfaceCriteriaValue = objOutputItem.Data(lstBandIndexes(0)).Clone
                    objOutputItem.Data.Insert(n1, objCritVal)
                Next
            End If

            'if more than one customization and this isnt the last customization column
            If lstRangeIndexes.Count > 1 AndAlso lstRangeIndexes.Contains(n1) AndAlso lstRangeIndexes(0) <> n1 Then

                For Each objOutputItem As OutputItem In lstOutput
                    Dim objCritVal As Search.interfaceCriteriaValue = objOutputItem.Data(lstRangeIndexes(0)).Clone
                    objOutputItem.Data.Insert(n1, objCritVal)
                Next
            End If
        Next

        '-----------------------------------------------------------------------------------------------------------------------------------------------------
        If blnMergeCustomOutput Then
            ' Duplicates are removed only when a band column exists, because different ranges
            ' falling in the same band give rows that are otherwise equal. Equality is decided by
            ' OutputItem.Equals.
            Return RemoveDuplicates(Of OutputItem)(lstOutput)
        Else
            Return lstOutput
        End If

    End Function

    ''' <summary>
    ''' Keeps the first occurrence of each value and preserves order. It uses List.Contains, so
    ''' equality is T's Equals and the cost grows with the square of the list length.
    ''' </summary>
    Private Function RemoveDuplicates(Of T)(ByVal lst As List(Of T)) As List(Of T)
        Dim result As New List(Of T)

        For Each obj As T In lst
            If Not result.Contains(obj) Then
                result.Add(obj)
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' For each row, the range in colIndex is passed to Options.FreqBands.RetrieveBands as a
    ''' Frequency of type Hz. One clone of the row is emitted per returned band, with that column
    ''' replaced by a band value. A range spanning two bands gives two rows that differ only in that
    ''' column. Rows without a range there, or with no matching band, produce nothing.
    ''' </summary>
    Private Function TransformOutputFreqBand(ByVal colIndex As Integer, ByVal lst As List(Of OutputItem)) As List(Of OutputItem)

        Dim result As New List(Of OutputItem)

        For Each objOutputItem As OutputItem In lst
            If TypeOf objOutputItem.Data(colIndex) Is Search.SQLRange Then

                Dim objSQLRange As Search.SQLRange = DirectCast(objOutputItem.Data(colIndex), Search.SQLRange)

                Dim lstBands As List(Of FrequencyBands.Band) = Options.FreqBands.RetrieveBands(New Frequency(objSQLRange.ValueMin.ToString, objSQLRange.ValueMax.ToString, Frequency.enumType.Hz))

                If lstBands.Count <> 0 Then

                    For n1 As Integer = 0 To lstBands.Count - 1
                        Dim objOutputItemClone As OutputItem = DirectCast(objOutputItem.Clone, OutputItem)
                        objOutputItemClone.Data(colIndex) = New Search.SQLValue(lstBands(n1), Search.typExpression.typCUSTOMFREQBAND)
                        result.Add(objOutputItemClone)
                    Next
                End If
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Groups rows by every column except colIndex, collects each group's ranges, merges them
    ''' through Frequencies using Options.FreqIgnoreGap, and emits one row per merged range. For
    ''' example, rows (Fixed, 100-110), (Fixed, 110-120) and (Mobile, 100-110) form two groups; the
    ''' Fixed ranges come out as one row if Frequencies joins them. Groups appear in the order of
    ''' their first row.
    ''' </summary>
    Private Function TransformOutputFreqMerged(ByVal colIndex As Integer, ByVal lst As List(Of OutputItem)) As List(Of OutputItem)
        Dim result As New List(Of OutputItem)

        '1) remove value column
        Dim lstOutputItemUnique As List(Of OutputItem) = CloneOutputItemList(lst)

        For Each objOutputItemUnique As OutputItem In lstOutputItemUnique
            ' With the value column removed, rows that differ only in their range become equal, so
            ' removing duplicates leaves one key per group.
            objOutputItemUnique.Data.Remove(objOutputItemUnique.Data(colIndex))
        Next
        '2) remove duplicates
        lstOutputItemUnique = RemoveDuplicates(Of OutputItem)(lstOutputItemUnique)
        '3) for each unique output item see if it finds an equivalent item (minus the value column)
        '        perform frequency merge
        'send the new frequencies for merging

        'if equivalent one is found send it for merging
        For Each objOutputItemUnique As OutputItem In lstOutputItemUnique
            ' Each unique key rescans the whole input, cloning each row to compare it without the
            ' value column, so the cost is keys times rows.
            Dim lstFrequencies As New List(Of Frequency)
            'find items with the same variables
            For Each objOutputItem As OutputItem In lst
                'get original
                Dim objOutputItemClone As OutputItem = DirectCast(objOutputItem.Clone, OutputItem)
                'remove value item
                objOutputItemClone.Data.Remove(objOutputItemClone.Data(colIndex))
                '---------------------------------------------
                'compare minus value column
                If objOutputItemClone.Equals(objOutputItemUnique) Then
                    'if equivalent
                    If TypeOf objOutputItem.Data(colIndex) Is Search.SQLRange Then
                        Dim objSQLRange As Search.SQLRange = DirectCast(objOutputItem.Data(colIndex), Search.SQLRange)
                        lstFrequencies.Add(New Frequency(objSQLRange.ValueMin.ToString, objSQLRange.ValueMax.ToString, Frequency.enumType.Hz))
                    End If
                End If
                '---------------------------------------------
            Next
            'perform frequency merge
            Dim objFreqs As New Frequencies(lstFrequencies, True, Options.FreqIgnoreGap)
            '-------------------------------------------------------------
            'loop through and create output item for each merged row
            For Each objFreq As Frequency In objFreqs.Data
                Dim objOutputItemClone As OutputItem = DirectCast(objOutputItemUnique.Clone, OutputItem)
                ' The merged range's bounds are read back in MHz from the Frequency built from the
                ' Hz input values.
                Dim objSQLRange As New Search.SQLRange(objFreq(Frequency.enumType.MHz), objFreq.Maximum(Frequency.enumType.MHz), Search.typExpression.typNumeric)
                objOutputItemClone.Data.Insert(colIndex, objSQLRange)
                result.Add(objOutputItemClone)
            Next
            '-------------------------------------------------------------
        Next


        Return result
    End Function

    ''' <summary>
    ''' Clones each item through OutputItem.Clone into a new list. The transforms above remove and
    ''' insert entries in these clones' Data lists instead of working on their input lists directly.
    ''' </summary>
    Private Function CloneOutputItemList(ByVal lst As List(Of OutputItem)) As List(Of OutputItem)
        Dim lstOutputClone As New List(Of OutputItem)

        For Each objOutputItem As OutputItem In lst
            lstOutputClone.Add(DirectCast(objOutputItem.Clone, OutputItem))
        Next

        Return lstOutputClone
    End Function
    '---------------------------------------------------------------------------------------------------------------------------------
    'threading

    Private Function StartSearch(ByVal node As TreeNode, ByVal objSearch As Search, ByVal newNode As TreeNode, ByVal tInfo As Threading.ThreadInfo) As SearchResult
        ' Runs on the UI thread when the first progress report carries a node. It stamps the start
        ' time, the search and the thread info on the target's SearchResult, then replaces the
        ' children with the placeholder. The old children survive only in the RunSearchStructure
        ' snapshot.
        Dim objSearchResult As SearchResult = DirectCast(node.Tag, SearchResult)
        objSearchResult.startTime = DateAndTime.Now
        objSearchResult.Search = objSearch
        objSearchResult.tInfo = tInfo

        node.Nodes.Clear()
        node.Nodes.Add(newNode)
        node.Expand()
        Return objSearchResult
    End Function

    ''' <summary>
    ''' Restores the node from the snapshot taken when the search was queued: its tag, its children
    ''' rebuilt from the TreeNodeData, and its expanded state. Used after both a cancel and an
    ''' error.
    ''' </summary>
    Private Function CancelSearch(ByVal node As TreeNode, ByVal oldNodeData As TreeNodeData) As SearchResult
        oldNodeData.ToNode()
        node.Tag = oldNodeData.Tag

        node.Nodes.Clear()

        ' BeginUpdate and EndUpdate wrap the rebuild so the tree redraws once instead of once per
        ' restored child.
        node.TreeView.BeginUpdate()
        If oldNodeData.Nodes IsNot Nothing AndAlso oldNodeData.Nodes.Count > 0 Then
            For Each oldChild As TreeNodeData In oldNodeData.Nodes
                node.Nodes.Add(oldChild.ToNode)
            Next

            If oldNodeData.Expanded Then node.Expand()
        End If
        node.TreeView.EndUpdate()

        Return DirectCast(node.Tag, SearchResult)
    End Function

    ''' <summary>
    ''' Runs on the UI thread after a successful search. It records the end time, clears dictSort,
    ''' bumps the counter and last-run time on the SearchItem, swaps the placeholder for the result
    ''' nodes, and takes the image keys from the node's TreeItem tag. It ends with
    ''' UpdateButtonsOutput because the node now has children, which enables Export and Clear.
    ''' </summary>
    Private Function CompleteSearch(ByVal input As RunSearchStructure, ByVal result As List(Of TreeNode)) As SearchResult
        Dim objSearchResult As SearchResult = DirectCast(input.objNode.Tag, SearchResult)
        objSearchResult.endTime = DateAndTime.Now
        objSearchResult.dictSort = Nothing
        input.objSearch.counter += 1
        input.objSearch.lastRun = DateAndTime.Now

        input.objNode.Nodes.Clear()

        input.objNode.TreeView.BeginUpdate()
        input.objNode.ImageKey = CType(input.objNode.Tag, TreeItem).ImageKey
        input.objNode.SelectedImageKey = CType(input.objNode.Tag, TreeItem).SelectedImageKey
        input.objNode.Nodes.AddRange(result.ToArray)
        input.objNode.Expand()
        input.objNode.TreeView.EndUpdate()

        UpdateButtonsOutput()

        Return objSearchResult
    End Function

    ''' <summary>
    ''' Unfiltered summary. It first fetches freq_min and freq_max of the rows matching the node's
    ''' criteria and gathers them into Frequencies. For each resulting range it queries allocations
    ''' overlapping that range, without the node's criteria, so the summary shows everything
    ''' allocated across the spanned frequencies. Notes are fetched only for ranges with at least
    ''' one allocation. The HTML is written to a generated file and opened, or a message is shown
    ''' when nothing was produced.
    ''' </summary>
    Private Sub PerformSearchAndPopulateHtml(ByVal objDS As DataSourceItem, ByVal objCriteria As Search.interfaceCriteria)

        Dim objDT As DataTable = Database.AccessDatabase.PerformQuery(ConstructSNSSearch(objCriteria).ToSQL(SCHEMA), objDS.Data.ToArray)

        Dim lstFrequencies As New List(Of Frequency)
        For Each objDR As DataRow In objDT.Rows
            ' Field of Nullable(Of Double) turns database nulls into empty values, and rows
            ' missing either bound are skipped.
            Dim objFreqMin As Nullable(Of Double) = objDR.Field(Of Nullable(Of Double))("freq_min")
            Dim objFreqMax As Nullable(Of Double) = objDR.Field(Of Nullable(Of Double))("freq_max")

            If objFreqMin.HasValue AndAlso objFreqMax.HasValue Then
                lstFrequencies.Add(New Frequency(objFreqMin.Value.ToString, objFreqMax.Value.ToString, Frequency.enumType.Hz))
            End If
        Next

        ' The same Frequencies class used in TransformOutputFreqMerged. Its resulting ranges each
        ' drive one round of three queries below.
        Dim objFreqs As New Frequencies(lstFrequencies, True)

        Dim allocDT As New DataTable
        Dim noteDT As New DataTable
        Dim noteServicesDT As New DataTable

        For Each objFreq As Frequency In objFreqs.Data
            'get alloc table
            Dim objTempAllocDT As DataTable = Database.AccessDatabase.PerformQuery(ConstructSearchStep1(objFreq, objCriteria).ToSQL(SCHEMA), objDS.Data.ToArray)

            If objTempAllocDT.Rows.Count > 0 Then
                ' Merge appends the rows of each range's result into one table per kind, ready for
                ' a single HTML pass.
                allocDT.Merge(objTempAllocDT)

                'get notes associated directly with that freq
                Dim objTempNoteDT As DataTable = Database.AccessDatabase.PerformQuery(ConstructSearchStep2(objFreq, objCriteria).ToSQL(SCHEMA), objDS.Data.ToArray)
                If objTempNoteDT.Rows.Count > 0 Then noteDT.Merge(objTempNoteDT)

                'get notes associated with the service that occupy that freq
                Dim objTempNoteServicesDT As DataTable = Database.AccessDatabase.PerformQuery(ConstructSearchStep3(objFreq, objCriteria).ToSQL(SCHEMA), objDS.Data.ToArray)
                If objTempNoteServicesDT.Rows.Count > 0 Then noteServicesDT.Merge(objTempNoteServicesDT)
            End If
        Next


        ' Each accumulated table is re-sorted through SortDataTable before rendering. The order of
        ' allocation rows decides the order in which services are added to each cell.
        allocDT = Database.AccessDatabase.SortDataTable(allocDT, "")
        noteDT = Database.AccessDatabase.SortDataTable(noteDT, "")
        noteServicesDT = Database.AccessDatabase.SortDataTable(noteServicesDT, "")

        ' Lookups of service and note names use the first database of the data source.
        Dim strHTML As String = ConstructHTMLFromDT(objDS.Data(0), allocDT, noteDT, noteServicesDT)

        If strHTML <> "" Then
            Dim objFile As IO.FileInfo = FileOperations.ConstructOutputFileName("Summary", "html")
            Using objStreamWriter As New IO.StreamWriter(objFile.FullName)
                objStreamWriter.Write(strHTML)
            End Using

            OpenLink(objFile.FullName)
        Else
            MessageBox(Me, "PerformSearchAndPopulateHTML", "No Output Generated", frmMessage.enumMessage.typExclamation, "No output generated. Please ensure you are not trying to perform a summary from note text.", "OK", "", "", "", False)
        End If


    End Sub

    ''' <summary>
    ''' Only the two bounds are selected. PerformSearchAndPopulateHtml reads the columns back by the
    ''' names freq_min and freq_max, so these expressions must keep producing those columns.
    ''' </summary>
    Private Function ConstructSNSSearch(ByVal curCriteria As Search.interfaceCriteria) As Search
        Dim objNewSearch As New Search

        objNewSearch.Output.Add(New Search.SQLExpression("freq_min", "[freq].[freq_min]", Search.typExpression.typNumeric))
        objNewSearch.Output.Add(New Search.SQLExpression("freq_max", "[freq].[freq_max]", Search.typExpression.typNumeric))
        objNewSearch.Criteria = curCriteria

        Return objNewSearch
    End Function

    ''' <summary>
    ''' Builds an overlap test in MHz: the row's maximum above the range start AND the row's minimum
    ''' below the range end. Both comparisons are strict, so rows that only touch an end are
    ''' excluded. For the range 100-200, a row 50-100 is out (100 &gt; 100 is false), a row 150-300
    ''' is in, and a row 200-250 is out.
    ''' </summary>
    Private Function FreqToCriteria(ByVal freq As Frequency) As Search.SQLLogical
        Dim objMainCriteria As New Search.SQLLogical
        objMainCriteria.Type = Search.SQLLogical.typLogical.typAND
        '----------------------------------------------------------------------------------------
        'add freq min criteria
        Dim objMinCriteria As New Search.SQLCriteria
        objMinCriteria.ExpressionA = New Search.SQLExpression("Frequency Maximum (MHz)", "[freq].[freq_max]", Search.typExpression.typNumeric) 'was freq_min
        objMinCriteria.typOperator = Search.SQLCriteria.typCompOperator.greaterthan
        Dim objFreqMin As New Search.SQLValue(freq(Frequency.enumType.MHz), Search.typExpression.typNumeric)
        objMinCriteria.ExpressionB = objFreqMin
        '----------------------------------------------------------------------------------------
        'add freq max criteria
        Dim objMaxCriteria As New Search.SQLCriteria
        objMaxCriteria.ExpressionA = New Search.SQLExpression("Frequency Minimum (MHz)", "[freq].[freq_min]", Search.typExpression.typNumeric) 'was freq_max
        objMaxCriteria.typOperator = Search.SQLCriteria.typCompOperator.lessthan
        Dim objFreqMax As New Search.SQLValue(freq.Maximum(Frequency.enumType.MHz), Search.typExpression.typNumeric)
        objMaxCriteria.ExpressionB = objFreqMax
        '----------------------------------------------------------------------------------------
        'combine
        objMainCriteria.Children.Add(objMinCriteria)
        objMainCriteria.Children.Add(objMaxCriteria)

        Return objMainCriteria
    End Function

    ''' <summary>
    ''' Allocation rows overlapping the range: region, bounds, service ID and primary flag.
    ''' ConstructHTMLFromDT reads these by their database column names freqregion, freq_min,
    ''' freq_max, alloctypeid and isprimary.
    ''' </summary>
    Private Function ConstructSearchStep1(ByVal freq As Frequency, ByVal curCriteria As Search.interfaceCriteria) As Search
        Dim objNewSearch As New Search

        objNewSearch.Output.Add(New Search.SQLExpression("Region", "[freq].[freqregion]", Search.typExpression.typInteger))
        objNewSearch.Output.Add(New Search.SQLExpression("Freq Start", "[freq].[freq_min]", Search.typExpression.typNumeric))
        objNewSearch.Output.Add(New Search.SQLExpression("Freq Stop", "[freq].[freq_max]", Search.typExpression.typNumeric))
        objNewSearch.Output.Add(New Search.SQLExpression("Service ID", "[freqalloc].[alloctypeid]", Search.typExpression.typInteger))
        objNewSearch.Output.Add(New Search.SQLExpression("Is Primary", "[freqalloc].[isprimary]", Search.typExpression.typBoolean))
        objNewSearch.Criteria = FreqToCriteria(freq)

        Return objNewSearch
    End Function

    ''' <summary>
    ''' Notes attached at frequency level (isfreqlevel True) in the range, which ConstructHTMLFromDT
    ''' places on the cell itself.
    ''' </summary>
    Private Function ConstructSearchStep2(ByVal freq As Frequency, ByVal curCriteria As Search.interfaceCriteria) As Search
        Dim objNewSearch As New Search

        objNewSearch.Output.Add(New Search.SQLExpression("Region", "[freq].[freqregion]", Search.typExpression.typInteger))
        objNewSearch.Output.Add(New Search.SQLExpression("Freq Start", "[freq].[freq_min]", Search.typExpression.typNumeric))
        objNewSearch.Output.Add(New Search.SQLExpression("Freq Stop", "[freq].[freq_max]", Search.typExpression.typNumeric))
        objNewSearch.Output.Add(New Search.SQLExpression("Note ID", "[notes].[noteid]", Search.typExpression.typNumeric))

        Dim objSNSAndCriteria As Search.SQLLogical = FreqToCriteria(freq)
        objSNSAndCriteria.Children.Add(
            New Search.SQLCriteria(New Search.SQLExpression("Is Freq Level", "[freqallocnotes].[isfreqlevel]", Search.typExpression.typBoolean),
                                   Search.SQLCriteria.typCompOperator.equals,
                                   New Search.SQLValue(True, Search.typExpression.typBoolean))
            )
        objNewSearch.Criteria = objSNSAndCriteria

        Return objNewSearch
    End Function

    ''' <summary>
    ''' Notes attached to a service (isfreqlevel False). The service ID is included so that
    ''' ConstructHTMLFromDT can hang each note under the matching service in the cell.
    ''' </summary>
    Private Function ConstructSearchStep3(ByVal freq As Frequency, ByVal curCriteria As Search.interfaceCriteria) As Search
        Dim objNewSearch As New Search

        objNewSearch.Output.Add(New Search.SQLExpression("Region", "[freq].[freqregion]", Search.typExpression.typInteger))
        objNewSearch.Output.Add(New Search.SQLExpression("Freq Start", "[freq].[freq_min]", Search.typExpression.typNumeric))
        objNewSearch.Output.Add(New Search.SQLExpression("Freq Stop", "[freq].[freq_max]", Search.typExpression.typNumeric))
        objNewSearch.Output.Add(New Search.SQLExpression("Service ID", "[freqalloc].[alloctypeid]", Search.typExpression.typInteger))
        objNewSearch.Output.Add(New Search.SQLExpression("Note ID", "[notes].[noteid]", Search.typExpression.typNumeric))

        Dim objSNSAndCriteria As Search.SQLLogical = FreqToCriteria(freq)
        objSNSAndCriteria.Children.Add(
            New Search.SQLCriteria(New Search.SQLExpression("Is Freq Level", "[freqallocnotes].[isfreqlevel]", Search.typExpression.typBoolean),
                                   Search.SQLCriteria.typCompOperator.equals,
                                   New Search.SQLValue(False, Search.typExpression.typBoolean))
                                   )
        objNewSearch.Criteria = objSNSAndCriteria

        Return objNewSearch
    End Function

    ''' <summary>
    ''' Filtered summary. All three queries use the node's criteria directly, with no per-range
    ''' splitting, so the grid shows only allocations matching the drill-down. It stops with a
    ''' message when the allocation query returns no rows, before running the note queries.
    ''' </summary>
    Private Sub PerformSearchAndPopulateHtmlFiltered(ByVal objDS As DataSourceItem, ByVal objCriteria As Search.interfaceCriteria)
        'get freq data
        Dim objDT As DataTable = Database.AccessDatabase.PerformQuery(ConstructSearchStep1Filtered(objCriteria).ToSQL(SCHEMA), objDS.Data.ToArray)

        If objDT.Rows.Count = 0 Then
            MessageBox(Me, "PerformSearchAndPopulateHTMLFiltered", "No Output Generated", frmMessage.enumMessage.typExclamation, "No output generated. Please ensure you are not trying to perform a summary from note text.", "OK", "", "", "", False)
        Else

            'get notes associated directly with that freq
            Dim objDT2 As DataTable = Database.AccessDatabase.PerformQuery(ConstructSearchStep2Filtered(objCriteria).ToSQL(SCHEMA), objDS.Data.ToArray)
            'get notes associated with the service that occupy that freq
            Dim objDT3 As DataTable = Database.AccessDatabase.PerformQuery(ConstructSearchStep3Filtered(objCriteria).ToSQL(SCHEMA), objDS.Data.ToArray)

            'construct html
            Dim strHTML As String = ConstructHTMLFromDT(objDS.Data(0), objDT, objDT2, objDT3)

            If strHTML <> "" Then
                'write output
                Dim objFile As IO.FileInfo = ConstructOutputFileName("Summary", "html")
                Using objStreamWriter As New IO.StreamWriter(objFile.FullName)
                    objStreamWriter.Write(strHTML)
                End Using
                'open output
                OpenLink(objFile.FullName)
            Else
                MessageBox(Me, "PerformSearchAndPopulateHTMLFiltered", "No Output Generated", frmMessage.enumMessage.typExclamation, "No output generated. Please ensure you are not trying to perform a summary from note text.", "OK", "", "", "", False)
            End If
        End If



    End Sub

    ''' <summary>
    ''' Same columns as ConstructSearchStep1, but filtered by the node criteria instead of a
    ''' frequency range. Passing Nothing leaves the search without criteria.
    ''' </summary>
    Private Function ConstructSearchStep1Filtered(ByVal curCriteria As Search.interfaceCriteria) As Search
        Dim objNewSearch As New Search

        objNewSearch.Output.Add(New Search.SQLExpression("Region", "[freq].[freqregion]", Search.typExpression.typInteger))
        objNewSearch.Output.Add(New Search.SQLExpression("Freq Start", "[freq].[freq_min]", Search.typExpression.typNumeric))
        objNewSearch.Output.Add(New Search.SQLExpression("Freq Stop", "[freq].[freq_max]", Search.typExpression.typNumeric))
        objNewSearch.Output.Add(New Search.SQLExpression("Service ID", "[freqalloc].[alloctypeid]", Search.typExpression.typInteger))
        objNewSearch.Output.Add(New Search.SQLExpression("Is Primary", "[freqalloc].[isprimary]", Search.typExpression.typBoolean))
        objNewSearch.Criteria = curCriteria

        Return objNewSearch
    End Function

    ''' <summary>
    ''' With no node criteria, only the frequency-level condition applies. Otherwise a clone of the
    ''' criteria is combined with that condition, so the caller's criteria object is not placed
    ''' inside this search.
    ''' </summary>
    Private Function ConstructSearchStep2Filtered(ByVal curCriteria As Search.interfaceCriteria) As Search
        Dim objNewSearch As New Search

        objNewSearch.Output.Add(New Search.SQLExpression("Region", "[freq].[freqregion]", Search.typExpression.typInteger))
        objNewSearch.Output.Add(New Search.SQLExpression("Freq Start", "[freq].[freq_min]", Search.typExpression.typNumeric))
        objNewSearch.Output.Add(New Search.SQLExpression("Freq Stop", "[freq].[freq_max]", Search.typExpression.typNumeric))
        objNewSearch.Output.Add(New Search.SQLExpression("Note ID", "[notes].[noteid]", Search.typExpression.typNumeric))

        If curCriteria Is Nothing Then
            objNewSearch.Criteria =
                New Search.SQLCriteria(
                    New Search.SQLExpression("Is Freq Level", "[freqallocnotes].[isfreqlevel]", Search.typExpression.typBoolean),
                    Search.SQLCriteria.typCompOperator.equals,
                    New Search.SQLValue(True, Search.typExpression.typBoolean))
        Else

            objNewSearch.Criteria =
                New Search.SQLLogical({curCriteria.Clone,
                    New Search.SQLCriteria(
                        New Search.SQLExpression("Is Freq Level", "[freqallocnotes].[isfreqlevel]", Search.typExpression.typBoolean),
                        Search.SQLCriteria.typCompOperator.equals,
                        New Search.SQLValue(True, Search.typExpression.typBoolean))
                               })

        End If

        Return objNewSearch
    End Function

    ''' <summary>
    ''' Same as ConstructSearchStep2Filtered but for service-level notes (isfreqlevel False), with
    ''' the service ID added for matching in the grid.
    ''' </summary>
    Private Function ConstructSearchStep3Filtered(ByVal curCriteria As Search.interfaceCriteria) As Search
        Dim objNewSearch As New Search

        objNewSearch.Output.Add(New Search.SQLExpression("Region", "[freq].[freqregion]", Search.typExpression.typInteger))
        objNewSearch.Output.Add(New Search.SQLExpression("Freq Start", "[freq].[freq_min]", Search.typExpression.typNumeric))
        objNewSearch.Output.Add(New Search.SQLExpression("Freq Stop", "[freq].[freq_max]", Search.typExpression.typNumeric))
        objNewSearch.Output.Add(New Search.SQLExpression("Service ID", "[freqalloc].[alloctypeid]", Search.typExpression.typInteger))
        objNewSearch.Output.Add(New Search.SQLExpression("Note ID", "[notes].[noteid]", Search.typExpression.typNumeric))

        If curCriteria Is Nothing Then
            objNewSearch.Criteria =
                New Search.SQLCriteria(
                    New Search.SQLExpression("Is Freq Level", "[freqallocnotes].[isfreqlevel]", Search.typExpression.typBoolean),
                    Search.SQLCriteria.typCompOperator.equals,
                    New Search.SQLValue(False, Search.typExpression.typBoolean))
        Else

            objNewSearch.Criteria =
                New Search.SQLLogical({curCriteria.Clone,
                    New Search.SQLCriteria(
                        New Search.SQLExpression("Is Freq Level", "[freqallocnotes].[isfreqlevel]", Search.typExpression.typBoolean),
                        Search.SQLCriteria.typCompOperator.equals,
                        New Search.SQLValue(False, Search.typExpression.typBoolean))
                               })
        End If

        Return objNewSearch

    End Function

    ''' <summary>
    ''' The grid's row boundaries are every distinct freq_min and freq_max in DT1, sorted; slice y
    ''' runs from boundary y to y+1. For example, region 1 with 100-200 (A) and 200-300 (B), and
    ''' region 2 with 100-300 (C), give boundaries [100, 200, 300]. Row 0 shows A, and C with
    ''' rowspan 2; row 1 shows only B, because region 2's slice 1 lies inside C.
    ''' </summary>
    Private Function ConstructHTMLFromDT(ByVal objDB As Database.AccessDatabase, ByVal DT1 As DataTable, ByVal DT2 As DataTable, ByVal DT3 As DataTable) As String
        '-------------------------------------------------------------------------------------------------------------------------------------------------
        'Purpose:   creates an html from a datatable using two similar searches as input. Primarily used so that users to print a general summary from a search.
        'Inputs:    DT1 - Datatable for alloc. table containing alloc. information from a large-area search of 'alias' alloc. table on database
        '           DT2 - Datatable for snsoverview table containing notes information from a large-area search of notes-alloc. join table on Access data
        '           DT3 - Datatable for service-note data from a large-area search of service-note data on Access database

        'Returns:   html code in string format, empty if there is nothing to output
        '-------------------------------------------------------------------------------------------------------------------------------------------------

        'code to generate basic summary from search
        Dim objServices As New AccessDatabase.LookupTable("alloctypes", objDB)
        ' Lookup tables map service and note IDs to their names and note texts. Each lookup throws
        ' if the ID is absent, which would abort the summary.
        Dim objNotes As New AccessDatabase.LookupTable("notes", objDB)

        ' The style block lays out two fixed half-width panes, grid on the left and notes on the
        ' right. The script highlights a note block on the right when its link in the grid is
        ' hovered.
        Dim strHTML As String = "<!DOCTYPE html><html><head>"
        strHTML &= "<style type='text/css'>"
        strHTML &= "p {font-family: 'Verdana'; font-size: 11px; margin: 0px;} "
        strHTML &= ".framecontent {position: absolute; top: 0; left: 50%; right: 0; bottom: 0; width: auto; max-width: 50%; height: auto; max-height: 100%; overflow: auto; border: 0px solid red; padding: 5px; margin: 0px;}"
        strHTML &= ".maincontent {position: fixed; top: 0; left: 0; right: 50%; bottom: 0; width: auto; max-width: 50%; height: auto; max-height: 100%; overflow: auto; border: 0px solid red; padding: 5px; margin: 0px;}"
        strHTML &= "table.main {border-collapse: collapse; width: 100%} "
        strHTML &= "table.main {padding: 5px; margin: 0px; vertical-align: top; border: 1px solid darkgray;} "
        strHTML &= "table.main th {padding: 5px; margin: 0px; vertical-align: top; border: 1px solid darkgray;} "
        strHTML &= "table.main td, table#main tr {padding: 0px; margin: 0px; vertical-align: top; border: 1px solid darkgray;} "
        strHTML &= "table.int {padding: 5px; margin: 0px; vertical-align: top; border: 0px solid blue;}"
        strHTML &= "table.int td {padding: 5px; margin: 0px; vertical-align: top; border: 0px solid blue;}"
        strHTML &= "table.int tr {padding: 5px; margin: 0px; vertical-align: top; border: 0px solid blue;}"
        strHTML &= "</style>"

        strHTML &= "<script>"
        strHTML &= "function highlight(id) "
        strHTML &= "{document.getElementById(id).style.backgroundColor = '#FFFFAA';} "
        strHTML &= "function removehighlight(id) "
        strHTML &= "{document.getElementById(id).style.backgroundColor = 'white';} "
        strHTML &= "</script>"

        strHTML &= "</head><body>"
        '--------------------------------------------------------------------------------------------------------------------------------------------------------
        strHTML &= "<div class='maincontent'><div style='zoom: 1;'>"
        strHTML &= "<table><tr><td width='32'><img src='http://www.vendor.example/images/logo_small.png' alt='ZendaDor'/></a></td><td><p>This report was generated using ZendaDor - Free Article 5 Browser</p><p>For more information on ZendaDor please visit our website at <a href='http://www.vendor.example'>http://www.vendor.example</a></td></tr></table>"
        strHTML &= "<table class='main'>"

        ' Sets remove repeated boundaries and regions. Doubles are compared exactly, so 100 and
        ' 100.0000001 become separate slices.
        Dim objFreqs As New HashSet(Of Double)
        Dim objRegions As New HashSet(Of Integer)

        'populate services
        For Each objAllocRow As DataRow In DT1.Rows

            'get values
            Dim freqRegion As Integer = objAllocRow.Field(Of Integer)("freqregion")
            objRegions.Add(freqRegion)

            Dim freqstart As Double = objAllocRow.Field(Of Double)("freq_min")
            objFreqs.Add(freqstart)

            Dim freqstop As Double = objAllocRow.Field(Of Double)("freq_max")
            objFreqs.Add(freqstop)

        Next
        '-------------------------------------------------------------------------------------------------------------------------------------------------------
        'sort itemd
        Dim lstRegions As List(Of Integer) = objRegions.ToList
        ' Regions are sorted so that grid column x is the x-th lowest region. The header row and
        ' the body use the same order.
        lstRegions.Sort()

        Dim lstFrequencies As List(Of Double) = objFreqs.ToList
        lstFrequencies.Sort()
        '-------------------------------------------------------------------------------------------------------------------------------------------------------
        'create output
        Dim objNoteIDs As New HashSet(Of Integer)

        strHTML &= "<tr>"
        'output header row
        For Each freqRegion As Integer In lstRegions
            ' Each region's header cell is fixed at 33% width, and body cells are emitted for the
            ' first three regions only.
            strHTML &= "<th width='33%'><p>Region " & freqRegion.ToString & "</p></th>"
        Next
        strHTML &= "</tr>"

        'create data grid with freqstart
        If lstRegions.Count > 0 AndAlso lstFrequencies.Count > 1 Then
            'for i = 0 to n regions -1
            'for j = 0 to n freq starts -1
            'add cellinfo(0,0) freqstart(0) freq stop(1)

            Dim objCellData(lstRegions.Count - 1, lstFrequencies.Count - 2) As CellData

            'loop through freq regions
            For x1 As Integer = 0 To lstRegions.Count - 1

                ' The cell array has one column per region and one row per slice. With n
                ' boundaries there are n-1 slices, which is why the loops stop at Count - 2.
                Dim curRegion As Integer = lstRegions(x1)

                'loop through freq starts
                For y1 As Integer = 0 To lstFrequencies.Count - 2 'last freq start is actually first freq stop

                    ' Each cell starts with its slice bounds. If an allocation starts here, the
                    ' cell takes that allocation's own bounds instead, so a spanning cell displays
                    ' its full range (C shows 100-300, not 100-200).
                    objCellData(x1, y1) = New CellData
                    objCellData(x1, y1).freq_min = lstFrequencies(y1)
                    objCellData(x1, y1).freq_max = lstFrequencies(y1 + 1)

                    Dim curFreq As Double = lstFrequencies(y1)

                    '  'loop through alloc table row
                    For Each objAllocRow As DataRow In DT1.Rows

                        'get values
                        Dim freqRegion As Integer = objAllocRow.Field(Of Integer)("freqregion")
                        Dim freqstart As Double = objAllocRow.Field(Of Double)("freq_min")
                        Dim freqstop As Double = objAllocRow.Field(Of Double)("freq_max")
                        Dim alloctypeid As Integer = objAllocRow.Field(Of Integer)("alloctypeid")
                        Dim isprimary As Boolean = objAllocRow.Field(Of Boolean)("isprimary")

                        'if freqstart = curfreq add to list
                        If freqRegion = curRegion Then
                            ' Boundaries come from the same table, so exact equality reliably
                            ' finds the allocations starting at this slice.
                            If freqstart = curFreq Then
                                objCellData(x1, y1).freq_min = freqstart
                                objCellData(x1, y1).freq_max = freqstop
                                objCellData(x1, y1).lstServices.Add(New CellData.ServiceData(alloctypeid, isprimary, objServices.LookupFromKey(Of Integer)("alloctypeid", alloctypeid).Item("alloctype").ToString))
                            ElseIf freqstart < curFreq AndAlso freqstop > curFreq Then
                                ' An allocation that started earlier and is still running covers
                                ' this cell. The cell renders nothing, and CalculateRowSpan counts
                                ' it into the span of the cell above.
                                objCellData(x1, y1).blnIsRowSpan = True
                            End If
                        End If


                    Next

                    'get all notes from freqalloc
                    For Each objNoteAlloc As DataRow In DT2.Rows
                        'get values
                        Dim freqRegion As Integer = objNoteAlloc.Field(Of Integer)("freqregion")
                        Dim freqstart As Double = objNoteAlloc.Field(Of Double)("freq_min")
                        Dim freqstop As Double = objNoteAlloc.Field(Of Double)("freq_max")
                        Dim noteid As Integer = objNoteAlloc.Field(Of Integer)("noteid")

                        'if freqstart = curfreq add to list
                        If freqRegion = curRegion AndAlso freqstart = curFreq Then
                            ' Every cell in this region has already been filled by the allocation
                            ' pass above, so this test never creates a second CellData.
                            If objCellData(x1, y1) Is Nothing Then objCellData(x1, y1) = New CellData
                            objCellData(x1, y1).lstNotes.Add(New CellData.NoteData(noteid, objNotes.LookupFromKey(Of Integer)("noteid", noteid).Item("notename").ToString))

                            ' HashSet.Add ignores duplicates anyway, so this collects each note ID
                            ' once for the notes pane.
                            If Not objNoteIDs.Contains(noteid) Then objNoteIDs.Add(noteid)

                        End If


                    Next
                    '--------------------------------------------------------------------------------------------------------------------------------------------------------
                    '  'get all notes from service o f that alloctype
                    For Each objNoteAllocType As DataRow In DT3.Rows
                        'get values
                        Dim freqRegion As Integer = objNoteAllocType.Field(Of Integer)("freqregion")
                        Dim freqstart As Double = objNoteAllocType.Field(Of Double)("freq_min")
                        Dim freqstop As Double = objNoteAllocType.Field(Of Double)("freq_max")
                        Dim alloctypeid As Integer = objNoteAllocType.Field(Of Integer)("alloctypeid")
                        Dim noteid As Integer = objNoteAllocType.Field(Of Integer)("noteid")

                        ' A service-level note is attached only to a service with the same ID in
                        ' this cell. A note whose service is not in the cell is not shown in the
                        ' grid, but its ID is still collected below, so it still appears in the
                        ' notes pane.
                        If freqRegion = curRegion AndAlso freqstart = curFreq Then
                            For Each objService As CellData.ServiceData In objCellData(x1, y1).lstServices
                                If objService.serviceID = alloctypeid Then
                                    objService.lstNotes.Add(New CellData.NoteData(noteid, objNotes.LookupFromKey(Of Integer)("noteid", noteid).Item("notename").ToString))
                                End If
                            Next


                        End If

                        If Not objNoteIDs.Contains(noteid) Then objNoteIDs.Add(noteid)

                    Next

                Next

            Next

            ' Marks cells equal to their left neighbour as covered. Region 0 is compared with 1,
            ' then 0 with 2 only when 0 equals 1; otherwise 1 is compared with 2. If all three are
            ' equal, regions 1 and 2 are marked and region 0 gets colspan 3. Equals compares
            ' services in list order, and sorting happens only while rendering, so the same
            ' services in a different order count as different.
            If lstRegions.Count > 1 Then
                'get columnsspans
                For y2 As Integer = 0 To lstFrequencies.Count - 2
                    If objCellData(0, y2).Equals(objCellData(1, y2)) AndAlso objCellData(0, y2).blnIsRowSpan = objCellData(1, y2).blnIsRowSpan Then
                        objCellData(1, y2).blnIsColSpan = True
                        If lstRegions.Count > 2 Then
                            If objCellData(0, y2).Equals(objCellData(2, y2)) AndAlso objCellData(0, y2).blnIsRowSpan = objCellData(2, y2).blnIsRowSpan Then
                                objCellData(2, y2).blnIsColSpan = True
                            End If
                        End If
                    Else
                        If lstRegions.Count > 2 Then
                            If objCellData(1, y2).Equals(objCellData(2, y2)) AndAlso objCellData(1, y2).blnIsRowSpan = objCellData(2, y2).blnIsRowSpan Then
                                objCellData(2, y2).blnIsColSpan = True
                            End If
                        End If
                    End If
                Next
            End If
            '-------------------------------------------------------------------------
            'create table rows
            If lstRegions.Count > 0 Then
                ' One table row per slice. Covered cells emit no cell at all, because the spanning
                ' cell above or to the left occupies their place.
                For y3 As Integer = 0 To lstFrequencies.Count - 2

                    'row span parent
                    Dim intRowSpanParent As Integer? = CalculateRowSpan(objCellData, 0, y3)
                    ' Region 0 is never marked as column-covered, so this always has a value.
                    Dim intColSpanParent As Integer? = CalculateColSpan(objCellData, 0, y3)


                    ' A row is skipped when region 0's cell is empty and spans every region. That
                    ' happens when no region has anything in the slice, since untouched cells keep
                    ' identical slice bounds and are all equal.
                    If Not objCellData(0, y3).IsEmpty OrElse intColSpanParent.Value <> lstRegions.Count Then
                        strHTML &= "<tr>"

                        'parent col
                        If intRowSpanParent.HasValue AndAlso intColSpanParent.HasValue Then
                            ' A cell is emitted only when it is covered from neither above nor the
                            ' left. Services are sorted first so that primary ones come before
                            ' secondary ones and then by name.
                            objCellData(0, y3).lstServices.Sort()

                            strHTML &= "<td"
                            ' The rowspan and colspan attributes are written only when greater
                            ' than 1.
                            If intRowSpanParent.Value > 1 Then strHTML &= " rowspan='" & intRowSpanParent.Value & "'"
                            If intColSpanParent.Value > 1 Then strHTML &= " colspan='" & intColSpanParent.Value & "'"
                            strHTML &= ">" & objCellData(0, y3).ToHTML
                            strHTML &= "</td>"
                        End If

                        'child 1 col
                        If lstRegions.Count > 1 Then
                            'row span child
                            Dim intRowSpanChild1 As Integer? = CalculateRowSpan(objCellData, 1, y3)
                            Dim intColSpanChild1 As Integer? = CalculateColSpan(objCellData, 1, y3)

                            If intRowSpanChild1.HasValue AndAlso intColSpanChild1.HasValue Then
                                objCellData(1, y3).lstServices.Sort()
                                strHTML &= "<td"
                                If intRowSpanChild1.Value > 1 Then strHTML &= " rowspan='" & intRowSpanChild1.Value & "'"
                                If intColSpanChild1.Value > 1 Then strHTML &= " colspan='" & intColSpanChild1.Value & "'"
                                strHTML &= ">" & objCellData(1, y3).ToHTML
                                strHTML &= "</td>"
                            End If
                        End If

                        'child 2 col
                        If lstRegions.Count > 2 Then
                            'row span other
                            Dim intRowSpanChild2 As Integer? = CalculateRowSpan(objCellData, 2, y3)
                            Dim intColSpanChild2 As Integer? = CalculateColSpan(objCellData, 2, y3)

                            If intRowSpanChild2.HasValue AndAlso intColSpanChild2.HasValue Then
                                objCellData(2, y3).lstServices.Sort()
                                strHTML &= "<td"
                                If intRowSpanChild2.Value > 1 Then strHTML &= " rowspan='" & intRowSpanChild2.Value & "'"
                                strHTML &= ">" & objCellData(2, y3).ToHTML
                                strHTML &= "</td>"
                            End If
                        End If

                        strHTML &= "</tr>"

                    End If
                Next
            End If
            '-------------------------------------------------------------------------


            strHTML &= "</table></div></div>"
            '--------------------------------------------------------------------------------------------------------------------------------------------------------
            'output notes
            strHTML &= "<div class='framecontent'><div style='zoom: 1;'><table class='main'>"
            strHTML &= "<tr><th><p>Notes</p></th></tr>"

            strHTML &= "<tr><td>"
            'output notes table
            strHTML &= "<table class='main'>"

            ' The notes pane lists every collected note ID. Each note's name is looked up by ID,
            ' the notes are sorted, and each note's text is looked up by name.
            If objNoteIDs.Count = 0 Then
                strHTML &= "<table class='int'>"
                strHTML &= "<tr><td><p><b>(none)</b></p></td></tr>"
                strHTML &= "</table>"
            Else
                Dim lstNotes As New List(Of CellData.NoteData)
                For Each objNoteID As Integer In objNoteIDs
                    lstNotes.Add(New CellData.NoteData(objNoteID, objNotes.LookupFromKey(Of Integer)("noteID", objNoteID).Item("notename").ToString))
                Next
                lstNotes.Sort()

                For Each objNote As CellData.NoteData In lstNotes
                    Dim strNoteText As String = objNotes.LookupFromKey(Of String)("notename", objNote.noteName).Item("notetext").ToString

                    ' The block's id (N plus the note name) and the anchor name match the href and
                    ' highlight targets written by NoteData.ToHTML, which is what links grid notes
                    ' to this pane.
                    strHTML &= "<table class='int' id='" & objNote.HTMLID & "'>"
                    strHTML &= "<tr><td><p><b><a name='" & objNote.noteName & "'>" & objNote.noteName & "</a></b></p></td></tr>"
                    strHTML &= "<tr><td><p>" & strNoteText & "</p></td></tr>"
                    strHTML &= "</table>"
                Next

            End If

            strHTML &= "</table>"
            strHTML &= "</div></div>"
            '--------------------------------------------------------------------------------------------------------------------------------------------------------
            strHTML &= "</body></html>"

            Return strHTML
        Else
            ' An empty string means there were no regions or fewer than two boundaries, and the
            ' callers report that no output was generated.
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Returns Nothing for a cell that is itself covered from above. Otherwise it returns 1 plus
    ''' the number of consecutive covered cells below it in the same region. r is the region index
    ''' and f the slice index. For example, row flags [False, True, True, False] with f = 0 give 3.
    ''' </summary>
    Private Function CalculateRowSpan(ByVal data(,) As CellData, ByVal r As Integer, ByVal f As Integer) As Integer?
        'purpose: calculate row span

        If data(r, f).blnIsRowSpan Then Return Nothing

        Dim intCurrent As Integer = f + 1
        Dim intReturn As Integer = 1

        ' GetUpperBound(1) is the last slice index, so the scan stops at the bottom of the grid.
        Do Until data.GetUpperBound(1) < intCurrent OrElse Not data(r, intCurrent).blnIsRowSpan
            intReturn += 1
            intCurrent += 1
        Loop

        Return intReturn

    End Function

    ''' <summary>
    ''' Same scan as CalculateRowSpan but across regions (dimension 0) using the column flags. Only
    ''' regions 1 and 2 are ever flagged, so region 0 always gets a value.
    ''' </summary>
    Private Function CalculateColSpan(ByVal data(,) As CellData, ByVal r As Integer, ByVal f As Integer) As Integer?
        'purpose: calculate col span

        If data(r, f).blnIsColSpan Then Return Nothing

        Dim intCurrent As Integer = r + 1
        Dim intReturn As Integer = 1

        Do Until data.GetUpperBound(0) < intCurrent OrElse Not data(intCurrent, f).blnIsColSpan
            intReturn += 1
            intCurrent += 1
        Loop

        Return intReturn
    End Function

    ''' <summary>
    ''' One grid cell: its displayed bounds, the services starting there, the frequency-level notes,
    ''' and two flags saying whether it is covered by the cell above or the one to the left. Equals
    ''' ignores the flags; callers compare them separately.
    ''' </summary>
    Private Class CellData
        '------------------------------------------------------------------------------------------------------
        'freq data
        Public freq_min As Double = 0
        Public freq_max As Double = 0

        'alloc data primary
        Public Class ServiceData
            Implements IComparable(Of ServiceData)
            '------------------------------------------------------------------------------------------------------
            'service data
            Public serviceID As Integer
            ''' <summary>
            ''' The name comes from the alloctypes lookup. lstNotes holds the service-level notes
            ''' matched by service ID.
            ''' </summary>
            Public serviceName As String
            Public blnPrimary As Boolean = True
            Public lstNotes As New List(Of NoteData)
            '------------------------------------------------------------------------------------------------------
            Public Sub New(ByVal _serviceID As Integer, ByVal _blnPrimary As Boolean, ByVal _serviceName As String)
                serviceID = _serviceID
                blnPrimary = _blnPrimary
                serviceName = _serviceName
            End Sub
            '------------------------------------------------------------------------------------------------------
            Public Overrides Function Equals(ByVal obj As Object) As Boolean
                ' Two services are equal when they have the same ID, the same primary flag and the
                ' same notes in the same order. The name is not compared because it follows from
                ' the ID. Any other object falls back to reference equality.
                If TypeOf obj Is ServiceData Then
                    Dim objOther As ServiceData = CType(obj, ServiceData)
                    If Me.serviceID = objOther.serviceID AndAlso
                        Me.blnPrimary = objOther.blnPrimary AndAlso
                        Me.lstNotes.Count = objOther.lstNotes.Count Then
                        For n1 As Integer = 0 To Me.lstNotes.Count - 1
                            If Not Me.lstNotes(n1).Equals(objOther.lstNotes(n1)) Then
                                Return False
                            End If
                        Next
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return MyBase.Equals(obj)
                End If
            End Function
            '------------------------------------------------------------------------------------------------------
            Public Function ToHTML() As String
                Dim strHTML As String

                ' Primary services are shown in upper case and secondary ones as stored, followed
                ' by their notes as sorted links. For example, a primary service Fixed with notes
                ' 5.2 and 5.10 renders as FIXED followed by the links 5.2 and 5.10.
                If blnPrimary Then
                    strHTML = serviceName.ToUpper
                Else
                    strHTML = serviceName
                End If

                If lstNotes.Count > 0 Then
                    Dim lst As New List(Of String)
                    lstNotes.Sort()
                    For Each objNote As NoteData In lstNotes
                        lst.Add(objNote.ToHTML)
                    Next

                    strHTML &= " " & String.Join(" ", lst.ToArray)
                End If

                Return strHTML
            End Function

            Public Function CompareTo(ByVal other As ServiceData) As Integer Implements IComparable(Of ServiceData).CompareTo
                ' Primary services sort before secondary ones; within each group, names are
                ' compared with String.CompareTo, which is culture-sensitive.
                If Me.blnPrimary And Not other.blnPrimary Then
                    Return -1
                ElseIf Not Me.blnPrimary And other.blnPrimary Then
                    Return 1
                Else
                    Return Me.serviceName.CompareTo(other.serviceName)
                End If
            End Function
        End Class

        'note data
        Public Class NoteData
            Implements IComparable(Of NoteData)

            ''' <summary>
            ''' Equality uses the ID only, while ordering uses the name, so two notes can compare as
            ''' equal in sort order yet differ in Equals.
            ''' </summary>
            Public noteID As Integer
            Public noteName As String

            Public Sub New(ByVal _noteID As Integer, ByVal _noteName As String)
                noteID = _noteID
                noteName = _noteName
            End Sub

            Public Overrides Function Equals(obj As Object) As Boolean
                If TypeOf obj Is NoteData Then
                    Dim noteData As NoteData = CType(obj, NoteData)
                    Return Me.noteID.Equals(noteData.noteID)
                Else
                    Return MyBase.Equals(obj)
                End If
            End Function
            Public Function ToHTML() As String
                ' The href jumps to the named anchor in the notes pane, and the hover handlers
                ' call the page's highlight functions on the block whose id is N plus the name.
                Return "<a href='#" & noteName & "' onmouseover=""highlight('" & HTMLID() & "');"" onmouseout=""removehighlight('" & HTMLID() & "');"">" & noteName & "</a>"
            End Function

            Public Function HTMLID() As String
                Return "N" & noteName
            End Function

            ''' <summary>
            ''' Expects a name with exactly one dot and parses the part after it. If that fails, it
            ''' retries with the last one or the last two characters dropped. For example, 5.12
            ''' gives 12, 5.12A gives 12, 5.12AB gives 12, and 5.1.2 gives Nothing because it has
            ''' three parts.
            ''' </summary>
            Public Shared Function NoteNumber(ByVal strNoteName As String) As Integer?

                Dim lstNoteName As List(Of String) = Split(strNoteName, ".").ToList

                If lstNoteName.Count = 2 Then

                    Dim strNumber As String = lstNoteName(1)
                    Dim intResult As Integer

                    'for cases like 5.12 or 5.12A or 5.12bis
                    If Integer.TryParse(strNumber, intResult) OrElse
                        (
                            strNumber.Length > 1 AndAlso Integer.TryParse(strNumber.Substring(0, strNumber.Length - 1), intResult) OrElse
                            strNumber.Length > 2 AndAlso Integer.TryParse(strNumber.Substring(0, strNumber.Length - 2), intResult)
                        ) Then

                        Return intResult
                    End If
                End If


                Return Nothing
            End Function

            ''' <summary>
            ''' Collects trailing non-digit characters, scanning from the end and stopping at the
            ''' first digit; index 0 is never examined. For example, 5.12A gives A, 5.12AB gives AB
            ''' and 5.12 gives an empty string.
            ''' </summary>
            Public Shared Function NoteLetter(ByVal strNoteName As String) As String
                Dim strNote As String = ""

                For n1 As Integer = strNoteName.Length - 1 To 1 Step -1
                    Dim strLetter As String = strNoteName.Substring(n1, 1)
                    Dim intValue As Integer
                    If Integer.TryParse(strLetter, intValue) Then
                        'letter is a number
                        Exit For
                    Else
                        'is a leter
                        strNote = strLetter & strNote
                    End If
                Next

                Return strNote
            End Function

            ''' <summary>
            ''' Compares by the number after the dot, then by trailing letters. For example, 5.2
            ''' sorts before 5.10 because 2 is less than 10, and 5.12 before 5.12A because an empty
            ''' string sorts first. When either name has no parsable number, the result is 0 and the
            ''' pair counts as equal.
            ''' </summary>
            Public Function CompareTo(ByVal other As NoteData) As Integer Implements IComparable(Of NoteData).CompareTo
                'if same and note
                'compare note number

                Dim myNumber As Integer? = NoteNumber(Me.noteName)
                Dim otherNumber As Integer? = NoteNumber(other.noteName)

                If myNumber.HasValue AndAlso otherNumber.HasValue Then
                    If myNumber.Value = otherNumber.Value Then
                        Dim myletter As String = NoteLetter(Me.noteName)
                        Dim otherLetter As String = NoteLetter(other.noteName)

                        Return myletter.CompareTo(otherLetter)

                    Else
                        Return myNumber.Value.CompareTo(otherNumber.Value)
                    End If
                Else
                    Return 0
                End If


            End Function

        End Class

        'alloc data alternates
        Public lstServices As New List(Of ServiceData)

        'alloc notes
        Public lstNotes As New List(Of NoteData)

        ''' <summary>
        ''' Set while the grid is built; ToHTML renders nothing for a flagged cell, and the span
        ''' calculations count flagged cells.
        ''' </summary>
        Public blnIsRowSpan As Boolean = False
        Public blnIsColSpan As Boolean = False

        ''' <summary>
        ''' Bounds and list counts are compared first, then services and notes element by element in
        ''' list order. Any other object falls back to reference equality.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If TypeOf obj Is CellData Then
                Dim objOther As CellData = CType(obj, CellData)
                If Me.freq_min = objOther.freq_min AndAlso
                    Me.freq_max = objOther.freq_max AndAlso
                    Me.lstServices.Count = objOther.lstServices.Count AndAlso
                    Me.lstNotes.Count = objOther.lstNotes.Count Then

                    For n1 As Integer = 0 To Me.lstServices.Count - 1
                        If Not Me.lstServices(n1).Equals(objOther.lstServices(n1)) Then
                            Return False
                        End If
                    Next

                    For n1 As Integer = 0 To Me.lstNotes.Count - 1
                        If Not Me.lstNotes(n1).Equals(objOther.lstNotes(n1)) Then
                            Return False
                        End If
                    Next

                    Return True
                Else
                    Return False
                End If
            Else
                Return MyBase.Equals(obj)
            End If
        End Function

        ''' <summary>
        ''' A covered cell returns an empty string. An empty cell returns a table holding a
        ''' non-breaking space so the row keeps its height. Any other cell shows its bounds in MHz,
        ''' each service on its own line, then the sorted frequency-level notes as links.
        ''' </summary>
        Public Function ToHTML() As String
            'print service name(if primary bold '-' with spaces between) and associated notes (which in hyperlinks)
            'print notes as hyperlinks

            If blnIsRowSpan OrElse blnIsColSpan Then
                Return ""
            ElseIf IsEmpty() Then
                Return ("<table class='int'>" &
                        "<tr><td><p><b>" & "&nbsp;" & "</b></p></td></tr>" &
                        "</table>")
            Else
                '-----------------------------------------------------------------------------------
                Dim strReturn As String
                strReturn = "<table class='int'>"
                '-----------------------------------------------------------------------------------
                'add freq range
                strReturn &= "<tr><td><p><b>" & freq_min.ToString & " - " & freq_max.ToString & " MHz</b></p></td></tr>"
                '-----------------------------------------------------------------------------------
                'add services and notes
                If lstServices.Count > 0 Then
                    strReturn &= "<tr><td height='100%'><p>"
                    For Each objService As ServiceData In lstServices
                        strReturn &= objService.ToHTML & "<br />"
                    Next
                    strReturn &= "</p></td></tr>"
                End If
                '-----------------------------------------------------------------------------------
                If lstNotes.Count > 0 Then
                    strReturn &= "<tr><td><p>"
                    Dim lst As New List(Of String)

                    lstNotes.Sort()
                    For Each objNote As NoteData In lstNotes
                        lst.Add(objNote.ToHTML)
                    Next
                    strReturn &= " " & String.Join(" ", lst.ToArray)
                    strReturn &= "</p></td></tr>"
                End If
                '-----------------------------------------------------------------------------------
                strReturn &= "</table>"
                '-----------------------------------------------------------------------------------
                Return strReturn
            End If


        End Function

        Public Function IsEmpty() As Boolean
            'returns true if empty (has no services and no notes)
            If Me.lstServices.Count = 0 AndAlso Me.lstNotes.Count = 0 Then
                Return True
            Else
                Return False
            End If
        End Function
    End Class
    '---------------------------------------------------------------------------------------------------------------------------------

    Private Sub frmMain_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Saves the output tree, then the form layout, then the application settings to the config
        ' file. All three are skipped when start-up failed.
        If Not blnCancel Then
            'save treeoutput
            SaveToSerialization(PATH_OUTPUTTREE.FullName, New TreeViewData(treeOutput))
            '--------------------------------------------------------------------------------------

            'save form settings
            APP_SETTINGS.SaveFormSettings(Me, Me.Name, False)
            '--------------------------------------------------------------------------------------
            'save settings
            APP_SETTINGS.Save(CONFIG_APPSETTINGS.FullName)

        End If
    End Sub

    Private Sub frmMain_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Mono still raises Shown on a form closed from Load, when the start was cancelled.
        If blnCancel Then Exit Sub
        ' Restores the saved form layout, then shows the about dialog modally on every successful
        ' start.
        APP_SETTINGS.LoadFormSettings(Me, Me.Name)

        'load about page
        Using objAbout As New frmAbout
            objAbout.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' Start-up order matters: Startup must succeed before anything else runs, and when it fails
    ''' the form closes immediately. Then the schema and image lists are loaded, the four database
    ''' roots are created, and the saved search tree is restored.
    ''' </summary>
    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'get form icon
        Me.Icon = My.Resources.art5_browser
        '--------------------------------------------------------------------------------------
        'run startup
        blnCancel = Not Initialisation.Initialisation.Startup()

        If blnCancel Then
            Me.Close()
            Exit Sub
        End If
        '--------------------------------------------------------------------------------------
        'load schema
        Dim objSchema As Object = Main.LoadFromSerialization(PATH_SCHEMA.FullName)

        ' A missing or different object leaves SCHEMA as Nothing, with no message at this point.
        If TypeOf objSchema Is SQL.Schema Then
            SCHEMA = DirectCast(objSchema, SQL.Schema)
        End If
        '--------------------------------------------------------------------------------------
        'setup images for treeoutput and treesearch
        ilOutput.Images.Add(GetType(OutputItem).FullName, My.Resources.output)
        ilOutput.Images.Add(GetType(NullOutputItem).FullName, My.Resources.delete5)
        ilOutput.Images.Add(GetType(LabelItem).FullName, My.Resources.label)

        Dim objTXTOutput As Image = IconExtraction.Routines.GetDefaultIcon(".txt", IconSize.SmallIcon, False, "").ToBitmap
        Dim objCSVOutput As Image = IconExtraction.Routines.GetDefaultIcon(".csv", IconSize.SmallIcon, False, "").ToBitmap

        toolExportText.Image = objTXTOutput
        mnuExportText.Image = objTXTOutput
        toolExportCSV.Image = objCSVOutput
        mnuExportCSV.Image = objCSVOutput

        ilOutput.Images.Add(GetType(DataSourceItem).FullName, My.Resources.database_art5)

        treeOutput.ImageList = ilOutput
        '--------------------------------------------------------------------------------------
        'setup data sources

        objDataSource12 = New DataSourceItem("Article 5 Database (WRC12)", New Database.AccessDatabase(Main.PATH_DATABASE_12.FullName, "<database password>"), "ART5")
        objDataSource15 = New DataSourceItem("Article 5 Database (WRC15)", New Database.AccessDatabase(Main.PATH_DATABASE_15.FullName, "<database password>"), "ART5")
        objDataSource19 = New DataSourceItem("Article 5 Database (WRC19)", New Database.AccessDatabase(Main.PATH_DATABASE_19.FullName, "<database password>"), "ART5")
        objDataSource23 = New DataSourceItem("Article 5 Database (WRC23)", New Database.AccessDatabase(Main.PATH_DATABASE_23.FullName, "<database password>"), "ART5")


        'load treeoutput data
        treeOutput.Nodes.Clear()

        ' The roots are added in this order and the last is selected, so searches and summaries
        ' target it until the user picks another.
        Dim objNode12 As TreeNode = objDataSource12.ToNode()
        Dim objNode15 As TreeNode = objDataSource15.ToNode()
        Dim objNode19 As TreeNode = objDataSource19.ToNode()
        Dim objNode23 As TreeNode = objDataSource23.ToNode()

        treeOutput.Nodes.Add(objNode12)
        treeOutput.Nodes.Add(objNode15)
        treeOutput.Nodes.Add(objNode19)

        treeOutput.Nodes.Add(objNode23)

        treeOutput.SelectedNode = objNode23
        '--------------------------------------------------------------------------------------
        treeSearch.ClosedFolderImage = GetType(FolderItem).FullName
        treeSearch.OpenFolderImage = "OFOLDER"

        ilSearch.Images.Add(GetType(FolderItem).FullName, My.Resources.folder_closed2)
        ilSearch.Images.Add("OFOLDER", My.Resources.folder_open2)

        ilSearch.Images.Add(GetType(SearchItem).FullName, My.Resources.search)

        treeSearch.ImageList = ilSearch
        '--------------------------------------------------------------------------------------
        'load search tree data
        Dim objTreeView As Object = Main.LoadFromSerialization(PATH_SEARCHTREE.FullName)

        ' The search tree is filled only when the saved file deserializes to TreeViewData;
        ' otherwise it stays empty.
        If TypeOf objTreeView Is TreeViewData Then
            CType(objTreeView, TreeViewData).PopulateTree(treeSearch)
        End If


    End Sub

    Private Sub treeSearch_DoubleClick(sender As Object, e As EventArgs) Handles treeSearch.DoubleClick
        ' A search starts only when a search item is selected in treeSearch and a result node is
        ' selected in treeOutput.
        If treeSearch.SelectedNode IsNot Nothing AndAlso TypeOf treeSearch.SelectedNode.Tag Is SearchItem Then
            'run search if output in treeoutput
            If treeOutput.SelectedNode IsNot Nothing AndAlso TypeOf treeOutput.SelectedNode.Tag Is SearchResult Then
                ' The snapshot inside RunSearchStructure is taken here, before the thread runs.
                ' The key's SEARCH prefix is how the thread handlers recognise search threads, and
                ' the GUID makes each key unique, so parallel searches get separate status
                ' controls.
                Dim tInfo As Threading.ThreadInfo = threadManager.AddThread(
                        New RunSearchStructure(DirectCast(treeSearch.SelectedNode.Tag, SearchItem), treeOutput.SelectedNode),
                        AddressOf RunSearch,
                        "SEARCH|" & Guid.NewGuid.ToString
                    )

                ' Start is called only after the flag is set, so the thread begins with
                ' force-cancel already allowed.
                tInfo.allowforceCancel = True
                tInfo.Start()
            End If
        End If
    End Sub

    Private Sub treeOutput_AfterSelect(sender As Object, e As System.Windows.Forms.TreeViewEventArgs) Handles treeOutput.AfterSelect
        'update buttons
        UpdateButtonsOutput()
    End Sub

    Private Sub treeOutput_MouseUp(sender As Object, e As MouseEventArgs) Handles treeOutput.MouseUp
        If e.Button = MouseButtons.Right Then
            ' A right-click first moves the selection to the node under the pointer, or to Nothing
            ' on empty space, which raises AfterSelect and updates the buttons before the menu
            ' opens.
            treeOutput.SelectedNode = treeOutput.HitTest(e.Location).Node
            context.Show(treeOutput.PointToScreen(e.Location))
        End If
    End Sub

#Region "menus"

    Private Sub mnu_Click(sender As Object, e As EventArgs) Handles mnuFileExit.Click, mnuHelpAbout.Click
        ' Both items share one handler and are told apart by control name.
        Select Case CType(sender, ToolStripMenuItem).Name
            Case mnuFileExit.Name
                Me.Close()
            Case mnuHelpAbout.Name
                'load about page
                Using objAbout As New frmAbout
                    objAbout.ShowDialog(Me)
                End Using
        End Select
    End Sub

    ''' <summary>
    ''' Dispatches first by sender type, then by control name. Buttons run their action directly.
    ''' The split button forwards to text export. The export items, which are menu items, write a
    ''' file and open it. context_Click and the split button reuse this method by passing the
    ''' matching control as sender.
    ''' </summary>
    Private Sub tool_Click(sender As Object, e As EventArgs) Handles toolCopy.Click, toolClear.Click, toolSummary.Click, toolSummaryFiltered.Click, toolExportText.Click, toolExportCSV.Click

        If TypeOf sender Is ToolStripButton Then
            Select Case CType(sender, ToolStripButton).Name
                Case toolCopy.Name
                    'copy selected node to clipboard

                    If treeOutput.SelectedNode IsNot Nothing AndAlso TypeOf treeOutput.SelectedNode.Tag Is SearchResult Then
                        Dim lstOutput As New List(Of String)
                        ' Copies the selected result branch as tab-indented lines with headers,
                        ' joined with CR LF and placed on the clipboard as Unicode text.
                        RecCopyBranch(treeOutput.SelectedNode, lstOutput, True, vbTab)

                        'copy to clipboard
                        Clipboard.SetText(String.Join(vbCrLf, lstOutput.ToArray), TextDataFormat.UnicodeText)
                    End If

                Case toolClear.Name
                    If treeOutput.SelectedNode IsNot Nothing AndAlso TypeOf treeOutput.SelectedNode.Tag Is SearchResult Then
                        'clear results
                        DirectCast(treeOutput.SelectedNode.Tag, SearchResult).Clear()
                        ' The SearchResult is cleared first, then its nodes and icon are reset, so
                        ' the node looks unrun; the button update at the end then disables Export
                        ' and Clear.
                        treeOutput.SelectedNode.Nodes.Clear()
                        treeOutput.SelectedNode.ImageKey = CType(treeOutput.SelectedNode.Tag, TreeItem).ImageKey
                        treeOutput.SelectedNode.SelectedImageKey = CType(treeOutput.SelectedNode.Tag, TreeItem).SelectedImageKey
                    End If


                Case toolSummary.Name
                    ' Summaries run synchronously on the UI thread under a wait cursor. With no
                    ' node selected, FindDataSourceItem returns Nothing and no query runs.
                    Cursor = Cursors.WaitCursor
                    Dim objDS As DataSourceItem = FindDataSourceItem(treeOutput.SelectedNode)
                    If objDS IsNot Nothing Then PerformSearchAndPopulateHtml(objDS, CriteriaFromTreeNode(treeOutput.SelectedNode))
                    Cursor = Cursors.Default
                Case toolSummaryFiltered.Name
                    Cursor = Cursors.WaitCursor
                    Dim objDS As DataSourceItem = FindDataSourceItem(treeOutput.SelectedNode)
                    If objDS IsNot Nothing Then PerformSearchAndPopulateHtmlFiltered(objDS, CriteriaFromTreeNode(treeOutput.SelectedNode))
                    Cursor = Cursors.Default

            End Select
        ElseIf TypeOf sender Is ToolStripSplitButton Then
            Select Case CType(sender, ToolStripSplitButton).Name
                Case toolExport.Name
                    ' Clicking the main part of the split button exports as text.
                    tool_Click(toolExportText, Nothing)
            End Select
        ElseIf TypeOf sender Is ToolStripMenuItem Then
            'format export file
            Select Case CType(sender, ToolStripMenuItem).Name
                Case toolExportText.Name
                    Dim lstString As New List(Of String)
                    ' Tabular export with the default tab delimiter and headers, written to a
                    ' generated file name and opened.
                    RecCopyBranchTabular(treeOutput.SelectedNode, lstString)

                    'file

                    Dim objFile As IO.FileInfo = FileOperations.ConstructOutputFileName("Database Output", "txt")

                    Using objStreamWriter As New IO.StreamWriter(objFile.FullName)
                        'add each row
                        objStreamWriter.Write(String.Join(vbCrLf, lstString.ToArray))
                    End Using
                    'open output
                    OpenLink(objFile.FullName)
                Case toolExportCSV.Name
                    Dim lstString As New List(Of String)
                    ' A comma delimiter makes RecCopyBranchTabular quote fields through
                    ' QuoteField, so the file is valid CSV.
                    RecCopyBranchTabular(treeOutput.SelectedNode, lstString, True, ",")

                    'file

                    Dim objFile As IO.FileInfo = FileOperations.ConstructOutputFileName("Database Output", "csv")

                    Using objStreamWriter As New IO.StreamWriter(objFile.FullName)
                        'add each row
                        objStreamWriter.Write(String.Join(vbCrLf, lstString.ToArray))
                    End Using
                    'open output
                    OpenLink(objFile.FullName)
            End Select
        End If

        ' Called after every action, because Clear and the exports can change what is enabled.
        UpdateButtonsOutput()

    End Sub

    Private Sub context_Click(sender As Object, e As EventArgs) Handles mnuCopy.Click, mnuClear.Click, mnuSummary.Click, mnuExportCSV.Click, mnuExportText.Click, mnuSummaryFiltered.Click
        ' Each context item forwards to the matching toolbar control so both paths run the same
        ' code.
        Select Case CType(sender, ToolStripMenuItem).Name
            Case mnuCopy.Name
                tool_Click(toolCopy, Nothing)
            Case mnuClear.Name
                tool_Click(toolClear, Nothing)
            Case mnuExportCSV.Name
                tool_Click(toolExportCSV, Nothing)
            Case mnuExportText.Name
                tool_Click(toolExportText, Nothing)
            Case mnuSummary.Name
                tool_Click(toolSummary, Nothing)
            Case mnuSummaryFiltered.Name
                tool_Click(toolSummaryFiltered, Nothing)
        End Select
    End Sub

#End Region
    ''' <summary>
    ''' These delegates let each thread handler call Invoke on itself with the same arguments so it
    ''' runs again on the UI thread.
    ''' </summary>
    Delegate Sub ThreadProgressCallBack(ByVal sender As Object, ByVal e As Threading.ThreadProgressEventArgs)
    Delegate Sub ThreadCompleteCallBack(ByVal sender As Object, ByVal e As Threading.ThreadCompleteEventArgs)
    Delegate Sub ThreadAllCompleteCallBack()

    ''' <summary>
    ''' Only marshals itself to the UI thread; there is no further work once all threads finish.
    ''' </summary>
    Private Sub threadManager_AllThreadsComplete() Handles threadManager.AllThreadsComplete
        'ensure this is called in the main thread
        If Me.InvokeRequired Then
            Me.Invoke(New ThreadAllCompleteCallBack(AddressOf threadManager_AllThreadsComplete))
        End If
    End Sub

    ''' <summary>
    ''' Handles a finished thread on the UI thread. Cancelled searches restore the snapshot.
    ''' Completed searches fill the node through CompleteSearch and report the elapsed time and the
    ''' item count. Failed searches show a message and then restore. The thread's own status label
    ''' and progress bar are removed at the end in all cases.
    ''' </summary>
    Private Sub threadManager_ThreadComplete(sender As Object, e As Threading.ThreadCompleteEventArgs) Handles threadManager.ThreadComplete
        '---------------------------------------------------------------------------------------------------
        'ensure we dont attempt it after the application has closed
        If sender Is Nothing Then Exit Sub
        '---------------------------------------------------------------------------------------------------
        'ensure this was called in the right thread
        If Me.InvokeRequired Then
            ' After Invoke returns, this call must exit, because the re-invoked call has already
            ' done the work.
            Me.Invoke(New ThreadCompleteCallBack(AddressOf threadManager_ThreadComplete), sender, e)
            Exit Sub
        End If
        '---------------------------------------------------------------------------------------------------
        Dim statusProgress As ToolStripProgressBar = Nothing
        Dim statusProgressLabel As ToolStripLabel = Nothing

        ' Fetches, or creates, the label and progress bar tagged with this thread's key, so the
        ' messages below go to that thread's controls.
        RetrieveStatusProgressControls(e.thread.Key, status, statusProgressLabel, statusProgress, True)
        '---------------------------------------------------------------------------------------------------
        'process result
        Select Case e.state
            Case Threading.ThreadCompleteEventArgs.ThreadState.cancelled
                ' Only threads whose key starts with SEARCH carry a RunSearchStructure, which is
                ' why the prefix is checked before the cast.
                If e.thread.Key.Length > 6 AndAlso e.thread.Key.Substring(0, 6) = "SEARCH" Then
                    'restore treeoutput
                    statusProgressLabel.Text = "Restoring tree..."
                    ' Refresh forces a repaint so the message shows before the tree work blocks
                    ' the UI thread.
                    status.Refresh()

                    Dim objInput As RunSearchStructure = DirectCast(e.thread.input, RunSearchStructure)
                    CancelSearch(objInput.objNode, objInput.originalTreeData)

                    statusLabel.Text = "Cancelled search."

                End If
            Case Threading.ThreadCompleteEventArgs.ThreadState.completed
                ' A successful search always completes with a list of nodes; any other result type
                ' is ignored here.
                If TypeOf e.result Is List(Of TreeNode) Then
                    If e.thread.Key.Length > 6 AndAlso e.thread.Key.Substring(0, 6) = "SEARCH" Then
                        'output search result
                        statusProgressLabel.Text = "Outputting results..."
                        status.Refresh()

                        Dim objInput As RunSearchStructure = DirectCast(e.thread.input, RunSearchStructure)
                        Dim objResult As List(Of TreeNode) = DirectCast(e.result, List(Of TreeNode))
                        CompleteSearch(objInput, objResult)

                        ' Elapsed time runs from the thread's start time to now. e.Message is the
                        ' item count that RunSearch passed to Complete.
                        statusLabel.Text = "Search completed. Time taken: " & Main.TimeSpanToString(
                                                                             New TimeSpan(DateAndTime.Now.Ticks - e.thread.startTime.Ticks)) &
                                                                             ". " & e.Message & " items found."
                    End If
                End If
            Case Threading.ThreadCompleteEventArgs.ThreadState.erroroccured
                If e.thread.Key.Length > 6 AndAlso e.thread.Key.Substring(0, 6) = "SEARCH" Then
                    'handle special cases, for all else output error message
                    Select Case e.Message
                        Case "ERROR01"
                            'code is ambigious but due to exceeding 255 characters
                            MessageBox(Me, "frmDatabaseBrowser.RunSearch.LongTextIssue", "Error Performing Search", frmMessage.enumMessage.typExclamation, "ZendaDor was unable to output the results of the search." & vbNewLine &
                                   vbNewLine &
                                   "Due to a database limitation, for cases where long text fields have cases of greater than 255 charaters in length, Microsoft Access can raise an error comparing them with each other." & vbNewLine &
                                   vbNewLine &
                                   "Please try to restrict your data before performing the long text search.", "OK", "", "", "", False)
                        Case Else
                            ' The generic error dialog shows the message and the SQL text, which
                            ' arrives as e.result. Choosing the first button sends both to
                            ' ContactSupport.
                            If MessageBox(Me, "frmDatabaseBrowser.RunSearch",
                                            "Error Performing Search",
                                            frmMessage.enumMessage.typError,
                                            "The following error occured: " & e.Message & vbNewLine & vbNewLine &
                                            "The following SQL statement was generated: " & e.result.ToString & vbNewLine & vbNewLine &
                                            "Please contact support if you do not know how to fix this issue.",
                                            "Contact Support",
                                            "Cancel", "", "", False) = frmMessage.enumButton.Button1 Then
                                Dim strSubject As String = "ZendaDor Support Request"
                                Dim strBody As String = "Error Source: frmDatabaseBrowser.RunSearch" & vbNewLine &
                                    "Error Message: " & e.Message & vbNewLine &
                                    "SQL Statement: " & e.result.ToString
                                ContactSupport(strSubject, strBody)
                            End If
                    End Select

                    'restore treeoutput
                    statusProgressLabel.Text = "Restoring tree..."
                    status.Refresh()

                    Dim objInput As RunSearchStructure = DirectCast(e.thread.input, RunSearchStructure)
                    ' After an error, the node goes back to its state before the search, as it
                    ' does after a cancel.
                    CancelSearch(objInput.objNode, objInput.originalTreeData)

                    statusLabel.Text = "An error occurred performing search which resulted in the search being cancelled."
                End If
            Case Else
                'do nothing
        End Select
        '---------------------------------------------------------------------------------------------------
        'clear controls
        If statusProgress IsNot Nothing Then status.Items.Remove(statusProgress)

        If statusProgressLabel IsNot Nothing Then status.Items.Remove(statusProgressLabel)
    End Sub

    ''' <summary>
    ''' Handles a progress report on the UI thread. A TreeNode result is the first report's
    ''' placeholder and triggers StartSearch. A percent of -1 shows a marquee; any other value sets
    ''' the bar, which must stay within its range (0 to 100 by default) or the assignment throws.
    ''' </summary>
    Private Sub threadManager_ThreadProgress(sender As Object, e As Threading.ThreadProgressEventArgs) Handles threadManager.ThreadProgress
        'ensure we dont attempt it after the application has closed
        If sender Is Nothing Then Exit Sub
        '---------------------------------------------------------------------------------------------------
        If Me.InvokeRequired Then
            'return function back to main application thread using control invoke method
            Me.Invoke(New ThreadProgressCallBack(AddressOf threadManager_ThreadProgress), sender, e)
            ' After Invoke returns, this call must exit, because the re-invoked call has already
            ' handled the report.
            Exit Sub
        End If
        '---------------------------------------------------------------------------------------------------
        Dim statusProgress As ToolStripProgressBar = Nothing
        ' This local hides the form's statusLabel, so progress text in this handler goes to the
        ' per-thread label, not the form's main status text.
        Dim statusLabel As ToolStripLabel = Nothing

        RetrieveStatusProgressControls(e.thread.Key, status, statusLabel, statusProgress, True)
        '---------------------------------------------------------------------------------------------------
        If TypeOf e.result Is TreeNode Then
            If e.thread.Key.Length > 6 AndAlso e.thread.Key.Substring(0, 6) = "SEARCH" Then
                Dim objInput As RunSearchStructure = DirectCast(e.thread.input, RunSearchStructure)
                StartSearch(objInput.objNode, objInput.objSearch.Data, DirectCast(e.result, TreeNode), e.thread)
            End If
        End If
        '---------------------------------------------------------------------------------------------------
        'add percent and message
        If e.Percent = -1 Then
            statusProgress.Style = ProgressBarStyle.Marquee
        Else
            statusProgress.Style = ProgressBarStyle.Continuous
            statusProgress.Value = CInt(e.Percent)
        End If


        statusProgress.Visible = True
        statusLabel.Visible = True

        statusLabel.Text = e.Message
    End Sub

    ''' <summary>
    ''' Finds the status-strip label and progress bar tagged with the thread key. When asked, it
    ''' creates whichever is missing, tags it with the key and appends it to the strip. Each thread
    ''' therefore owns one pair, and ThreadComplete removes that pair. Labels whose Tag is not a
    ''' String are skipped by the type test.
    ''' </summary>
    Private Sub RetrieveStatusProgressControls(ByVal threadKey As String, ByVal status As StatusStrip, ByRef statusProgressLabel As ToolStripLabel, ByRef statusProgress As ToolStripProgressBar, Optional ByVal blnCreateIfDontExist As Boolean = False)
        '---------------------------------------------------------------------------------------------------
        For Each control As ToolStripItem In status.Items

            'retrieve progressbar if present
            If TypeOf control Is ToolStripProgressBar AndAlso control.Tag.ToString = threadKey Then statusProgress = DirectCast(control, ToolStripProgressBar)

            'retrieve progress label if present
            If TypeOf control Is ToolStripLabel Then
                Dim objTag As Object = control.Tag
                If TypeOf objTag Is String AndAlso DirectCast(objTag, String) = threadKey Then statusProgressLabel = DirectCast(control, ToolStripLabel)
            End If
        Next
        '---------------------------------------------------------------------------------------------------
        'ensure we have a status progress bar and progress label for this thread
        If blnCreateIfDontExist Then
            If statusProgressLabel Is Nothing Then
                statusProgressLabel = New ToolStripLabel
                statusProgressLabel.Tag = threadKey
                status.Items.Add(statusProgressLabel)
            End If

            If statusProgress Is Nothing Then
                statusProgress = New ToolStripProgressBar
                statusProgress.Tag = threadKey
                status.Items.Add(statusProgress)
            End If

        End If

        '---------------------------------------------------------------------------------------------------
    End Sub



End Class
