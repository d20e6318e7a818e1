Imports System.Windows

Namespace AstroReports
    ''' <summary>
    ''' The page every report is laid out on: A4 landscape (1122.5 x 793.7) in WPF units of 1/96
    ''' inch. A4 is the whole page; A4Content is the same page with the margins that hold the
    ''' paginator's header (top) and footer (bottom).
    ''' </summary>
    Public Class PrintLayout
        Public Shared ReadOnly A4 As New PrintLayout(New Size(1122.5, 793.7), New Thickness(0))
        Public Shared ReadOnly A4Content As New PrintLayout(New Size(1122.5, 793.7), New Thickness(50, 100, 50, 100))

        Public ReadOnly Property Size As Size
        Public ReadOnly Property Margin As Thickness
        ''' <summary>
        ''' As wide as the page, so a FlowDocument keeps to one column.
        ''' </summary>
        Public ReadOnly Property ColumnWidth As Double

        Public Sub New(ByVal pageSize As Size, ByVal pageMargin As Thickness)
            Size = pageSize
            Margin = pageMargin
            ColumnWidth = pageSize.Width
        End Sub
    End Class
End Namespace
