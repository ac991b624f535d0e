' Stand-in for the host platform (not the real host): Excel export (issue 6).

Namespace Foxtable

    Public Class Exporter
        Public Format, SourceTableName, FilePath As String

        Public Sub Export()
            Throw New NotImplementedException("issue 6")
        End Sub
    End Class

End Namespace

Namespace Foxtable.XLS

    Public Class Style
        Public Format As String
    End Class

    Public Class Cell
        Public Value As Object
    End Class

    Public Class Column
        Public Style As Style
    End Class

    Public Class Sheet
        Default Public ReadOnly Property Item(ByVal row As Integer, ByVal col As Integer) As Cell
            Get
                Throw New NotImplementedException("issue 6")
            End Get
        End Property

        Public ReadOnly Property Cols(ByVal index As Integer) As Column
            Get
                Throw New NotImplementedException("issue 6")
            End Get
        End Property
    End Class

    Public Class Book
        Public ReadOnly Property Sheets(ByVal index As Integer) As Sheet
            Get
                Throw New NotImplementedException("issue 6")
            End Get
        End Property

        Public Function NewStyle() As Style
            Throw New NotImplementedException("issue 6")
        End Function

        Public Sub Save(ByVal path As String)
            Throw New NotImplementedException("issue 6")
        End Sub
    End Class

End Namespace
