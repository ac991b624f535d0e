' Foxtable event handlers that make every cell read-only and style the 收支方向 column by its value,
' compared as text.
Option Compare Text

Imports Foxtable
Imports Foxtable.Database
Imports Foxtable.Script
Imports System.Math
Imports Foxtable.Sys.Controls
Imports Foxtable.Controls

Public Module UserCode
    Public Sub PrepareEdit(ByVal e As Foxtable.RowColEventArgs)
        e.Cancel = True
    End Sub

    Public Sub DrawCell(ByVal e As Foxtable.DrawCellEventArgs)
        If e.Col.Name = "收支方向" Then
            ' Empty cells and values other than 收入 or 支出 keep the default style.
            If Not e.Row.IsNull(e.Col.Name) Then
                If e.Row("收支方向") = "收入" Then
                    e.Style = "收入"
                ElseIf e.Row("收支方向") = "支出" Then
                    e.Style = "支出"
                End If
            End If
        End If
    End Sub

End Module
