' The hosts' part, and nothing more: the vault explorer loads its entry and lists what the configuration
' window shows; the job processor loads its entry and runs one job of each supported type for each file.
' Arguments: the vault folder, then the vault paths of the files to queue.
Imports System.IO
Imports Newtonsoft.Json
Imports Rad.Common.Vault.Models
Imports Rad.Common.Vault.Services

Module Program

    Sub Main(args As String())
        VaultService.VaultFolder = Path.GetFullPath(args(0))

        Dim explorer As Rad.Common.Extension.Entries.VaultExplorer = New Rad.Extension.RaldeNix.Entries.VaultExplorer
        explorer.Load(Nothing)
        For Each pluginConfiguration In Rad.Extension.iTools.Services.VaultConfigurationService.LoadiToolsConfigurations()
            Console.WriteLine($"Configuration: {pluginConfiguration.ConfigurationName} (job {pluginConfiguration.JobName})")
            Console.WriteLine($"  new: {JsonConvert.SerializeObject(VaultConfigurationService.ToNewCommonConfiguration(pluginConfiguration.ConfigurationName))}")
        Next
        For Each job In VaultConfigurationService.GetJobsList()
            Console.WriteLine($"Job: {job.Name} - {job.Description}; active: {job.IsActive}")
            For Each conditions In job.ConditionLists
                Console.WriteLine($"  conditions: {conditions.Name} ({String.Join(", ", conditions.FileExtensions)})")
            Next
        Next

        Dim processor As Rad.Common.Extension.Entries.JobProcessor = New Rad.Extension.RaldeNix.Entries.JobProcessor
        processor.Load(Nothing)
        Console.WriteLine($"Supported jobs: {String.Join(", ", processor.SupportedJobs)}")
        For Each vaultPath In args.Skip(1)
            For Each jobType In processor.SupportedJobs
                processor.ExecuteJob(Nothing, New Job With {.JobType = jobType, .VaultPath = vaultPath})
                Dim failure = processor.JobData.Failure
                Console.WriteLine($"{jobType} on {vaultPath}: {If(failure Is Nothing, "succeeded", "failed: " & failure.Message)}")
            Next
        Next
    End Sub

End Module
