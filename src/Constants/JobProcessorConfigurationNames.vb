' Configuration name used to pick the export model type.
Namespace Constants

	Public Class JobProcessorConfigurationNames
        Public Const ExportInventorPartsList As String = "RaldeNix - Inventor export partslist"
    End Class
End Namespace
