' Stand-in for the host platform (not the real host): the global members that the parts reach through
' Imports Foxtable, the event arguments, and the host's commands object Syscmd.
Imports System.Reflection

Namespace Foxtable

    ''' <summary>Every event's argument: the host fills what it has for the event.</summary>
    Public Class HostEventArgs
        Inherits EventArgs
        Public Form As Form
        Public Table As Table
        Public Row As Row
        Public Col As Col
        Public DataTable As DataTable
        Public DataRow As DataRow
        Public DataCol As DataCol
        Public Node As WinForm.TreeNode
        Public Sender As Object
        Public Cancel, Selected As Boolean
        Public NewValue, OldValue As Object
        Public Style, Name, ConnectionString, ProjectPath, DataTableName, SubFolder As String
    End Class

    Public Class RowColEventArgs : Inherits HostEventArgs : End Class
    Public Class TableEventArgs : Inherits HostEventArgs : End Class
    Public Class DataColEventArgs : Inherits HostEventArgs : End Class
    Public Class DrawCellEventArgs : Inherits HostEventArgs : End Class
    Public Class BeforeAttachFileEvents : Inherits HostEventArgs : End Class
    Public Class BeforeConnectOuterDataSourceEventArgs : Inherits HostEventArgs : End Class
    Public Class BeforeLoadOuterTableEventArgs : Inherits HostEventArgs : End Class
    Public Class BeforeCloseProjectEventArgs : Inherits HostEventArgs : End Class
    Public Class RibbonButtonEventArgs : Inherits HostEventArgs : End Class
    Public Class FormEventArgs : Inherits HostEventArgs : End Class
    Public Class ControlEventArgs : Inherits HostEventArgs : End Class
    Public Class TreeViewEventArgs : Inherits HostEventArgs : End Class
    Public Class DropDownClosedEventArgs : Inherits HostEventArgs : End Class

    Public Module OO_00oOO
        Public ReadOnly Tables As New TableCollection
        Public ReadOnly DataTables As New DataTableCollection
        Public ReadOnly Forms As New FormCollection
        Public ReadOnly Functions As New FunctionCollection
        Public ReadOnly Connections As New ConnectionCollection
        Public ReadOnly FileSys As New FileSystem
        Public ReadOnly Syscmd As New SystemCommands
        Public ReadOnly Rand As New RandomText
        Public MainTable As Table
        ''' <summary>The project folder, ending with the separator.</summary>
        Public ProjectPath As String = ""
        Public ApplicationPath As String = AppDomain.CurrentDomain.BaseDirectory

        Public Function Round2(ByVal value As Double, Optional ByVal digits As Integer = 0) As Double
            Return Math.Round(value, digits, MidpointRounding.AwayFromZero)
        End Function

        Public ReadOnly Property PublishDate As Date
            Get
                Return If(Host.Setting("PublishDate") > "", Date.Parse(Host.Setting("PublishDate"), Globalization.CultureInfo.InvariantCulture), Nothing)
            End Get
        End Property

        Public ReadOnly Property UpdatePath As String
            Get
                Return Host.Setting("UpdatePath")
            End Get
        End Property

        Public ReadOnly Property RemoteUpdate As Boolean
            Get
                Return Host.Setting("RemoteUpdate") = "True"
            End Get
        End Property

        Public ReadOnly Property ModifierKey As System.Windows.Forms.Keys
            Get
                Throw New NotImplementedException("issue 8")
            End Get
        End Property

        Public ReadOnly Property ComputerId As String
            Get
                Throw New NotImplementedException("issue 5")
            End Get
        End Property

        Public Function EncryptText(ByVal text As String, ByVal key1 As String, ByVal key2 As String) As String
            Throw New NotImplementedException("issue 5")
        End Function

        Public Function DecryptText(ByVal text As String, ByVal key1 As String, ByVal key2 As String) As String
            Throw New NotImplementedException("issue 5")
        End Function

        Public ReadOnly ProjectConfig As New ProjectConfiguration

        ''' <summary>Opens an address or file: here it prints what it would open.</summary>
        Public Class Process
            Public File As String

            Public Sub Start()
                Host.Print("打开 " & File)
            End Sub
        End Class
    End Module

    Public Class ProjectConfiguration
        Public Function GetConfigValue(ByVal name As String, ByVal defaultValue As String) As String
            Throw New NotImplementedException("issue 5")
        End Function

        Public Sub SaveConfigValue(ByVal name As String, ByVal value As String)
            Throw New NotImplementedException("issue 5")
        End Sub
    End Class

    ''' <summary>The global functions of the project, by the names that the definition gives them.</summary>
    Public Class FunctionCollection
        Inherits Dictionary(Of String, MethodInfo)

        Public Function Execute(ByVal name As String, ByVal ParamArray args() As Object) As Object
            Dim m As MethodInfo = Nothing
            If Not TryGetValue(name, m) Then Throw New ArgumentException("没有函数 " & name)
            Return Host.Invoke(m, {args})
        End Function
    End Class

    Public Class FileSystem
        Public Sub WriteAllText(ByVal path As String, ByVal text As String)
            File.WriteAllText(path, text)
        End Sub

        Public Function ReadAllText(ByVal path As String) As String
            Return File.ReadAllText(path)
        End Function

        Public Sub CopyFile(ByVal source As String, ByVal target As String, Optional ByVal overwrite As Boolean = False)
            File.Copy(source, target, overwrite)
        End Sub

        Public Function FileExists(ByVal path As String) As Boolean
            Return File.Exists(path)
        End Function

        Public Sub DeleteFile(ByVal path As String)
            File.Delete(path)
        End Sub
    End Class

    Public Class SystemCommands
        Public ReadOnly Project As New ProjectCommands
        Public ReadOnly Column As New ColumnCommands
    End Class

    Public Class ProjectCommands
        ''' <summary>Closes the project: BeforeCloseProject runs, and the host takes no more commands.</summary>
        Public Sub [Exit]()
            Host.Close()
        End Sub

        Public Sub Update()
            Throw New NotImplementedException("issue 3")
        End Sub
    End Class

    Public Class ColumnCommands
        Public Sub MoveLeft()
            Throw New NotImplementedException("issue 3")
        End Sub

        Public Sub MoveRight()
            Throw New NotImplementedException("issue 3")
        End Sub
    End Class

End Namespace
