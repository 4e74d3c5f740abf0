' Stand-in for the framework's entries, commands and services that the hosts load and the plug-in builds
' on; the vault's part is in Vault.vb.
Imports System.Collections.ObjectModel
Imports Rad.Common.Vault.Models
Imports Rad.Common.Vault.Services

Namespace Rad.Common.Extension.Entries

    Public MustInherit Class JobProcessor
        Public Shared Property Instance As JobProcessor
        Public Property InventorService As Rad.Common.Inventor.Services.InventorService
        Public Property JobData As JobData

        Public MustOverride ReadOnly Property SupportedJobs As IEnumerable(Of String)

        Public Overridable Sub Load(ByRef loader As Object)
            Instance = Me
            InventorService = New Rad.Common.Inventor.Services.InventorService
        End Sub

        Public Overridable Sub ExecuteJob(context As Object, job As Object)
            JobData = New JobData With {.Context = context, .Job = job}
        End Sub
    End Class

    Public MustInherit Class VaultExplorer
        Public Overridable Sub Load(ByRef loader As Object)
        End Sub
    End Class

End Namespace

Namespace Rad.Common.Inventor.Services

    Public Class InventorService
        Public ReadOnly Property InventorServer As New Global.Inventor.InventorServer
    End Class

End Namespace

Namespace Rad.Common.Inventor.Models

    Public Class DrawingFirstViewFileInformation
        ''' <summary>The type of the document that the sheet's first view shows; unknown without a view.</summary>
        Public ReadOnly Property DocumentType As Global.Inventor.DocumentTypeEnum

        Public Sub New(sheet As Global.Inventor.Sheet)
            If sheet.DrawingViews.Count > 0 Then
                DocumentType = Global.Inventor.Documents.DocumentTypeOf(sheet.DrawingViews(1).ReferencedDocumentDescriptor.FullDocumentName)
            End If
        End Sub
    End Class

End Namespace

Namespace Rad.Common.Services

    Public Class ProcessService
        ''' <summary>Closes every spreadsheet still open.</summary>
        Public Shared Sub KillExcel()
            ' Excel is imitated here as a shared list of open books, each disposed and then the
            ' list cleared. In the Excel interop library, Workbooks is a collection reached
            ' through an Application object, Open is a method that opens a workbook file, and a
            ' workbook is shut with Close, not Dispose.
            For Each book In Microsoft.Office.Interop.Excel.Workbooks.Open
                book.Dispose()
            Next
            Microsoft.Office.Interop.Excel.Workbooks.Open.Clear()
        End Sub
    End Class

End Namespace

Namespace Rad.Extension.iTools.Models

    Public Class iToolsConfiguration
        Public Property ConfigurationName As String
        Public Property JobName As String
    End Class

End Namespace

Namespace Rad.Extension.iTools.Services

    Public Class VaultConfigurationService
        Public Shared Event OnLoadiToolsConfigurations(ByRef iToolsConfigurations As ObservableCollection(Of Models.iToolsConfiguration))

        Public Shared Function LoadiToolsConfigurations() As ObservableCollection(Of Models.iToolsConfiguration)
            Dim configurations As New ObservableCollection(Of Models.iToolsConfiguration)
            RaiseEvent OnLoadiToolsConfigurations(configurations)
            Return configurations
        End Function

        ''' <summary>The jobs configured in vault.json.</summary>
        Public Shared ReadOnly Property Jobs As IEnumerable(Of JobBase)
            Get
                Return VaultService.Database().Jobs
            End Get
        End Property
    End Class

    Public MustInherit Class ConfigurationServiceBase
        Public Sub AddJobProcessor(list As ObservableCollection(Of Models.iToolsConfiguration), configurationName As String, jobName As String)
            list.Add(New Models.iToolsConfiguration With {.ConfigurationName = configurationName, .JobName = jobName})
        End Sub
    End Class

End Namespace

Namespace Rad.Extension.iTools.Commands

    Public MustInherit Class VaultExplorerCommandsBase
    End Class

    Public MustInherit Class JobProcessorCommandsBase

        Protected ReadOnly Property JobProcessor As Rad.Common.Extension.Entries.JobProcessor
            Get
                Return Rad.Common.Extension.Entries.JobProcessor.Instance
            End Get
        End Property

        Protected Property ActiveJobProcessorConfigurations As New List(Of JobProcessorBase)

        Public MustOverride Sub ExecuteJob()

        ''' <summary>Reads each stored configuration in vault.json into its plug-in's model and keeps the active ones.</summary>
        Protected Sub InitializeJob()
            ActiveJobProcessorConfigurations = VaultService.Database().Configurations.
                Select(Function(stored) Rad.Common.Vault.Services.VaultConfigurationService.ToCommonConfiguration(stored.ToString())).
                OfType(Of JobProcessorBase)().Where(Function(configuration) configuration.IsActive).ToList()
        End Sub

        Protected Function ValidateCommonCriterias(configuration As JobProcessorBase) As Boolean
            Return configuration.JobName = JobProcessor.JobData.Job.JobType
        End Function

        Protected Function OpenInventorDocument(configuration As JobProcessorBase) As Global.Inventor.Document
            Return JobProcessor.InventorService.InventorServer.Documents.Open(JobProcessor.JobData.Job.LocalPath, True)
        End Function

        ''' <summary>Records the job's outcome for the host.</summary>
        Protected Sub FinalizeJob(Optional ex As Exception = Nothing)
            JobProcessor.JobData.Failure = ex
        End Sub
    End Class

End Namespace
