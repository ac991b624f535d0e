' Stand-in for the host platform (not the real host): changes to a data source's tables (issue 7).

Namespace Foxtable

    Public Enum ADOXType
        Text
        DateTime
        YesNo
        Master
    End Enum

    Public Class ADOXTable
        Public Sub AddColumn(ByVal name As String, ByVal type As ADOXType, Optional ByVal length As Integer = 0)
            Throw New NotImplementedException("issue 7")
        End Sub
    End Class

    Public Class ADOXBuilder
        Public Sub New(ByVal connectionName As String)
        End Sub

        Public Sub Open()
            Throw New NotImplementedException("issue 7")
        End Sub

        Public Sub Close()
            Throw New NotImplementedException("issue 7")
        End Sub

        Public ReadOnly Property Tables(ByVal name As String) As ADOXTable
            Get
                Throw New NotImplementedException("issue 7")
            End Get
        End Property

        Public Function NewTable(ByVal name As String) As ADOXTable
            Throw New NotImplementedException("issue 7")
        End Function

        Public Sub AddTable(ByVal table As ADOXTable, ByVal a As Boolean, ByVal b As Boolean)
            Throw New NotImplementedException("issue 7")
        End Sub
    End Class

End Namespace
