Imports System.Reflection

<Assembly: Apartment(System.Threading.ApartmentState.STA)>

''' <summary>
''' Drives a real frmMain as a user does: starts it (answering the About dialog it opens), selects
''' nodes, runs saved searches and waits for the worker thread, answers the dialogs it shows, and
''' reads what the desktop was asked to open.
''' </summary>
Public Module Harness

    Private ReadOnly OPENER As String = Path.Combine(Path.GetTempPath, "a5b-opener-" & Guid.NewGuid.ToString("N"))

    ''' <summary>
    ''' Puts a desktop opener first on PATH that records what it is asked to open, once.
    ''' </summary>
    Private Sub InstallOpener()
        If Directory.Exists(OPENER) Then Exit Sub
        Directory.CreateDirectory(OPENER)
        File.WriteAllText(Path.Combine(OPENER, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" >> """ & Path.Combine(OPENER, "opened.log") & """" & vbLf)
        Process.Start("chmod", "+x """ & Path.Combine(OPENER, "xdg-open") & """").WaitForExit()
        Environment.SetEnvironmentVariable("PATH", OPENER & ":" & Environment.GetEnvironmentVariable("PATH"))
    End Sub

    ''' <summary>
    ''' Waits for the desktop opener to be asked for more than intCount things and returns the last.
    ''' </summary>
    Public Function Opened(ByVal intCount As Integer) As String
        Pump(Function() OpenedCount() > intCount)
        Return OpenedLines().Last
    End Function

    Public Function OpenedCount() As Integer
        Return OpenedLines().Length
    End Function

    Public Function OpenedLines() As String()
        Dim strLog As String = Path.Combine(OPENER, "opened.log")
        Return If(File.Exists(strLog), File.ReadAllLines(strLog), {})
    End Function

    ''' <summary>
    ''' Pumps the message loop until the condition holds; fails after 30 seconds.
    ''' </summary>
    Public Sub Pump(ByVal condition As Func(Of Boolean))
        Dim dtEnd As Date = Now.AddSeconds(30)
        Do Until condition()
            If Now > dtEnd Then Assert.Fail("Timed out waiting")
            Application.DoEvents()
            System.Threading.Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>
    ''' Calls answer on the form of type T once it is shown, from inside its modal loop.
    ''' </summary>
    Public Sub WhenShown(Of T As Form)(ByVal answer As Action(Of T))
        Dim tmr As New Timer With {.Interval = 50}
        AddHandler tmr.Tick, Sub()
                                 Dim frm As T = Application.OpenForms.OfType(Of T).FirstOrDefault(Function(f) f.Visible)
                                 If frm IsNot Nothing Then
                                     tmr.Stop()
                                     answer(frm)
                                 End If
                             End Sub
        tmr.Start()
    End Sub

    ''' <summary>
    ''' Starts the main window as the program does and closes the About dialog that opens over it.
    ''' </summary>
    Public Function StartMain() As frmMain
        InstallOpener()
        Dim blnAbout As Boolean = False
        WhenShown(Of frmAbout)(Sub(frm)
                                   blnAbout = frm.Owner IsNot Nothing
                                   frm.btnClose.PerformClick()
                               End Sub)
        Dim result As New frmMain
        result.Show()
        Pump(Function() blnAbout)
        Return result
    End Function

    Public Function FindNode(ByVal nodes As TreeNodeCollection, ByVal strText As String) As TreeNode
        For Each node As TreeNode In nodes
            If node.Text = strText Then Return node
            Dim found As TreeNode = FindNode(node.Nodes, strText)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Double-clicks the saved search on the right with the output node selected on the left and
    ''' waits for the run to end; returns the status text.
    ''' </summary>
    Public Function RunSearch(ByVal frm As frmMain, ByVal node As TreeNode, ByVal strSearch As String) As String
        frm.treeOutput.SelectedNode = node
        frm.treeSearch.SelectedNode = FindNode(frm.treeSearch.Nodes, strSearch)
        frm.statusLabel.Text = ""
        Raise(frm.treeSearch, "OnDoubleClick", EventArgs.Empty)
        Pump(Function() frm.statusLabel.Text <> "")
        Return frm.statusLabel.Text
    End Function

    ''' <summary>
    ''' Raises a control's event through its protected On... method, as the user's action does.
    ''' </summary>
    Public Sub Raise(ByVal ctl As Control, ByVal strMethod As String, ByVal e As EventArgs)
        ctl.GetType.GetMethod(strMethod, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {e.GetType}, Nothing).Invoke(ctl, {e})
    End Sub

    ''' <summary>
    ''' The texts of a node's children.
    ''' </summary>
    Public Function Texts(ByVal node As TreeNode) As String()
        Return node.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray
    End Function

End Module
