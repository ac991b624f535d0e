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
        Public DataRow As DataRow
        Public DataCol As DataCol
        Public Node As WinForm.TreeNode
        Public Cancel, Selected As Boolean
        Public NewValue As Object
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
                Return System.Windows.Forms.Control.ModifierKeys
            End Get
        End Property

        ''' <summary>The VB runtime's StrConv, but Simplified and Traditional Chinese through ICU's uconv.</summary>
        Public Function StrConv(ByVal str As String, ByVal conversion As VbStrConv, Optional ByVal localeID As Integer = 0) As String
            If conversion = VbStrConv.SimplifiedChinese Then Return chs2py.Transliterate("Traditional-Simplified", str)
            If conversion = VbStrConv.TraditionalChinese Then Return chs2py.Transliterate("Simplified-Traditional", str)
            Return Microsoft.VisualBasic.Strings.StrConv(str, conversion, localeID)
        End Function

        ''' <summary>This machine's identity: /etc/machine-id where it has one, else its name.</summary>
        Public ReadOnly Property ComputerId As String
            Get
                Dim id = If(File.Exists("/etc/machine-id"), File.ReadAllText("/etc/machine-id").Trim(), "")
                Return If(id > "", id, Environment.MachineName)
            End Get
        End Property

        ''' <summary>AES, its key and IV hashed from the two strings.</summary>
        Private Function Cipher(ByVal key1 As String, ByVal key2 As String) As Security.Cryptography.Aes
            Dim a = Security.Cryptography.Aes.Create()
            a.Key = Security.Cryptography.SHA256.Create().ComputeHash(System.Text.Encoding.UTF8.GetBytes(key1))
            a.IV = Security.Cryptography.MD5.Create().ComputeHash(System.Text.Encoding.UTF8.GetBytes(key2))
            Return a
        End Function

        ''' <summary>The text enciphered by the two keys, as Base64; the same text gives the same result, "" stays "".</summary>
        Public Function EncryptText(ByVal text As String, ByVal key1 As String, ByVal key2 As String) As String
            If text = "" Then Return ""
            Dim b = System.Text.Encoding.UTF8.GetBytes(text)
            Using a = Cipher(key1, key2), t = a.CreateEncryptor()
                Return Convert.ToBase64String(t.TransformFinalBlock(b, 0, b.Length))
            End Using
        End Function

        ''' <summary>
        ''' Stand-in for the maker's decipher of registration codes, which cannot be had: only the
        ''' licence check calls it, and it refuses every text ("").
        ''' </summary>
        Public Function DecryptText(ByVal text As String, ByVal key1 As String, ByVal key2 As String) As String
            Return ""
        End Function

        ''' <summary>WMI ("winmgmts:…") is the stand-in Wmi; any other path goes to the VB runtime.</summary>
        Public Function GetObject(Optional ByVal PathName As String = Nothing, Optional ByVal [Class] As String = Nothing) As Object
            If PathName IsNot Nothing AndAlso PathName.StartsWith("winmgmts:", StringComparison.OrdinalIgnoreCase) Then Return New Wmi
            Return Interaction.GetObject(PathName, [Class])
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

    ''' <summary>The project's settings, lines "name&lt;TAB&gt;value" in config.txt of the project folder.</summary>
    Public Class ProjectConfiguration
        Private Function Values() As Dictionary(Of String, String)
            Dim d As New Dictionary(Of String, String)
            If File.Exists(ProjectPath & "config.txt") Then
                For Each l In File.ReadAllLines(ProjectPath & "config.txt").Select(Function(x) x.Split({vbTab(0)}, 2))
                    d(l(0)) = l(1)
                Next
            End If
            Return d
        End Function

        Public Function GetConfigValue(ByVal name As String, ByVal defaultValue As String) As String
            Dim v As String = Nothing
            Return If(Values().TryGetValue(name, v), v, defaultValue)
        End Function

        Public Sub SaveConfigValue(ByVal name As String, ByVal value As String)
            Dim d = Values()
            d(name) = value
            File.WriteAllLines(ProjectPath & "config.txt", d.Select(Function(p) p.Key & vbTab & p.Value))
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
            Host.SaveLayout()
        End Sub
    End Class

    Public Class ColumnCommands
        ''' <summary>Moves the current column of the main table.</summary>
        Public Sub MoveLeft()
            MainTable.MoveColumn(-1)
        End Sub

        Public Sub MoveRight()
            MainTable.MoveColumn(1)
        End Sub
    End Class

End Namespace
