' Defines a one-method contract for objects that produce reports.
Imports System

Namespace AstroReports
Public Interface IAstroReport

    ''' <summary>
    ''' Implementers return the generated report as text.
    ''' </summary>
    Function GenerateReport() As String

End Interface
End Namespace
