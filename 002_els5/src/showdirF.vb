' Shows a folder picker: a tree with one node per fixed or network drive, whose subfolders are
' read from disk only when a node is first expanded. Load builds the drive nodes and gives each a
' "-" placeholder child. BeforeExpand swaps that placeholder for the real subfolders through
' Get_Files. Node keys follow the pattern KeyRoot_c_windows, so Shown can walk Me.Tag down the
' tree and cmdNew can find a new folder by key. The chosen path is each node's Tag, which OK and
' double-click copy into SelectResult.
Imports System.IO
Imports Microsoft.VisualBasic
Imports cyvilor.ctrl_tv
Imports Microsoft.Win32
Imports System.Windows.Forms

Friend Class showdirF
    Inherits System.Windows.Forms.Form
#Region "windows API"
    Private Declare Function GetDriveType Lib "kernel32" Alias "GetDriveTypeA" (ByVal nDrive As String) As Integer
#End Region
#Region "Declarations"
    Private Const DRIVE_UNKNOWN As Integer = 0
    Private Const DRIVE_NO_ROOT As Integer = 1
    Private Const DRIVE_REMOVABLE As Integer = 2
    Private Const DRIVE_FIXED As Integer = 3
    Private Const DRIVE_REMOTE As Integer = 4
    Private Const DRIVE_CDROM As Integer = 5
    Private Const DRIVE_RAMDISK As Integer = 6

    ''' <summary>
    ''' Key of the single top node; drive and folder keys extend it with "_" and a lowercase name,
    ''' e.g. "KeyRoot_c" and "KeyRoot_c_data".
    ''' </summary>
    Private Const key_root As String = "KeyRoot"

    Private LabelInfoText As String

    Private UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser
    ''' <summary>
    ''' True while nodes are being added, so BeforeExpand and double-click do nothing during a load.
    ''' </summary>
    Private LoadingDrives As Boolean
    ''' <summary>
    ''' Enabled state given back to cmdOk after each folder load, taken once in Shown.
    ''' </summary>
    Private EnableCmd As Boolean
    ''' <summary>
    ''' Guards against a second Load on the same instance; cleared again in Disposed.
    ''' </summary>
    Private FormLoaded As Boolean
#End Region

    Public Sub Unload()
        ' Records that code, not the user, asked for the close before it happens.
        UnloadMode = UnloadModeEnum.ulUnload
        Me.Close()
    End Sub
    ''' <summary>
    ''' Returns True only if MkDir succeeded; on any failure, such as an existing name or a bad
    ''' path, it shows the error text and returns False.
    ''' </summary>
    Private Function CreateDir(ByVal d As String) As Boolean
        On Error GoTo L1

        MkDir(d)
        CreateDir = True

L0:     ' resume exit
        Exit Function

        ' error ******************************
L1:     MsgBox1(d & vbCrLf & Err.Description, vbExclamation, "")
        Resume L0
    End Function

    ''' <summary>
    ''' Formats a path for lblFile: spaces become Chr(160) so the label treats the path as one
    ''' unbroken word, and paths over 70 characters are shortened.
    ''' </summary>
    Private Function s160(ByVal s1 As String) As String
        Dim x2 As String = s1
        Dim temp As String, p As Integer, i As Integer = 1

        Do
            p = InStr(i, x2, " ", CompareMethod.Text)
            If p <= 0 Then
                Exit Do
            End If
            Mid(x2, p, 1) = Chr(160)
            i = p + 1
        Loop

        ' Example: a 100-character "C:\Users\...\Reports\Q1" keeps its first 3 characters, then
        ' "...\...", then the last 69 characters cut at their first backslash, giving
        ' "C:\...\...\Reports\Q1". With no backslash in the tail, all 69 characters are kept.
        If Len(x2) > 70 Then
            temp = Microsoft.VisualBasic.Strings.Right(x2, 69)

            For i = 1 To Len(temp)
                If Mid(temp, i, 1) = "\" Then
                    temp = Mid(temp, i)
                    Exit For
                End If
            Next i
            s160 = Mid(x2, 1, 3) + "...\..." + temp
        Else
            s160 = x2
        End If
    End Function

    ''' <summary>
    ''' With ScanSubDir False, adds one child per subfolder of xDir under ParentNode. Each child is
    ''' probed with ScanSubDir True, which only adds a "-" placeholder when that folder has
    ''' subfolders, so the tree goes one level deeper per expand.
    ''' </summary>
    Private Sub Get_Files(ByVal xDir As String, ByVal ParentNode As System.Windows.Forms.TreeNode, ByVal ScanSubDir As Boolean)
        Dim xDirs() As String
        Dim r As System.Windows.Forms.TreeNode = Nothing
        Dim sName As String
        Dim FileFnd As String = ""
        Dim xPath As String

        xPath = ParentNode.Name
        ' Moves Dir1 away first so the next assignment really changes the path; errors from this
        ' move are ignored.
        If Dir1.Path = xDir Then
            On Error Resume Next
            Dir1.Path = ".."
        End If

        On Error GoTo L1
        Dir1.Path = xDir
        Dim DirListCount As Integer = Dir1.DirListCount
        ' A folder with no subfolders gets no children, and so no expand glyph.
        If DirListCount = 0 Then Exit Sub

        If ScanSubDir Then
            ' The key ends in "_x", which cannot clash with the "_name" keys of real folders.
            FileFnd = xPath & "_x"
            r = ParentNode.Nodes.Add(FileFnd, "-")
            Exit Sub
        Else
            ' xDirs is filled from index 1, so index 0 stays unused.
            ReDim xDirs(DirListCount)
            For i As Integer = 0 To DirListCount - 1
                xDirs(i + 1) = Dir1.DirList(i)
            Next

            For i As Integer = 1 To DirListCount
                sName = Extract_FileName(xDirs(i))
                FileFnd = xPath & "_" & LCase(sName)
                r = ParentNode.Nodes.Add(FileFnd, sName, 3)
                r.SelectedImageIndex = 3
                r.Tag = xDirs(i)
                ' Probes the child one level down so it shows an expand glyph only if it has
                ' subfolders.
                Get_Files(xDirs(i), r, True)
            Next
        End If
        If FileFnd <> "" Then
            If Not r Is Nothing Then
                r.EnsureVisible()
                ' If the last child added sits at or below the last visible row, the parent is
                ' scrolled back into view as well.
                If r.Index >= tv1.PageCount - 1 Then ParentNode.EnsureVisible()
            End If
        End If
L0:     ' resume exit
        Exit Sub

        ' error ******************************
L1:     MsgBoxDbg("showdirF.Get_Files()" & vbCrLf & Err.Description, vbExclamation, "")
        Resume L0
    End Sub

    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        ' *** Abbruch
        UnloadMode = UnloadModeEnum.ulCancel
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    ' *** Neuen Ordner anlegen
    Private Sub cmdNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNew.Click
        Dim node As System.Windows.Forms.TreeNode = Nothing
        Dim node2 As System.Windows.Forms.TreeNode = Nothing
        ' Ignored while a load has the hourglass showing.
        If ScreenMousePointer = vbHourglass Then
            BeepZ()
            Exit Sub
        End If
        ' directory NOT selected, nothing to do
        node = tv1.SelectedNode
        If node Is Nothing Then
            BeepZ()
            Exit Sub
        End If

        On Error GoTo L1

        SetFolderToolTip()

        ' The prompt is the tooltip that SetFolderToolTip has just set from the selected folder.
        Dim p As String = InputBox(ToolTip1.GetToolTip(cmdNew))
        If p = "" Then Exit Sub

        Dim path As String
        ' Drive nodes carry a Tag like "C:\" that already ends in a backslash; folder nodes do
        ' not.
        If Microsoft.VisualBasic.Strings.Right(CStr(node.Tag), 1) = "\" Then
            path = CStr(node.Tag) & p
        Else
            path = CStr(node.Tag) & "\" & p
        End If

        If Not CreateDir(path) Then Exit Sub

        Dim CreateIt As Boolean = True
        ' A collapsed node that is empty, or holds only the placeholder, is expanded through
        ' BeforeExpand instead. That reads the folder from disk, new folder included, so the new
        ' node is then looked up by key rather than added twice.
        If Not node.IsExpanded Then
            If node.GetNodeCount(False) = 0 Then
                Dim NodeName As String = node.Name & "_x"
                node2 = node.Nodes.Add(NodeName, "-") ' replacement for "0" node
                CreateIt = False
            ElseIf node.GetNodeCount(False) = 1 Then
                node2 = node.Nodes(0)
                If node2.Text = "-" Then CreateIt = False
            End If
            ' A collapsed node with folders already loaded does no disk read here, because
            ' BeforeExpand acts only on a lone placeholder; the new node is added by hand below.
            node.Expand()
        End If
        ' Same key scheme as Get_Files, e.g. "KeyRoot_c_data" plus "_reports".
        Dim ChildName As String = node.Name & "_" & LCase(p)
        If CreateIt Then
            node2 = node.Nodes.Add(ChildName, p, 3)
            node2.SelectedImageIndex = 3
            node2.Tag = path
        Else
            node2 = tv1.FindNode(ChildName)
        End If
        ' folder created
        If node2 Is Nothing Then Exit Sub

        tv1.SelectedNode = node2
        node2.EnsureVisible()
        ' Updates lblFile for the new selection, as a user click would.
        tv1.DoClick()

L0:     'resume exit
        Exit Sub

        ' error ******************************
L1:     MsgBoxDbg("showdirF.cmdNew_Click()" & vbCrLf & Err.Description, vbExclamation, "")
        Resume L0
    End Sub

    Private Sub SetFolderToolTip()
        ' Last text set; the tooltip is rewritten only when the text changes or the tooltip is
        ' empty.
        Static ci As String
        Dim n As System.Windows.Forms.TreeNode
        n = tv1.SelectedNode
        If n Is Nothing Then Exit Sub
        Dim t As String
        t = " " & using1S(LG(1129), CStr(n.Tag)) & " "
        If ci <> t Or ToolTip1.GetToolTip(cmdNew) = "" Then
            ci = t
            ToolTip1.SetToolTip(cmdNew, ci)
        End If
    End Sub

    Private Sub cmdNew_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles cmdNew.MouseMove
        SetFolderToolTip()
    End Sub

    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        Dim node As System.Windows.Forms.TreeNode
        node = tv1.SelectedNode
        If node Is Nothing Then
            BeepZ()
            tv1.Focus()
            Exit Sub
        End If
        ' The top node has no Tag, so it cannot be chosen; drive and folder nodes hold a full
        ' path.
        If CStr(node.Tag) = "" Then
            BeepZ()
            tv1.Focus()
            Exit Sub
        End If
        SelectResult = CStr(node.Tag)
        Me.Close()
    End Sub

#Region "label info text"
    Public WriteOnly Property UsedLabelText() As String
        Set(ByVal Value As String)
            LabelInfoText = Value
        End Set
    End Property
#End Region

    '************************************************************************************************
    Private Sub showdirF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If Not (eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt) Then
            Select Case eventArgs.KeyCode
                Case System.Windows.Forms.Keys.F1
                    ' *** help
                    els5F.ShowHelpContextID(0)

            End Select
        End If
    End Sub
    '************************************************************************************************
    Private Sub showdirF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Shown
        ' each time form is activated
        Me.Refresh()

        ' Runs after Load, so the drive nodes already exist when the start path in Me.Tag is
        ' opened.
        ScreenMousePointer = vbHourglass

        ' The state of lineF's OK button is captured here and reused after each folder load: the line
        ' state it follows (Mono reports lineF's controls disabled while this dialog is modal).
        EnableCmd = CStr(lineF.Frame1.Tag) <> LG(1110)

        Dim node As System.Windows.Forms.TreeNode
        ' Example: "C:\Data\Work" splits into "C:", "Data", "Work"; the drive key becomes
        ' "KeyRoot_c", then "KeyRoot_c_Data" and "KeyRoot_c_Data_Work".
        Dim s1() As String = Split(CStr(Me.Tag), "\", -1, CompareMethod.Text)
        If UBound(s1) <> -1 Then
            Dim NodeName As String = key_root & "_" & LCase(Microsoft.VisualBasic.Strings.Left(s1(0), 1))
            If tv1.NodeExists(NodeName) Then
                node = tv1.FindNode(NodeName)
                ' LoadingDrives is False here, so each Expand loads that folder's children before
                ' the next key is looked up.
                node.Expand()
                Dim i As Integer
                For i = 1 To UBound(s1)
                    NodeName = NodeName & "_" & s1(i)
                    ' The walk stops at the first part that has no node; the deepest found folder
                    ' stays expanded but not selected.
                    If Not tv1.NodeExists(NodeName) Then
                        Exit For
                    Else
                        node = tv1.FindNode(NodeName)
                        If i < UBound(s1) Then
                            node.Expand()
                        Else
                            tv1.SelectedNode = node
                            node.EnsureVisible()
                            tv1.DoClick()
                        End If
                    End If
                Next i
            End If
        End If

        ScreenMousePointer = vbDefault

        tv1.Visible = True
        xSetFocus(tv1, False)

        ' From here on, closing counts as a user action.
        UnloadMode = UnloadModeEnum.ulUser
    End Sub
    '************************************************************************************************
    Private Sub showdirF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' avoid multiple load of the same form ..
        If FormLoaded Then Exit Sub
        FormLoaded = True

        UnloadMode = UnloadModeEnum.ulLoading

        CenterToParent()

        Me.Text = LG(1128)
        lblInfo.Text = LabelInfoText
        lblFile.Text = ""

        cmdOk.Text = LG(9)
        cmdEsc.Text = LG(10)

        tv1.Visible = False
        tv1.SmallIcons = imgDrive

        tv1.HideSelection = False
        tv1.ShowRootLines = False

        Dim root As System.Windows.Forms.TreeNode = Nothing
        Dim NodeLabel As String = ""
        LoadingDrives = True
        ' Top node, image 1, with no Tag.
        tv1.Nodes.Add(key_root, LG(1130), 1)
        tv1.Nodes.Item(0).SelectedImageIndex = 1

        ' add all fixed and remote drives, not cd-rom and not floppy
        Dim s1 As String
        Dim s2 As String
        Dim s As String
        Dim n As Integer
        Dim i As Integer

        For i = 0 To Drive1.Items.Count - 1
            s1 = Drive1.Items(i)
            ' Example: an item "c: [system]" becomes "C: [system]" as the node text, "C:\" is
            ' passed to GetDriveType and kept as the Tag, and the key is "KeyRoot_c".
            Mid(s1, 1, 1) = UCase(Mid(s1, 1, 1))

            s2 = Microsoft.VisualBasic.Strings.Left(s1, 2) + "\"
            n = GetDriveType(s2)
            ' Drives of any other type, such as removable or CD-ROM, get no node.
            If (n = DRIVE_FIXED) Or (n = DRIVE_REMOTE) Then
                ' *** root node of drive
                NodeLabel = key_root & "_" & LCase(Microsoft.VisualBasic.Strings.Left(s1, 1))
                root = tv1.FindNode(key_root).Nodes.Add(NodeLabel, s1, 2)
                root.SelectedImageIndex = 2
                root.Tag = s2
                ' *** support for get_folder() add dummy sub-node
                s = NodeLabel & "_x"
                ' Placeholder child so each drive shows an expand glyph before any disk read.
                root.Nodes.Add(s, "-")
            End If
        Next i
        ' NodeLabel is set only when a drive was added, so root is not Nothing here.
        If NodeLabel <> "" Then
            ' *** root directory entry created = select drive list
            root.EnsureVisible()
        End If

        ' *** reset loading progress status
        LoadingDrives = False
    End Sub
    '************************************************************************************************
    Private Sub showdirF_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Disposed
        ' set form load = FALSE
        FormLoaded = False
    End Sub
    '************************************************************************************************
    Private Sub tv1_ClickX() Handles tv1.ClickX
        Dim node As System.Windows.Forms.TreeNode
        node = tv1.SelectedNode
        If node Is Nothing Then Exit Sub
        ' lblFile shows the selected node's Tag path in its shortened, non-breaking form.
        lblFile.Text = s160(CStr(node.Tag))
    End Sub
    '************************************************************************************************
    Private Sub tv1_DblClick() Handles tv1.DblClick
        ' *** step 1: save posible selection
        ' *** doppelklick auf knoten .. direkt speichern
        Dim node As System.Windows.Forms.TreeNode
        ' No double-click while nodes are being added.
        If LoadingDrives Then
            BeepZ()
            Exit Sub
        End If
        node = tv1.SelectedNode
        If node Is Nothing Then Exit Sub
        ' *** zuordnungen abspeichern
        If CStr(node.Tag) <> "" Then
            ' The same checks and result as pressing OK.
            Me.cmdOk_Click(Me.cmdOk, New System.EventArgs())
        End If
    End Sub
    '************************************************************************************************
    ' NOTE: Expand is cancelable ..
    Private Sub tv1_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tv1.BeforeExpand
        Dim node As System.Windows.Forms.TreeNode
        If LoadingDrives Then Exit Sub
        On Error GoTo L1
        ' support for unlimited subdirs
        ' remove dummy node, if present
        node = e.Node
        ' Only a node whose sole child is the "-" placeholder gets loaded, so a later expand does
        ' not read the disk again.
        If node.GetNodeCount(False) <> 1 Then Exit Sub
        If node.FirstNode.Text <> "-" Then Exit Sub
        node.Nodes.RemoveAt(0)
        ' *** begin loading folder
        cmdEsc.Enabled = False
        cmdOk.Enabled = False
        LoadingDrives = True

        ScreenMousePointer = vbHourglass
        Get_Files(CStr(node.Tag), node, False)
        ScreenMousePointer = vbDefault

        LoadingDrives = False
        cmdOk.Enabled = EnableCmd
        cmdEsc.Enabled = True

L0:     ' resume exit
        Exit Sub

        ' error ******************************
L1:     MsgBoxDbg("showdirF.tv1.Expand()" & vbCrLf & Err.Description, vbExclamation, "")
        Resume L0
    End Sub
End Class
