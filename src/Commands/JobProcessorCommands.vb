' Runs the parts-list export job. Each active configuration that passes the common criteria is
' handled, and for the export job type the Inventor drawing is opened and passed to the export
' service. FinalizeJob is called once at the end, and receives the exception if one is raised.
Imports Rad.Common
Imports Rad.Common.Vault
Imports Rad.Common.Vault.Models
Imports Rad.Extension.RaldeNix.Constants
Imports Rad.Extension.RaldeNix.Models
Imports Rad.Extension.RaldeNix.Services
Imports Rad.Extension.iTools.Commands

Namespace Commands

    Public Class JobProcessorCommands
        Inherits JobProcessorCommandsBase


#Region "Properties"

        Private Property ConfigurationService As New ConfigurationService

#End Region


#Region "JobProcessor functions"

        Sub New()
            ' Registered on construction so that stored configuration JSON can be turned into
            ' typed configurations by ConfigurationService.
            AddHandler Rad.Common.Vault.Services.VaultConfigurationService.OnToCommonConfiguration, AddressOf ConfigurationService.OnToCommonConfiguration
        End Sub

        Public Overrides Sub ExecuteJob()
            Try
                InitializeJob()

                For Each baseJobProcessor As JobProcessorBase In ActiveJobProcessorConfigurations

                    If Not ValidateCommonCriterias(baseJobProcessor) Then
                        Continue For
                    End If

                    ' The job type is the same for every configuration in the loop, so any other
                    ' job type does nothing.
                    Select Case JobProcessor.JobData.Job.JobType
                        Case JobNames.ExportInventorPartsList

                            ' If the document is not a drawing, the cast throws. The catch then
                            ' finalizes with that error, and no later configuration runs.
                            Dim drawingDoc = DirectCast(OpenInventorDocument(baseJobProcessor), Inventor.DrawingDocument)

                            Dim service = New JobProcessorExportInventorPartsListService(baseJobProcessor, JobProcessor.JobData, drawingDoc)
                            service.ExportPartsList()
                    End Select

                Next

                FinalizeJob()
            Catch ex As System.Exception
                FinalizeJob(ex)
            End Try
        End Sub

#End Region

    End Class

End Namespace
