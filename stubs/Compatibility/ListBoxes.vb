' Stand-in for ListBoxItem, DirListBox and DriveListBox of Microsoft.VisualBasic.Compatibility.VB6.

' An item of a list or combo box with its VB6 item data.
Public Class ListBoxItem
    Public ItemString As String
    Public ItemData As Integer

    Public Sub New(ByVal ItemString As String, ByVal ItemData As Integer)
        Me.ItemString = ItemString
        Me.ItemData = ItemData
    End Sub

    Public Overrides Function ToString() As String
        Return ItemString
    End Function
End Class

' The subfolders of Path. Path takes a full path or one relative to the current Path ("..").
Public Class DirListBox
    Inherits ListBox
    Private m_Path As String = IO.Directory.GetCurrentDirectory()
    Private m_Dirs() As String = {}

    Public Property Path() As String
        Get
            Return m_Path
        End Get
        Set(ByVal Value As String)
            Dim Sep As String = If(m_Path.Contains("\"), "\", IO.Path.DirectorySeparatorChar)
            Dim NewPath As String = Value
            If Value = ".." Then
                Dim i As Integer = m_Path.TrimEnd("\"c, "/"c).LastIndexOfAny("\/".ToCharArray())
                NewPath = If(i < 0, m_Path, m_Path.Substring(0, i + 1))
            ElseIf Not (Value.Contains(":") OrElse Value.StartsWith("\") OrElse Value.StartsWith("/")) Then
                NewPath = m_Path.TrimEnd("\"c, "/"c) & Sep & Value
            End If
            ' A drive path ("c:\x") is the root's folder ("/x") where the system has no drives.
            If NewPath Like "[A-Za-z]:*" AndAlso IO.Path.DirectorySeparatorChar = "/"c Then NewPath = "/" & NewPath.Substring(2).Replace("\"c, "/"c).TrimStart("/"c)
            Dim Dirs() As String = IO.Directory.GetDirectories(NewPath)
            Array.Sort(Dirs, StringComparer.OrdinalIgnoreCase)
            Sep = If(NewPath.Contains("\"), "\", IO.Path.DirectorySeparatorChar)
            For i As Integer = 0 To Dirs.Length - 1
                Dirs(i) = NewPath.TrimEnd("\"c, "/"c) & Sep & IO.Path.GetFileName(Dirs(i))
            Next
            m_Path = NewPath
            m_Dirs = Dirs
            Items.Clear()
            Items.AddRange(Dirs)
        End Set
    End Property

    Public ReadOnly Property DirListCount() As Integer
        Get
            Return m_Dirs.Length
        End Get
    End Property

    Public ReadOnly Property DirList(ByVal Index As Integer) As String
        Get
            If Index = -1 Then Return m_Path
            Return m_Dirs(Index)
        End Get
    End Property
End Class

' The drives as "c:" and so on. Where the system has no drive letters (Mono on Linux), "c:" stands
' for the root, as DirListBox maps it.
Public Class DriveListBox
    Inherits ComboBox

    Public Sub New()
        For Each d As IO.DriveInfo In IO.DriveInfo.GetDrives()
            If d.Name.Length >= 2 AndAlso d.Name(1) = ":"c Then Items.Add(LCase(d.Name.Substring(0, 2)))
        Next
        If Items.Count = 0 Then Items.Add("c:")
    End Sub
End Class
