' Stand-in for the host platform (not the real host): table builders and charts (issue 4).

Namespace Foxtable

    Public Enum ChartTypeEnum
        Bar
        Pie
    End Enum

    Public Enum CompassEnum
        East
        North
        South
        West
    End Enum

    Public Enum AggregateEnum
        Sum
        Count
        Average
        Max
        Min
    End Enum

    Public Enum DateGroupEnum
        None
        Year
        Month
    End Enum

    Public Enum JoinModeEnum
        LeftJoin
        InnerJoin
        LeftIsThere
        LeftIsNotThere
    End Enum

    Public Class DataTableBuilder
        Public Sub New(ByVal name As String)
        End Sub

        Public Sub AddDef(ByVal name As String, ByVal type As Type, Optional ByVal length As Integer = 0)
            Throw New NotImplementedException("issue 4")
        End Sub

        Public Sub Build(Optional ByVal saveToFile As Boolean = False)
            Throw New NotImplementedException("issue 4")
        End Sub
    End Class

    Public Class GroupDefs
        Public Sub AddDef(ByVal name As String, Optional ByVal dateGroup As DateGroupEnum = DateGroupEnum.None, Optional ByVal caption As String = "")
            Throw New NotImplementedException("issue 4")
        End Sub

        Public Sub AddDef(ByVal name As String, ByVal caption As String)
            Throw New NotImplementedException("issue 4")
        End Sub
    End Class

    Public Class TotalDefs
        Public Sub AddDef(ByVal name As String, Optional ByVal visible As Boolean = True)
            Throw New NotImplementedException("issue 4")
        End Sub

        Public Sub AddDef(ByVal name As String, ByVal aggregate As AggregateEnum, ByVal caption As String, Optional ByVal visible As Boolean = True)
            Throw New NotImplementedException("issue 4")
        End Sub

        Public Sub AddExp(ByVal name As String, ByVal expression As String, Optional ByVal visible As Boolean = True)
            Throw New NotImplementedException("issue 4")
        End Sub
    End Class

    Public Class GroupTableBuilder
        Public ReadOnly Groups As New GroupDefs
        Public ReadOnly Totals As New TotalDefs
        Public Filter As String

        Public Sub New(ByVal name As String, ByVal source As DataTable)
        End Sub

        Public Sub Build()
            Throw New NotImplementedException("issue 4")
        End Sub
    End Class

    Public Class SQlCrossTableBuilder
        Public ReadOnly HGroups As New GroupDefs
        Public ReadOnly VGroups As New GroupDefs
        Public ReadOnly Totals As New TotalDefs
        Public ConnectionName, Filter As String
        Public HorizontalTotal, VerticalTotal As Boolean

        Public Sub New(ByVal name As String, ByVal table As String)
        End Sub

        Public Sub AddTable(ByVal table1 As String, ByVal col1 As String, ByVal table2 As String, ByVal col2 As String, ByVal mode As JoinModeEnum)
            Throw New NotImplementedException("issue 4")
        End Sub

        Public Function BuildDataSource() As DataTable
            Throw New NotImplementedException("issue 4")
        End Function
    End Class

End Namespace

Namespace Foxtable.WinForm

    Public Class ChartData
        Public DataField As String

        Default Public Property Item(ByVal index As Integer) As Object
            Get
                Throw New NotImplementedException("issue 4")
            End Get
            Set(ByVal value As Object)
                Throw New NotImplementedException("issue 4")
            End Set
        End Property
    End Class

    Public Class ChartSeries
        Public Length As Integer
        Public Text, DataLabelText, TooltipText As String
        Public ReadOnly X As New ChartData
        Public ReadOnly Y As New ChartData
    End Class

    Public Class ChartAxis
        Public Text As String
    End Class

    Public Class SeriesCollection
        Inherits List(Of ChartSeries)

        Public Overloads Function Add() As ChartSeries
            Throw New NotImplementedException("issue 4")
        End Function
    End Class

    Public Class Chart
        Inherits Control
        Public ReadOnly SeriesList As New SeriesCollection
        Public ReadOnly AxisY As New ChartAxis
        Public VisualEffect, LegendVisible As Boolean
        Public ChartType As ChartTypeEnum
        Public LegendCompass As CompassEnum
        Public DataSource, HeaderText As String
    End Class

End Namespace
