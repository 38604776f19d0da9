' Fills a tree-view control with the network hierarchy returned by enumeration calls into
' vbntsvc5.dll. Get_Domains clears the tree, adds a root node and lets enumNet recurse: top-level
' containers get image 2, their children image 3, and most children get a placeholder child.
' Get_Server uses enumServer to walk down to the domain named in xDomain and list its servers
' under a given node, selecting the one matching xServer. Each public entry point stores the
' control in tvX and clears it afterwards, so the recursive helpers work only while one of those
' calls is running.
Option Strict Off
Option Explicit On 
Imports cyvilor

Module ENUMNET1
    ''' <summary>
    ''' Flag values for the enumeration calls; only the global scope, the connected value and the
    ''' container and all usage values are passed below.
    ''' </summary>
    Private Const RESOURCE_CONNECTED As Integer = &H1
    Private Const RESOURCE_GLOBALNET As Integer = &H2
    Private Const RESOURCE_REMEMBERED As Integer = &H3
    Private Const RESOURCE_ENUM_ALL As Integer = &HFFFF
    Private Const RESOURCEDISPLAYTYPE_DOMAIN As Integer = &H1
    Private Const RESOURCEDISPLAYTYPE_FILE As Integer = &H4
    Private Const RESOURCEDISPLAYTYPE_GENERIC As Integer = &H0
    Private Const RESOURCEDISPLAYTYPE_GROUP As Integer = &H5
    Private Const RESOURCEDISPLAYTYPE_SERVER As Integer = &H2
    Private Const RESOURCEDISPLAYTYPE_SHARE As Integer = &H3
    Private Const RESOURCETYPE_ANY As Integer = &H0
    Private Const RESOURCETYPE_DISK As Integer = &H1
    Private Const RESOURCETYPE_PRINT As Integer = &H2
    Private Const RESOURCETYPE_UNKNOWN As Integer = &HFFFF
    Private Const RESOURCEUSAGE_ALL As Integer = &H0
    Private Const RESOURCEUSAGE_CONNECTABLE As Integer = &H1
    Private Const RESOURCEUSAGE_CONTAINER As Integer = &H2
    Private Const RESOURCEUSAGE_RESERVED As Integer = &H80000000
    ''' <summary>
    ''' Key of the root node; every child key starts with its parent's key, so all keys under the
    ''' root begin with this.
    ''' </summary>
    Private Const key_root As String = "KeyRoot"

    ''' <summary>
    ''' Shared by the recursive helpers for sorting, paging and selection; holds a control only
    ''' during Get_Domains or Get_Server.
    ''' </summary>
    Private tvX As ctrl_tv
    ''' <summary>
    ''' Domain and server names set by Get_Server; enumServer matches enumerated names against them.
    ''' </summary>
    Private xDomain As String
    Private xServer As String

    ''' <summary>
    ''' Nonzero return means failure; callers also treat a zero handle as failure.
    ''' </summary>
    Private Declare Function WNet_OpenEnum Lib "vbntsvc5.dll" (ByVal dwScope As Integer, ByVal dwType As Integer, ByVal dwUsage As Integer, ByRef lpNetResource As NETRESOURCE, ByRef lphEnum As Integer) As Integer
    ''' <summary>
    ''' Fills one NETRESOURCE and copies the remote name and comment into the fixed-length strings;
    ''' callers stop on a nonzero return or when the count comes back as zero.
    ''' </summary>
    Private Declare Function WNet_EnumResource Lib "vbntsvc5.dll" (ByVal hEnum As Integer, ByRef lpcCount As Integer, ByRef lpBuffer As Byte, ByRef lpBufferSize As Integer, ByRef lpNetResource As NETRESOURCE, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef szRemoteName As String, ByVal dwRemoteNameSize As Integer, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef szComment As String, ByVal dwCommentSize As Integer) As Integer
    Private Declare Function WNet_CloseEnum Lib "vbntsvc5.dll" (ByVal hEnum As Integer) As Integer

    ''' <summary>
    ''' The NETRESOURCE passed to enumNet keeps its default field values.
    ''' </summary>
    Public Sub Get_Domains(ByVal tv1 As ctrl_tv)
        Dim ParentNode As TreeNode
        Dim netres As NETRESOURCE
        tvX = tv1
        With tvX
            .Nodes.Clear()
            ' The root uses image 1; enumNet gives nodes below it images 2 and 3.
            ParentNode = .Nodes.Add(key_root, ELS_5.LG(1132), 1)
            ParentNode.SelectedImageIndex = 1
            .SelectedNode = ParentNode
        End With

        ' Image index 2 doubles as the depth marker that tells enumNet it is at the top level.
        enumNet(netres, ParentNode, 2)
        tvX = Nothing
    End Sub

    ''' <summary>
    ''' Drops spaces, dashes and backslashes so a name can be joined into a node key, e.g. "\\SRV-01
    ''' A" becomes "SRV01A"; an empty name gives "".
    ''' </summary>
    Private Function BuildKeyString(ByVal tvKey As String) As String
        Dim I As Integer
        Dim xsub As String
        Dim xReturn As String = ""
        Dim itemCount As Integer

        itemCount = Len(tvKey)
        If itemCount = 0 Then
            BuildKeyString = ""
            Exit Function
        End If
        For I = 1 To itemCount
            xsub = Mid(tvKey, I, 1)
            If xsub <> " " AndAlso xsub <> "-" AndAlso xsub <> "\" Then
                xReturn = xReturn + xsub
            End If
        Next

        BuildKeyString = xReturn
    End Function

    ''' <summary>
    ''' Replaces each character with code 0 to 31 by "." and wraps the result as " (text)", e.g.
    ''' "Main" &amp; vbTab &amp; "PC" gives " (Main.PC)"; gives "" if no character of code 32 or
    ''' above is found.
    ''' </summary>
    Private Function BuildCommentString(ByVal xDesc As String) As String
        Dim I As Integer
        Dim xsub As String
        Dim xReturn As String = ""
        Dim itemCount As Integer
        Dim ii As Integer
        Dim bOutputFound As Boolean

        itemCount = Len(xDesc)
        If itemCount = 0 Then
            BuildCommentString = ""
            Exit Function
        End If
        For I = 1 To itemCount
            ii = Asc(Mid(xDesc, I, 1))
            Select Case ii
                Case 0 To 31
                    xReturn = xReturn + "."
                Case Else
                    xReturn = xReturn + Chr(ii)
                    bOutputFound = True
                    Exit Select
            End Select

        Next

        If Not bOutputFound Then
            BuildCommentString = ""
        Else
            BuildCommentString = " (" & xReturn & ")"
        End If

    End Function

    ''' <summary>
    ''' Adds one node per enumerated entry under ParentNode and, at the top level, recurses once
    ''' into each entry with IconIdx 3.
    ''' </summary>
    Private Sub enumNet(ByRef netres As NETRESOURCE, ByVal ParentNode As TreeNode, ByVal IconIdx As Integer)
        Dim hEnum As Integer
        Dim buf() As Byte = New Byte(511) {}
        Dim nr As NETRESOURCE = New NETRESOURCE()
        Dim cnt As Integer
        Dim cChildren As Integer
        ' Fixed-length null-filled buffers; their lengths tell the DLL how much it may write, and
        ' Remove0 trims the result.
        Dim szRemoteName As String = New String(CChar(vbNullChar), 512)
        Dim szComment As String = New String(CChar(vbNullChar), 512)
        Dim NewNode As TreeNode = Nothing

        Dim xText As String
        Dim xKey As String = ""

        On Error GoTo ErrorHandler

        ' The top level asks only for containers; deeper levels ask for all usages.
        If WNet_OpenEnum(RESOURCE_GLOBALNET, RESOURCE_CONNECTED, If(IconIdx = 2, RESOURCEUSAGE_CONTAINER, RESOURCEUSAGE_ALL), netres, hEnum) <> 0 _
         Or hEnum = 0 Then
            Exit Sub
        End If

        ' One entry is requested per call; cnt is not reset inside the loop.
        cnt = 1
        Do
            ' The buffer size is reset before every call because the call can overwrite it.
            cChildren = buf.Length
            If WNet_EnumResource(hEnum, cnt, buf(0), cChildren, nr, szRemoteName, szRemoteName.Length, szComment, szComment.Length) <> 0 _
             Or cnt = 0 Then
                Exit Do
            End If

            xText = Remove0(szRemoteName)
            xKey = ParentNode.Name & "_" & BuildKeyString(xText)
            ' Display type 1 raises IconIdx to 3, and it stays 3 for every later entry in this
            ' loop, so those entries are neither recursed into nor given image 2.
            If IconIdx = 2 AndAlso nr.dwDisplayType = 1 Then
                IconIdx += 1
            End If
            NewNode = ParentNode.Nodes.Add(xKey, xText, IconIdx)
            NewNode.SelectedImageIndex = IconIdx
            If IconIdx = 2 Then
                enumNet(nr, NewNode, 3)
                ' NodeSorted is cleared and set again for the new node after its children have
                ' been added.
                tvX.NodeSorted(NewNode, SortOrder.Ascending) = False
                tvX.NodeSorted(NewNode, SortOrder.Ascending) = True
            ElseIf IconIdx = 3 Then
                Dim bSkipContent As Boolean
                ' The placeholder is left out only when the name contains both "services" and
                ' "novell", ignoring case; otherwise the "-" child makes the node show as
                ' expandable.
                bSkipContent = InStr(1, LCase(xText), "services", CompareMethod.Text) > 0
                If bSkipContent Then
                    bSkipContent = InStr(1, LCase(xText), "novell", CompareMethod.Text) > 0
                End If
                If Not bSkipContent Then NewNode.Nodes.Add(xKey & "_x", "-")
            End If
        Loop

        ' Below the top level, after at least one node was added: if the last node lies at or past
        ' PageCount - 1, the node at PageCount - 2 is scrolled into view instead; e.g. PageCount
        ' 10 and last index 12 shows node 8.
        If IconIdx > 2 And xKey <> "" Then
            If Not NewNode Is Nothing Then
                If NewNode.Index >= tvX.PageCount - 1 Then
                    ParentNode.Nodes(tvX.PageCount - 2).EnsureVisible()
                Else
                    NewNode.EnsureVisible()
                End If
            End If
        End If

' Reached normally and through Resume, so an open handle is always closed; the early exit after a
' failed open has no handle to close.
ExitHere:
        If hEnum <> 0 Then WNet_CloseEnum(hEnum)
        Exit Sub
ErrorHandler:
        MsgBoxDbg("ENUMNET1.enumNet()" & vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "")
        Resume ExitHere

    End Sub

    ''' <summary>
    ''' Server nodes are added directly under xNode; no nodes are created for the top-level or
    ''' domain entries passed through on the way.
    ''' </summary>
    Public Sub Get_Server(ByVal tv1 As ctrl_tv, ByVal xNode As TreeNode, ByVal Domain1 As String, ByVal Server1 As String)
        Dim netres As NETRESOURCE
        xDomain = Domain1
        xServer = Server1
        tvX = tv1
        enumServer(netres, xNode, 2)
        tvX = Nothing
    End Sub
    ''' <summary>
    ''' Depth 2 recurses into each top-level container; depth 3 looks for xDomain; depth 4 adds a
    ''' node for each server under ParentNode.
    ''' </summary>
    Private Sub enumServer(ByRef netres As NETRESOURCE, ByVal ParentNode As TreeNode, ByVal IconIdx As Integer)
        Dim hEnum As Integer
        Dim buf() As Byte = New Byte(511) {}
        Dim nr As NETRESOURCE = New NETRESOURCE()
        Dim cnt As Integer
        Dim cChildren As Integer
        Dim szRemoteName As String = New String(CChar(vbNullChar), 512)
        Dim szComment As String = New String(CChar(vbNullChar), 512)
        Dim NewNode As TreeNode = Nothing

        Dim xText As String
        Dim xDesc As String
        Dim xKey As String = ""
        Dim pathname As String
        Dim sName As String = ""
        Dim bFound As Boolean

        On Error GoTo ErrorHandler

        If WNet_OpenEnum(RESOURCE_GLOBALNET, RESOURCE_CONNECTED, If(IconIdx = 2, RESOURCEUSAGE_CONTAINER, RESOURCEUSAGE_ALL), netres, hEnum) <> 0 _
         Or hEnum = 0 Then
           Exit Sub
        End If

        cnt = 1
        Do
            cChildren = buf.Length
            If WNet_EnumResource(hEnum, cnt, buf(0), cChildren, nr, szRemoteName, szRemoteName.Length, szComment, szComment.Length) <> 0 _
             Or cnt = 0 Then
                Exit Do
            End If

            xText = Remove0(szRemoteName)
            xDesc = Remove0(szComment)

            ' As in enumNet, a top-level entry with display type 1 raises IconIdx to 3, so that
            ' entry and the later ones in this loop are checked against xDomain.
            If IconIdx = 2 AndAlso nr.dwDisplayType = 1 Then
                IconIdx += 1
            End If
            If IconIdx = 2 Then
                enumServer(nr, ParentNode, 3)
            ElseIf IconIdx = 3 Then 'domain
                ' Names are compared with a plain <>; entries for other domains are skipped.
                If xText <> xDomain Then
                    Continue Do
                End If
                enumServer(nr, ParentNode, 4)
                ' Once the matching domain has been listed, the remaining entries are not
                ' enumerated.
                Exit Do
            ElseIf IconIdx = 4 Then
                ' A leading "\\" is removed and the name lowercased; e.g. "\\FileSrv" with comment
                ' "Main" shows as "filesrv (Main)", with Tag "filesrv".
                If Left(xText, 2) = "\\" Then
                    sName = LCase(Mid(xText, 3))
                Else
                    sName = LCase(xText)
                End If
                If xDesc = "" Then
                    pathname = sName
                Else
                    pathname = sName & BuildCommentString(Trim(xDesc))
                End If

                xKey = ParentNode.Name & "_" & BuildKeyString(xText)
                NewNode = ParentNode.Nodes.Add(xKey, pathname, IconIdx)
                NewNode.SelectedImageIndex = IconIdx
                NewNode.Tag = sName
                ' Records whether the requested server appeared, which decides the selection after
                ' the loop.
                If StrEqual(sName, xServer) Then
                    bFound = True
                End If
            End If
        Loop

        ' Runs only at depth 4 once at least one server was added; the parent is re-sorted before
        ' selection, so the match is found by Tag rather than by position.
        If IconIdx = 4 And xKey <> "" Then
            If Not NewNode Is Nothing Then
                tvX.NodeSorted(ParentNode, SortOrder.Ascending) = False
                tvX.NodeSorted(ParentNode, SortOrder.Ascending) = True
                If bFound Then
                    For i As Integer = 0 To ParentNode.Nodes.Count - 1
                        If CStr(ParentNode.Nodes(i).Tag) = xServer Then
                            ParentNode.EnsureVisible()
                            ParentNode.Nodes(i).EnsureVisible()
                            tvX.SelectedNode = ParentNode.Nodes(i)
                            Exit For
                        End If
                    Next
                Else
                    NewNode.EnsureVisible()
                    ParentNode.EnsureVisible()
                    tvX.SelectedNode = ParentNode
                End If
            End If
        End If

ExitHere:
        If hEnum <> 0 Then WNet_CloseEnum(hEnum)
        Exit Sub
' Shows the error text, then resumes at ExitHere so the handle is still closed.
ErrorHandler:
        MsgBoxDbg("ENUMNET1.enumServer()" & vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "")
        Resume ExitHere

    End Sub

    ''' <summary>
    ''' Pointer fields are held as 32-bit Integers; only dwDisplayType is read, because names and
    ''' comments come back through the separate string arguments.
    ''' </summary>
    Private Structure NETRESOURCE
        Dim dwScope As Integer
        Dim dwType As Integer
        Dim dwDisplayType As Integer
        Dim dwUsage As Integer
        Dim pLocalName As Integer
        Dim pRemoteName As Integer
        Dim pComment As Integer
        Dim pProvider As Integer
    End Structure
End Module
