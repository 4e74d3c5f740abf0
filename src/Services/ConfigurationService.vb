' Creates, restores and lists the parts-list export configuration for the Vault event hooks. New
' configurations get default parts-list columns, stored JSON is deserialized into the typed model,
' and the job is offered with the Inventor drawing conditions attached.
Imports Newtonsoft.Json
Imports Rad.Extension.RaldeNix.Constants
Imports Rad.Extension.RaldeNix.Models
Imports Rad.Common.Vault.Models
Imports Rad.Common.Vault.Services

Namespace Services

Public Class ConfigurationService
    Inherits Rad.Extension.iTools.Services.ConfigurationServiceBase

#Region "Properties"

	''' <summary>
	''' Shared, so every instance sees one value. It defaults to a single Vault path.
	''' </summary>
	Public Shared Property SelectVaultFolderStartFolder As IEnumerable(Of String) = New String() {"$/Designs"}
#End Region

	Friend Sub OnToNewCommonConfiguration(ByVal configurationName As String, ByRef returnNewConfiguration As Object)
        ' Any other name leaves returnNewConfiguration as it was passed.
        Select Case configurationName
            Case JobProcessorConfigurationNames.ExportInventorPartsList
            Dim newConfiguration As New Models.JobProcessorInventorPartsListExport
            newConfiguration.ParentProps = New String(){"Item", "QTY", "Part Number", "Title", "Description"}
            returnNewConfiguration = newConfiguration
        End Select
    End Sub

    Public Sub OnToCommonConfigurationControls(configuration As Object, ByRef returnControls As List(Of Object))

    End Sub

    Public Sub OnToCommonConfiguration(configuration As Object, jsonData As Object, ByRef returnConfiguration As Object)

        ' jsonData.Name is resolved late-bound at run time, so jsonData must expose a Name member.
        ' Names that do not match leave returnConfiguration unchanged.
        Select Case jsonData.Name
            Case JobProcessorConfigurationNames.ExportInventorPartsList
				returnConfiguration = JsonConvert.DeserializeObject(Of Models.JobProcessorInventorPartsListExport)(configuration.ToString)
		End Select
    End Sub

	Public Shadows Sub OnLoadiToolsConfigurations(ByRef iToolsConfigurations As System.Collections.ObjectModel.ObservableCollection(Of Rad.Extension.iTools.Models.iToolsConfiguration))

		AddJobProcessor(iToolsConfigurations, JobProcessorConfigurationNames.ExportInventorPartsList, JobNames.ExportInventorPartsList)

	End Sub

	Public Shadows Sub OnGetJobsList(ByRef jobs As List(Of JobBase))

		Dim drawingJob As JobBase = New JobBase(JobNames.ExportInventorPartsList, "Export inventor drawing partslist")
		' Attaches a clone of the Inventor drawing condition list to the new job's conditions.
		drawingJob.ConditionLists.Add(VaultConfigurationService.InventorDrawingsConditionList.Clone)
		jobs.Add(drawingJob)

	End Sub

End Class
End Namespace
