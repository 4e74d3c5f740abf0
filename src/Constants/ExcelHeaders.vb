' Excel column header texts held as string constants.
Namespace Constants

Public Class ExcelHeaders
    Public Const ViktIKilogram As String = "Vikt i kilogram"
    Public Const SparePart As String = "Spare Part"
    Public Const Special As String = "Special"
End Class
End Namespace
