' Excel column letters and a first-cell reference held as string constants.
Namespace Constants

Public Class ExcelColumns
    Public Const A As String = "A"
    Public Const A1 As String = "A1"
    Public Const AL As String = "AL"
    Public Const AM As String = "AM"
    Public Const AN As String = "AN"
End Class
End Namespace
