' Declares the contract for a report object that produces its report as a string.
Namespace AstroReports
Public Interface IAstroReport
    Function GenerateReport() As String
End Interface
End Namespace
