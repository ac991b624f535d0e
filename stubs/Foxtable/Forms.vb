' Stand-in for the host platform (not the real host): forms and their controls as plain objects.
' Nothing is drawn; a form holds its controls and form tables, and its events run the bound handlers.

Namespace Foxtable

    Public Class Form
        Public ReadOnly Name As String
        Public Text As String
        Public ReadOnly Controls As New ControlCollection
        Private _opened As Boolean
        Private ReadOnly _dropDownBox As New WinForm.DropDownBox
        ''' <summary>The form and control of the box this form drops down from, as design.txt's dropdown line gives them.</summary>
        Friend DropDownFrom As String()
        Public DropTable As Table
        Friend ReadOnly Trees As New List(Of String())
        ''' <summary>design.txt's control lines of this form: "control FORM TYPE NAME[=TABLE:COLUMN] …".</summary>
        Friend ReadOnly Design As New List(Of String())

        Public Sub New(ByVal name As String)
            Me.Name = name
            Text = name
        End Sub

        Public ReadOnly Property Opened As Boolean
            Get
                Return _opened
            End Get
        End Property

        ''' <summary>The box this form drops down from, else a box of its own.</summary>
        Public ReadOnly Property DropDownBox As WinForm.DropDownBox
            Get
                Return If(DropDownFrom Is Nothing, _dropDownBox, CType(Forms(DropDownFrom(0)).Controls(DropDownFrom(1)), WinForm.DropDownBox))
            End Get
        End Property

        ''' <summary>Makes the controls afresh, as design.txt gives them.</summary>
        Friend Sub MakeControls()
            Controls.Clear()
            For Each w In Design
                For Each n In w.Skip(3)
                    Dim c = CType(Activator.CreateInstance(GetType(WinForm.Control).Assembly.GetType("Foxtable.WinForm." & w(2), True)), WinForm.Control)
                    c.Name = n.Split("="c)(0)
                    If n.Contains("=") Then c.Binding = n.Split("="c)(1).Split(":"c)
                    Controls.Add(c.Name, c)
                Next
            Next
        End Sub

        ''' <summary>BeforeActive may cancel; then Load, AfterLoad and Activated run.</summary>
        Public Sub Open(Optional ByVal x As Integer = 0, Optional ByVal y As Integer = 0)
            If Opened Then
                Host.FireFormEvent(Me, "-", "Activated")
                Return
            End If
            If Host.FireFormEvent(Me, "-", "BeforeActive").Cancel Then Return
            _opened = True
            Host.Print("打开窗口 " & Name)
            For Each t In Trees
                Dim tv = CType(Controls(t(0)), WinForm.TreeView)
                Dim source = DataTables(t(1))
                tv.BuildTree(New DataTable(t(1), source.ConnectionName, Connections(source.ConnectionName).Query("SELECT * FROM [" & t(1) & "]")), t(2))
                If t.Length > 3 Then tv.Nodes.Insert(t(3), 0)
            Next
            For Each ev In {"Load", "AfterLoad", "Activated"}
                Host.FireFormEvent(Me, "-", ev)
            Next
        End Sub

        ''' <summary>Closes the form; opened again, it starts with its controls as design.txt makes them.</summary>
        Public Sub Close()
            If Not Opened Then Return
            _opened = False
            Host.Print("关闭窗口 " & Name)
            MakeControls()
        End Sub
    End Class

    Public Class FormCollection
        Inherits NamedCollection(Of Form)

        Public Sub New()
            MyBase.New("窗口")
        End Sub
    End Class

    Public Class ControlCollection
        Inherits NamedCollection(Of WinForm.Control)

        Public Sub New()
            MyBase.New("控件")
        End Sub
    End Class

End Namespace

Namespace Foxtable.WinForm

    ''' <summary>
    ''' A control: Value and Text are one value, a bound control's the cell of its table's current row;
    ''' ComboList items are split by "|".
    ''' </summary>
    Public Class Control
        Public Name As String
        Public Binding As String()
        Private _value As Object

        Public Property Value As Object
            Get
                If Binding Is Nothing Then Return _value
                Dim r = Tables(Binding(0)).Current
                Return If(r Is Nothing, Nothing, r(Binding(1)))
            End Get
            Set(ByVal v As Object)
                If Binding Is Nothing Then _value = v Else Tables(Binding(0)).Current(Binding(1)) = v
            End Set
        End Property
        Public Enabled As Boolean = True
        Public Visible As Boolean = True
        Public ComboList As String = ""

        Public Property Text As String
            Get
                Return If(Value Is Nothing, "", CStr(Value))
            End Get
            Set(ByVal v As String)
                Value = v
            End Set
        End Property

        ''' <summary>
        ''' An index of -1 throws here, because the split list has no such item, whereas a WinForms
        ''' ComboBox takes -1 to clear its selection; the property also cannot be read here, unlike
        ''' the WinForms one.
        ''' </summary>
        Public WriteOnly Property SelectedIndex As Integer
            Set(ByVal i As Integer)
                Value = ComboList.Split("|"c)(i)
            End Set
        End Property

        ''' <summary>The control itself stands for the underlying WinForms control.</summary>
        Public ReadOnly Property BaseControl As Object
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property SelectedValue As Object
            Get
                Return Value
            End Get
        End Property

        Public Overridable Function Describe() As String
            Return Text & If(ComboList > "", " [列表 " & ComboList & "]", "") & If(Enabled, "", " [禁用]") & If(Visible, "", " [隐藏]")
        End Function
    End Class

    Public Class TextBox
        Inherits Control
    End Class

    Public Class ComboBox
        Inherits Control
    End Class

    Public Class DropDownBox
        Inherits Control

        Public Sub CloseDropdown()
            Host.Print("下拉窗口关闭: " & Text)
        End Sub

        Public Sub WriteValue()
        End Sub
    End Class

    Public Class TreeNode
        Public Name As String
        Public Checked As Boolean
        Public ParentNode As TreeNode
        Public ReadOnly Nodes As New TreeNodeCollection(Me)
        Public DataRow As DataRow
        Friend Owner As TreeView

        Public Property Text As String
            Get
                Return Name
            End Get
            Set(ByVal value As String)
                Name = value
            End Set
        End Property

        Public ReadOnly Property Level As Integer
            Get
                Return If(ParentNode Is Nothing, 0, ParentNode.Level + 1)
            End Get
        End Property

        Public ReadOnly Property FullPath As String
            Get
                Return If(ParentNode Is Nothing, Name, ParentNode.FullPath & "\" & Name)
            End Get
        End Property

        Public Sub Delete()
            If ParentNode Is Nothing Then Owner.Nodes.Remove(Me) Else ParentNode.Nodes.Remove(Me)
            If Owner.SelectedNode Is Me Then Owner.SelectedNode = Nothing
        End Sub
    End Class

    Public Class TreeNodeCollection
        Inherits List(Of TreeNode)
        Private ReadOnly _parent As TreeNode
        Friend Owner As TreeView

        Friend Sub New(ByVal parent As TreeNode)
            _parent = parent
        End Sub

        Public Overloads Function Add(ByVal text As String) As TreeNode
            Return Insert(text, Count)
        End Function

        Public Overloads Function Insert(ByVal text As String, ByVal index As Integer) As TreeNode
            Dim n As New TreeNode With {.Name = text, .ParentNode = _parent, .Owner = If(_parent Is Nothing, Owner, _parent.Owner)}
            n.Nodes.Owner = n.Owner
            MyBase.Insert(index, n)
            Return n
        End Function
    End Class

    ''' <summary>A tree of real nodes; BuildTree groups rows by the columns "a|b|…", one level each.</summary>
    Public Class TreeView
        Inherits Control
        Public ReadOnly Nodes As New TreeNodeCollection(Nothing)
        Public SelectedNode As TreeNode

        Public Sub New()
            Nodes.Owner = Me
        End Sub

        Public ReadOnly Property AllNodes As List(Of TreeNode)
            Get
                Dim all As New List(Of TreeNode)
                Dim walk As Action(Of TreeNodeCollection) = Sub(ns)
                                                                For Each n In ns
                                                                    all.Add(n)
                                                                    walk(n.Nodes)
                                                                Next
                                                            End Sub
                walk(Nodes)
                Return all
            End Get
        End Property

        Public Sub BuildTree(ByVal source As Object, ByVal columns As String)
            Dim table As DataTable = If(TypeOf source Is String, DataTables(CStr(source)), CType(source, DataTable))
            Nodes.Clear()
            SelectedNode = Nothing
            For Each r In table.DataRows
                Dim level = Nodes
                For Each c In columns.Split("|"c)
                    Dim v = If(r(c), "").ToString()
                    If v = "" Then Exit For
                    Dim n = level.Find(Function(x) x.Name = v)
                    If n Is Nothing Then
                        n = level.Add(v)
                        n.DataRow = r
                    End If
                    level = n.Nodes
                Next
            Next
        End Sub

        ''' <summary>
        ''' The body is empty and the tree keeps no expanded state, unlike the WinForms TreeView,
        ''' where ExpandAll expands every node in the tree.
        ''' </summary>
        Public Sub ExpandAll()
        End Sub

        Public Overrides Function Describe() As String
            Return String.Join(Environment.NewLine, AllNodes.Select(Function(n) New String(" "c, n.Level * 2) & If(n.Checked, "[x] ", "[ ] ") & n.Name))
        End Function
    End Class

    Public Class WebBrowser
        Inherits Control
        Public Address As String
        Public ScriptErrorsSuppressed As Boolean

        ''' <summary>
        ''' Only the address is stored and nothing is fetched or shown, unlike a real WebBrowser
        ''' control, where Navigate loads the page at that address.
        ''' </summary>
        Public Sub Navigate(ByVal url As String)
            Address = url
        End Sub

        Public Overrides Function Describe() As String
            Return Address
        End Function
    End Class

End Namespace
