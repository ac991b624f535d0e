<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Opens a fresh copy of project/ in the host, as bin/Foxtable.exe does, and types commands.</summary>
Public MustInherit Class HostTest
    Implements IDisposable
    Protected ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "lawfare-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly Output As New StringWriter
    Protected ReadOnly Opening As String

    Protected Sub New()
        Directory.CreateDirectory(Folder)
        For Each f In Directory.GetFiles(Path.Combine(ApplicationPath, "..", "project"))
            If Not f.EndsWith(".mdb") Then File.Copy(f, Path.Combine(Folder, Path.GetFileName(f)))
        Next
        Host.Out = Output
        Host.Open(Folder)
        Opening = Output.ToString()
    End Sub

    ''' <summary>What the host printed for these commands.</summary>
    Protected Function Run(ByVal ParamArray lines() As String) As String
        Output.GetStringBuilder().Clear()
        For Each l In lines
            Host.Run(l)
        Next
        Return Output.ToString()
    End Function

    ''' <summary>The first value of the SQL on the connection, the values bound as @p0, @p1, ….</summary>
    Protected Function Scalar(ByVal sql As String, ByVal connection As String, ByVal ParamArray values() As Object) As Object
        Dim v = Connections(connection).Execute(sql, values, True)
        Return If(IsDBNull(v), Nothing, v)
    End Function

    Protected Function Scalar(ByVal sql As String) As Object
        Return Scalar(sql, "sqldb")
    End Function

    ''' <summary>Runs the SQL on sqldb, then loads every table again.</summary>
    Protected Sub Seed(ByVal ParamArray sql() As String)
        For Each s In sql
            Scalar(s)
        Next
        For Each t In DataTables.Values
            t.Load()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Host.Close()
        Directory.Delete(Folder, True)
    End Sub
End Class
