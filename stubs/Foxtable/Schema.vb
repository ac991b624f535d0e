' Stand-in for the host platform (not the real host): changes to the tables of a data source, made
' with SQLite's CREATE TABLE and ALTER TABLE ADD COLUMN.

Namespace Foxtable

    Public Enum ADOXType
        Text
        DateTime
        YesNo
        Master
    End Enum

    ''' <summary>A table of a data source: a column added to an existing table is added at once.</summary>
    Public Class ADOXTable
        Friend ReadOnly Name As String
        Friend ReadOnly Columns As New List(Of String)
        Private ReadOnly _connection As Connection

        Friend Sub New(ByVal name As String, ByVal connection As Connection)
            Me.Name = name
            _connection = connection
        End Sub

        Public Sub AddColumn(ByVal name As String, ByVal type As ADOXType, Optional ByVal length As Integer = 0)
            Dim column = "[" & name & "] " & {"TEXT", "DATETIME", "BIT DEFAULT 0", "INTEGER"}(type)
            If _connection Is Nothing Then
                Columns.Add(column)
            Else
                _connection.Execute("ALTER TABLE [" & Me.Name & "] ADD COLUMN " & column, {})
            End If
        End Sub
    End Class

    Public Class ADOXBuilder
        Private ReadOnly _connection As Connection

        Public Sub New(ByVal connectionName As String)
            _connection = Connections(connectionName)
        End Sub

        Public Sub Open()
        End Sub

        Public Sub Close()
        End Sub

        Public ReadOnly Property Tables(ByVal name As String) As ADOXTable
            Get
                Return New ADOXTable(name, _connection)
            End Get
        End Property

        Public Function NewTable(ByVal name As String) As ADOXTable
            Return New ADOXTable(name, Nothing)
        End Function

        ''' <summary>Creates the table with the _Identify key that the other tables have.</summary>
        Public Sub AddTable(ByVal table As ADOXTable, ByVal a As Boolean, ByVal b As Boolean)
            _connection.Execute("CREATE TABLE [" & table.Name & "] ([_Identify] INTEGER PRIMARY KEY AUTOINCREMENT, " & String.Join(", ", table.Columns) & ")", {})
        End Sub
    End Class

End Namespace
