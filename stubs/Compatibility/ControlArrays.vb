' Stand-in for the control arrays of Microsoft.VisualBasic.Compatibility.VB6 (BaseControlArray and
' the typed arrays the parts use): elements are kept by index, and each array raises the events of
' its elements that the code handles, with the element as sender.
Public MustInherit Class BaseControlArray
    Inherits Component
    Implements ISupportInitialize

    Private ReadOnly m_Items As New SortedList(Of Short, Object)
    Private ReadOnly m_Indexes As New Dictionary(Of Object, Short)

    Public Sub New()
    End Sub

    Public Sub New(ByVal Container As IContainer)
        Container.Add(Me)
    End Sub

    Protected Function BaseGetItem(ByVal Index As Short) As Object
        Return m_Items(Index)
    End Function

    Public Function GetIndex(ByVal o As Object) As Short
        Return m_Indexes(o)
    End Function

    Public Sub SetIndex(ByVal o As Object, ByVal Index As Short)
        If m_Indexes.ContainsKey(o) Then m_Items.Remove(m_Indexes(o)) Else HookUpControlEvents(o)
        m_Items(Index) = o
        m_Indexes(o) = Index
    End Sub

    ' Load makes a new element like the lowest one, on the same container, not yet visible.
    Public Sub Load(ByVal Index As Short)
        If m_Items.ContainsKey(Index) Then Throw New ArgumentException("Object already loaded")
        Dim Src As Control = DirectCast(m_Items.Values(0), Control)
        Dim c As Control = DirectCast(Activator.CreateInstance(Src.GetType()), Control)
        For Each p As PropertyDescriptor In TypeDescriptor.GetProperties(Src)
            If p.IsReadOnly OrElse p.Name = "Name" OrElse p.Name = "Visible" OrElse p.Name = "TabIndex" Then Continue For
            If Not p.ShouldSerializeValue(Src) Then Continue For
            Try
                p.SetValue(c, p.GetValue(Src))
            Catch
            End Try
        Next
        c.Visible = False
        If Src.Parent IsNot Nothing Then Src.Parent.Controls.Add(c)
        SetIndex(c, Index)
    End Sub

    Public Sub Unload(ByVal Index As Short)
        Dim o As Object = m_Items(Index)
        m_Items.Remove(Index)
        m_Indexes.Remove(o)
        Dim c As Control = TryCast(o, Control)
        If c IsNot Nothing Then
            If c.Parent IsNot Nothing Then c.Parent.Controls.Remove(c)
            c.Dispose()
        End If
    End Sub

    Protected Overridable Sub HookUpControlEvents(ByVal o As Object)
    End Sub

    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit
    End Sub
End Class

Public Class LabelArray
    Inherits BaseControlArray
    Public Event DoubleClick As EventHandler
    Public Sub New()
    End Sub
    Public Sub New(ByVal Container As IContainer)
        MyBase.New(Container)
    End Sub
    Default Public ReadOnly Property Item(ByVal Index As Short) As Label
        Get
            Return DirectCast(BaseGetItem(Index), Label)
        End Get
    End Property
    Protected Overrides Sub HookUpControlEvents(ByVal o As Object)
        AddHandler DirectCast(o, Label).DoubleClick, Sub(s, e) RaiseEvent DoubleClick(s, e)
    End Sub
End Class

Public Class TextBoxArray
    Inherits BaseControlArray
    Public Event Enter As EventHandler
    Public Event Leave As EventHandler
    Public Event TextChanged As EventHandler
    Public Event KeyPress As KeyPressEventHandler
    Public Event KeyDown As KeyEventHandler
    Public Event KeyUp As KeyEventHandler
    Public Event MouseDown As MouseEventHandler
    Public Sub New()
    End Sub
    Public Sub New(ByVal Container As IContainer)
        MyBase.New(Container)
    End Sub
    Default Public ReadOnly Property Item(ByVal Index As Short) As TextBox
        Get
            Return DirectCast(BaseGetItem(Index), TextBox)
        End Get
    End Property
    Protected Overrides Sub HookUpControlEvents(ByVal o As Object)
        Dim c As TextBox = DirectCast(o, TextBox)
        AddHandler c.Enter, Sub(s, e) RaiseEvent Enter(s, e)
        AddHandler c.Leave, Sub(s, e) RaiseEvent Leave(s, e)
        AddHandler c.TextChanged, Sub(s, e) RaiseEvent TextChanged(s, e)
        AddHandler c.KeyPress, Sub(s, e) RaiseEvent KeyPress(s, e)
        AddHandler c.KeyDown, Sub(s, e) RaiseEvent KeyDown(s, e)
        AddHandler c.KeyUp, Sub(s, e) RaiseEvent KeyUp(s, e)
        AddHandler c.MouseDown, Sub(s, e) RaiseEvent MouseDown(s, e)
    End Sub
End Class

Public Class CheckBoxArray
    Inherits BaseControlArray
    Public Event CheckStateChanged As EventHandler
    Public Sub New()
    End Sub
    Public Sub New(ByVal Container As IContainer)
        MyBase.New(Container)
    End Sub
    Default Public ReadOnly Property Item(ByVal Index As Short) As CheckBox
        Get
            Return DirectCast(BaseGetItem(Index), CheckBox)
        End Get
    End Property
    Protected Overrides Sub HookUpControlEvents(ByVal o As Object)
        AddHandler DirectCast(o, CheckBox).CheckStateChanged, Sub(s, e) RaiseEvent CheckStateChanged(s, e)
    End Sub
End Class

Public Class RadioButtonArray
    Inherits BaseControlArray
    Public Event CheckedChanged As EventHandler
    Public Event Click As EventHandler
    Public Sub New()
    End Sub
    Public Sub New(ByVal Container As IContainer)
        MyBase.New(Container)
    End Sub
    Default Public ReadOnly Property Item(ByVal Index As Short) As RadioButton
        Get
            Return DirectCast(BaseGetItem(Index), RadioButton)
        End Get
    End Property
    Protected Overrides Sub HookUpControlEvents(ByVal o As Object)
        Dim c As RadioButton = DirectCast(o, RadioButton)
        AddHandler c.CheckedChanged, Sub(s, e) RaiseEvent CheckedChanged(s, e)
        AddHandler c.Click, Sub(s, e) RaiseEvent Click(s, e)
    End Sub
End Class

Public Class ButtonArray
    Inherits BaseControlArray
    Public Event Click As EventHandler
    Public Event KeyDown As KeyEventHandler
    Public Sub New()
    End Sub
    Public Sub New(ByVal Container As IContainer)
        MyBase.New(Container)
    End Sub
    Default Public ReadOnly Property Item(ByVal Index As Short) As Button
        Get
            Return DirectCast(BaseGetItem(Index), Button)
        End Get
    End Property
    Protected Overrides Sub HookUpControlEvents(ByVal o As Object)
        Dim c As Button = DirectCast(o, Button)
        AddHandler c.Click, Sub(s, e) RaiseEvent Click(s, e)
        AddHandler c.KeyDown, Sub(s, e) RaiseEvent KeyDown(s, e)
    End Sub
End Class

Public Class ToolStripMenuItemArray
    Inherits BaseControlArray
    Public Event Click As EventHandler
    Public Sub New()
    End Sub
    Public Sub New(ByVal Container As IContainer)
        MyBase.New(Container)
    End Sub
    Default Public ReadOnly Property Item(ByVal Index As Short) As ToolStripMenuItem
        Get
            Return DirectCast(BaseGetItem(Index), ToolStripMenuItem)
        End Get
    End Property
    Protected Overrides Sub HookUpControlEvents(ByVal o As Object)
        AddHandler DirectCast(o, ToolStripMenuItem).Click, Sub(s, e) RaiseEvent Click(s, e)
    End Sub
End Class

Public Class ComboBoxArray
    Inherits BaseControlArray
    Public Event SelectedIndexChanged As EventHandler
    Public Event Enter As EventHandler
    Public Event KeyDown As KeyEventHandler
    Public Sub New()
    End Sub
    Public Sub New(ByVal Container As IContainer)
        MyBase.New(Container)
    End Sub
    Default Public ReadOnly Property Item(ByVal Index As Short) As ComboBox
        Get
            Return DirectCast(BaseGetItem(Index), ComboBox)
        End Get
    End Property
    Protected Overrides Sub HookUpControlEvents(ByVal o As Object)
        Dim c As ComboBox = DirectCast(o, ComboBox)
        AddHandler c.SelectedIndexChanged, Sub(s, e) RaiseEvent SelectedIndexChanged(s, e)
        AddHandler c.Enter, Sub(s, e) RaiseEvent Enter(s, e)
        AddHandler c.KeyDown, Sub(s, e) RaiseEvent KeyDown(s, e)
    End Sub
End Class

Public Class ListViewArray
    Inherits BaseControlArray
    Public Event SelectedIndexChanged As EventHandler
    Public Event DoubleClick As EventHandler
    Public Event KeyDown As KeyEventHandler
    Public Event Enter As EventHandler
    Public Sub New()
    End Sub
    Public Sub New(ByVal Container As IContainer)
        MyBase.New(Container)
    End Sub
    Default Public ReadOnly Property Item(ByVal Index As Short) As ListView
        Get
            Return DirectCast(BaseGetItem(Index), ListView)
        End Get
    End Property
    Protected Overrides Sub HookUpControlEvents(ByVal o As Object)
        Dim c As ListView = DirectCast(o, ListView)
        AddHandler c.SelectedIndexChanged, Sub(s, e) RaiseEvent SelectedIndexChanged(s, e)
        AddHandler c.DoubleClick, Sub(s, e) RaiseEvent DoubleClick(s, e)
        AddHandler c.KeyDown, Sub(s, e) RaiseEvent KeyDown(s, e)
        AddHandler c.Enter, Sub(s, e) RaiseEvent Enter(s, e)
    End Sub
End Class

Public Class ListBoxArray
    Inherits BaseControlArray
    Public Event SelectedIndexChanged As EventHandler
    Public Event KeyDown As KeyEventHandler
    Public Sub New()
    End Sub
    Public Sub New(ByVal Container As IContainer)
        MyBase.New(Container)
    End Sub
    Default Public ReadOnly Property Item(ByVal Index As Short) As ListBox
        Get
            Return DirectCast(BaseGetItem(Index), ListBox)
        End Get
    End Property
    Protected Overrides Sub HookUpControlEvents(ByVal o As Object)
        Dim c As ListBox = DirectCast(o, ListBox)
        AddHandler c.SelectedIndexChanged, Sub(s, e) RaiseEvent SelectedIndexChanged(s, e)
        AddHandler c.KeyDown, Sub(s, e) RaiseEvent KeyDown(s, e)
    End Sub
End Class

Public Class GroupBoxArray
    Inherits BaseControlArray
    Public Sub New()
    End Sub
    Public Sub New(ByVal Container As IContainer)
        MyBase.New(Container)
    End Sub
    Default Public ReadOnly Property Item(ByVal Index As Short) As GroupBox
        Get
            Return DirectCast(BaseGetItem(Index), GroupBox)
        End Get
    End Property
End Class

Public Class PictureBoxArray
    Inherits BaseControlArray
    Public Event DoubleClick As EventHandler
    Public Sub New()
    End Sub
    Public Sub New(ByVal Container As IContainer)
        MyBase.New(Container)
    End Sub
    Default Public ReadOnly Property Item(ByVal Index As Short) As PictureBox
        Get
            Return DirectCast(BaseGetItem(Index), PictureBox)
        End Get
    End Property
    Protected Overrides Sub HookUpControlEvents(ByVal o As Object)
        AddHandler DirectCast(o, PictureBox).DoubleClick, Sub(s, e) RaiseEvent DoubleClick(s, e)
    End Sub
End Class

Public Class ProgressBarArray
    Inherits BaseControlArray
    Public Sub New()
    End Sub
    Public Sub New(ByVal Container As IContainer)
        MyBase.New(Container)
    End Sub
    Default Public ReadOnly Property Item(ByVal Index As Short) As ProgressBar
        Get
            Return DirectCast(BaseGetItem(Index), ProgressBar)
        End Get
    End Property
End Class
