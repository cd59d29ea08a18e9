''' <summary>
''' Lists visible, titled windows as a tree and moves the chosen one next to this form. Load and
''' Button1 both call RefreshList, which refills the shared handle list in mUtils and then rebuilds
''' the tree through AddItems. Double-clicking a node runs SetPosition, which reads the window
''' handle back from that node's key.
''' </summary>
Public Class Form1

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        RefreshList()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        RefreshList()
    End Sub


    Private Sub tvw_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvw.DoubleClick
        SetPosition()
    End Sub

    ''' <summary>
    ''' The handle list is refreshed first because AddItems only reads mUtils.m_WndList and never
    ''' enumerates windows itself.
    ''' </summary>
    Private Sub RefreshList()
        mUtils.RefreshWindowList()
        Me.tvw.Nodes.Clear()
        Dim NodeRoot As TreeNode

        NodeRoot = Me.tvw.Nodes.Add("Aktive Fenster")

        AddItems(NodeRoot, 0)

    End Sub

    ''' <summary>
    ''' Adds under root each listed window whose parent equals hWndParent, then recurses with that
    ''' window as the parent, so every level scans the whole list again; a window with an empty
    ''' title is left out along with everything below it.
    ''' </summary>
    Private Sub AddItems(ByRef root As TreeNode, ByVal hWndParent As Integer)
        Dim hwnd As Integer
        Dim Parent As Integer
        Dim i As Integer
        Dim title As String
        Dim item As Object
        Dim child As TreeNode

        For Each item In mUtils.m_WndList
            hwnd = item

            If hwnd <> Me.Handle Then
                Parent = mUtils.GetParent(hwnd)
                If Parent = hWndParent Then
                    If mUtils.IsWindowVisible(hwnd) Then
                        i = mUtils.GetWindowTextLength(hwnd)
                        If i > 0 Then
                            ' The count passed is one larger than the buffer to leave room for the
                            ' terminating null: a 5-character title gets a count of 6.
                            title = Space(i)
                            GetWindowText(hwnd, title, i + 1)
                        Else
                            title = ""
                        End If

                        If i > 0 Then

                            ' The handle is stored as the node key, which SetPosition converts
                            ' back to a window handle.
                            child = root.Nodes.Add(hwnd, title)
                            AddItems(child, hwnd)

                        End If
                    End If
                End If
            End If
        Next
    End Sub

    Private Sub SetPosition()
        On Error Resume Next
        Dim wp As WINDOWPLACEMENT
        Dim lBreite As Integer
        Dim lHoehe As Integer
        Dim l As Integer
        Dim t As Integer
        Dim hwnd As Integer
        Dim lErgebnis As Integer

        ' The placement calls fail unless Length holds the size of the structure.
        wp.Length = Len(wp)
        GetWindowPlacement(Me.Handle, wp)

        ' This is a point 10 pixels left of and above this form's normal position; a form at Left
        ' 200, Top 150 gives 190, 140.
        l = wp.rcNormalPosition.Left - 10
        t = wp.rcNormalPosition.Top - 10
        hwnd = tvw.SelectedNode.Name
        If hwnd > 0 Then

            lErgebnis = GetWindowPlacement(hwnd, wp)
            ' If the read fails, wp still holds this form's rectangle, so nothing is moved.
            If lErgebnis = 0 Then Exit Sub
            ' The selected window keeps its size, so in the example above a 400 by 300 window is
            ' placed at 190, 140 to 590, 440.
            lBreite = wp.rcNormalPosition.Right - wp.rcNormalPosition.Left
            lHoehe = wp.rcNormalPosition.Bottom - wp.rcNormalPosition.Top
            wp.rcNormalPosition.Left = l
            wp.rcNormalPosition.Top = t
            wp.rcNormalPosition.Right = l + lBreite
            wp.rcNormalPosition.Bottom = t + lHoehe
            SetWindowPlacement(hwnd, wp)
        End If

    End Sub

End Class
