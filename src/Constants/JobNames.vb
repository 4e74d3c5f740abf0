' Job type name shared by the entry, the commands and the configuration service.
Namespace Constants

	Public Class JobNames
		Public Const ExportInventorPartsList As String = "RaldeNix.Export.Inventor.PartsList"
	End Class
End Namespace
