''' <summary>
''' One test a job of Form1, driven through its own events on the real windows of the X display,
''' which the user32 stand-in of stubs/ reads and moves.
''' </summary>
Public Class JobTests
    Implements IDisposable

    ''' <summary>
    ''' The tool is placed at a fixed screen spot so tests can compute where it moves a window. Each
    ''' test gets a new instance, and Dispose closes it.
    ''' </summary>
    Private ReadOnly tool As New Form1 With {.StartPosition = FormStartPosition.Manual, .Location = New Point(200, 150)}
    ''' <summary>
    ''' Every form a test opens is kept here so Dispose can close them all, including owners that
    ''' were never assigned to a variable.
    ''' </summary>
    Private ReadOnly opened As New List(Of Form)

    ''' <summary>
    ''' Each form starts at (500, 400), optionally owned by another form. Messages are pumped so the
    ''' window exists before the tool lists windows.
    ''' </summary>
    Private Function Open(ByVal title As String, Optional ByVal owner As Form = Nothing) As Form
        Dim f As New Form With {.Text = title, .StartPosition = FormStartPosition.Manual, .Location = New Point(500, 400)}
        opened.Add(f)
        f.Show(owner)
        Application.DoEvents()
        Return f
    End Function

    Private Sub ShowTool()
        tool.Show()
        Application.DoEvents()
    End Sub

    ''' <summary>The first node anywhere in the tree with this text, or Nothing.</summary>
    Private Function Node(ByVal title As String, Optional ByVal nodes As TreeNodeCollection = Nothing) As TreeNode
        ' The search is depth-first and checks a node's text before its children, so with
        ' duplicate titles the first in tree order wins. With no collection given, it starts at
        ' the tool's roots.
        For Each n As TreeNode In If(nodes, tool.tvw.Nodes)
            Dim found = If(n.Text = title, n, Node(title, n.Nodes))
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    Private Sub DoubleClick(ByVal selected As TreeNode)
        tool.tvw.SelectedNode = selected
        ' OnDoubleClick is protected, so reflection raises it as a real double-click would. The
        ' selection is set first because the handler acts on the selected node.
        GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(tool.tvw, {EventArgs.Empty})
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f In opened
            f.Close()
        Next
        tool.Close()
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub ListsTitledVisibleWindowsUnderTheRoot()
        Dim titled = Open("Titled")
        ' The owner here has no title, and the test expects its owned window to be absent too.
        Open("Beneath untitled", Open(""))
        Open("Hidden").Hide()
        ShowTool()

        Assert.Equal("Aktive Fenster", tool.tvw.Nodes(0).Text)
        Assert.Same(tool.tvw.Nodes(0), Node("Titled").Parent)
        ' Under Mono a form's Handle is an X window inside its top-level one.
        Assert.Equal(CStr(GetParent(titled.Handle)), Node("Titled").Name)
        Assert.Null(Node("Beneath untitled"))
        Assert.Null(Node("Hidden"))
    End Sub

    <Fact>
    Public Sub RefreshShowsOpenedAndDropsClosedWindows()
        ShowTool()
        Dim late = Open("Opened later")
        tool.Button1.PerformClick()
        Assert.NotNull(Node("Opened later"))

        late.Close()
        Application.DoEvents()
        tool.Button1.PerformClick()
        Assert.Null(Node("Opened later"))
    End Sub

    <Fact>
    Public Sub NestsAnOwnedWindowUnderItsOwner()
        Open("Owned", Open("Owner"))
        ShowTool()

        Assert.Same(Node("Owner"), Node("Owned").Parent)
    End Sub

    <Fact>
    Public Sub DoubleClickMovesTheSelectedWindowNextToTheTool()
        Dim target = Open("Target")
        Dim size = target.Size
        ShowTool()
        DoubleClick(Node("Target"))

        ' The expected location is the tool's client origin on screen minus 10 on each axis.
        Assert.Equal(tool.PointToScreen(Point.Empty) - New Size(10, 10), target.Location)
        Assert.Equal(size, target.Size)
    End Sub

    <Fact>
    Public Sub DoubleClickOnTheRootOrAClosedWindowMovesNothingAndRaisesNoError()
        Dim target = Open("Target")
        ShowTool()
        DoubleClick(tool.tvw.Nodes(0))
        ' (500, 400) is where Open placed the form, so it has not moved.
        Assert.Equal(New Point(500, 400), target.Location)

        ' The node stays until the next refresh, and its handle is then no window.
        target.Close()
        Application.DoEvents()
        ' There is no assertion here; the test fails only if this call throws.
        DoubleClick(Node("Target"))
    End Sub

    <Fact>
    Public Sub RefreshChildListCollectsAllDescendants()
        ShowTool()
        RefreshChildList(GetParent(tool.Handle))

        ' The collected handles are read back as Integer, so the control handles are converted to
        ' match.
        Assert.Contains(CInt(tool.tvw.Handle), m_WndChild.Cast(Of Integer))
        Assert.Contains(CInt(tool.Button1.Handle), m_WndChild.Cast(Of Integer))
    End Sub
End Class
