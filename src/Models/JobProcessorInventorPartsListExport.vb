' Configuration model for the Inventor parts-list export. Its constructor binds it to the
' configuration and job names that ConfigurationService and JobProcessorCommands match on.
Imports Rad.Common.Vault
Imports Rad.Common.Vault.Enums
Imports Rad.Common.Vault.Models
Imports Rad.Extension.RaldeNix.Constants

Namespace Models

Public Class JobProcessorInventorPartsListExport
    Inherits JobProcessorExportInventorBase

#Region "Properties"
    Public Property ParentProps As IEnumerable(Of String)
#End Region

#Region "Functions"

    Public Sub New()
        MyBase.New(JobProcessorConfigurationNames.ExportInventorPartsList, JobNames.ExportInventorPartsList)
        AttachmentType = CType(17, AttachmentType)
    End Sub
#End Region

End Class
End Namespace
