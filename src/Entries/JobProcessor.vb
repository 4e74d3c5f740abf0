' Job processor entry point. It lists the parts-list export job unless that job is switched off,
' and passes each job to JobProcessorCommands after base processing.
Imports Rad.Extension.RaldeNix.Commands
Imports Rad.Common.Extension.Entries
Imports Rad.Extension.RaldeNix.Constants
Imports Rad.Common.Vault.Models

Namespace Entries

Public Class JobProcessor
    Inherits Rad.Common.Extension.Entries.JobProcessor

    Private Property _commands As New JobProcessorCommands


    Public Overrides ReadOnly Property SupportedJobs() As IEnumerable(Of String)
		Get
			Dim jobTypes As List(Of String) = New List(Of String) From {
				JobNames.ExportInventorPartsList
			}
			' A name is dropped only when a configured job with that exact name is inactive. For
			' example, an inactive ExportInventorPartsList entry gives an empty array, while a
			' missing entry keeps the job.
			jobTypes.RemoveAll(Function(x)
								   Return iTools.Services.VaultConfigurationService.Jobs.Any(Function(job)
																								 Return job.IsActive = False AndAlso job.Name = x
																							 End Function)
							   End Function)

			Return jobTypes.ToArray
		End Get
	End Property

    Public Overrides Sub Load(ByRef loader As Object)
        MyBase.Load(loader)
    End Sub

    Public Overrides Sub ExecuteJob(context As Object, job As Object)
        MyBase.ExecuteJob(context, job)

        _commands.ExecuteJob()
    End Sub

End Class
End Namespace
