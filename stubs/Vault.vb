' Stand-in for the vault and the framework's vault types: a folder is the vault and the job processor's
' work folder at once ($/Designs/Frame.idw is <folder>/Designs/Frame.idw), and <folder>/vault.json is the
' vault's database, read afresh when needed.
Imports System.IO
Imports System.Runtime.CompilerServices
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Rad.Common.Vault.Enums
Imports Rad.Common.Vault.Models

Namespace Rad.Common.Vault.Services

    Public Class VaultService
        ''' <summary>Set by the host.</summary>
        Public Shared Property VaultFolder As String

        Friend Shared Function Database() As VaultDatabase
            Return JsonConvert.DeserializeObject(Of VaultDatabase)(File.ReadAllText(Path.Combine(VaultFolder, "vault.json")))
        End Function

        Public Function GetVaultFileByWorkFolderName(localPath As String) As VaultFile
            Return New VaultFile With {.VaultPath = "$/" & Path.GetRelativePath(VaultFolder, localPath).Replace("\", "/")}
        End Function

        ''' <summary>Nothing where vault.json gives the file no such property.</summary>
        Public Function GetPropertyValue(fileIteration As VaultFile, name As String) As PropertyValue
            Dim properties As Dictionary(Of String, Object) = Nothing
            Dim value As Object = Nothing
            If Database().Properties.TryGetValue(fileIteration.VaultPath, properties) AndAlso properties.TryGetValue(name, value) Then
                Return New PropertyValue With {.Val = value}
            End If
            Return Nothing
        End Function
    End Class

    Friend Class VaultDatabase
        Public Property Jobs As New List(Of JobBase)
        Public Property Configurations As New List(Of JObject)
        Public Property Properties As New Dictionary(Of String, Dictionary(Of String, Object))
    End Class

    ''' <summary>The configuration events that plug-ins handle, each raised by the function that the
    ''' framework's configuration window calls.</summary>
    Public Class VaultConfigurationService
        Public Shared Event OnToCommonConfiguration(configuration As Object, jsonData As Object, ByRef returnConfiguration As Object)
        Public Shared Event OnToCommonConfigurationControls(configuration As Object, ByRef returnControls As List(Of Object))
        Public Shared Event OnToNewCommonConfiguration(configurationName As String, ByRef returnNewConfiguration As Object)
        Public Shared Event OnGetJobsList(ByRef jobs As List(Of JobBase))

        Public Shared ReadOnly Property InventorDrawingsConditionList As New ConditionList With {.Name = "Inventor drawings", .FileExtensions = {".idw", ".dwg"}}

        ''' <summary>A stored configuration's JSON text as its plug-in's model, or Nothing where no plug-in knows its name.</summary>
        Public Shared Function ToCommonConfiguration(configuration As String) As Object
            Dim result As Object = Nothing
            RaiseEvent OnToCommonConfiguration(configuration, JsonConvert.DeserializeObject(Of JobProcessorBase)(configuration), result)
            Return result
        End Function

        Public Shared Function ToCommonConfigurationControls(configuration As Object) As List(Of Object)
            Dim controls As New List(Of Object)
            RaiseEvent OnToCommonConfigurationControls(configuration, controls)
            Return controls
        End Function

        Public Shared Function ToNewCommonConfiguration(configurationName As String) As Object
            Dim configuration As Object = Nothing
            RaiseEvent OnToNewCommonConfiguration(configurationName, configuration)
            Return configuration
        End Function

        Public Shared Function GetJobsList() As List(Of JobBase)
            Dim jobs As New List(Of JobBase)
            RaiseEvent OnGetJobsList(jobs)
            Return jobs
        End Function
    End Class

    Public MustInherit Class JobProcessorExportServiceBase
        Private ReadOnly jobData As JobData

        Protected ReadOnly Property JobConfiguration As Object
        Protected ReadOnly Property VaultService As New VaultService

        Public Sub New(jobConfiguration As Object, jobData As JobData)
            Me.JobConfiguration = jobConfiguration
            Me.jobData = jobData
        End Sub

        ''' <summary>The job file's name as .xlsx in the temp folder.</summary>
        Protected ReadOnly Property TargetFileFullName As String
            Get
                Return Path.Combine(Path.GetTempPath(), Path.ChangeExtension(Path.GetFileName(jobData.Job.VaultPath), ".xlsx"))
            End Get
        End Property

        ''' <summary>Adds the file to the vault beside the job's file.</summary>
        Protected Sub Upload(fileFullName As String, configuration As Object)
            File.Copy(fileFullName, Path.Combine(Path.GetDirectoryName(jobData.Job.LocalPath), Path.GetFileName(fileFullName)), True)
        End Sub
    End Class

End Namespace

Namespace Rad.Common.Vault.Utils

    Public Module VaultFileExtensions
        ''' <summary>The stand-in keeps one version of each file, so a file is its own iteration.</summary>
        <Extension>
        Public Function ToFileIteration(file As VaultFile) As VaultFile
            Return file
        End Function
    End Module

End Namespace

Namespace Rad.Common.Vault.Enums

    Public Enum AttachmentType
        None
    End Enum

End Namespace

Namespace Rad.Common.Vault.Models

    Public Class VaultFile
        Public Property VaultPath As String
    End Class

    Public Class PropertyValue
        Public Property Val As Object
    End Class

    ''' <summary>The job that the host queues.</summary>
    Public Class Job
        Public Property JobType As String
        Public Property VaultPath As String

        Public ReadOnly Property LocalPath As String
            Get
                Return Path.Combine(Services.VaultService.VaultFolder, VaultPath.Substring(2))
            End Get
        End Property
    End Class

    ''' <summary>The host's context and job, and the failure that the job ended with (Nothing on success).</summary>
    Public Class JobData
        Public Property Context As Object
        Public Property Job As Job
        Public Property Failure As Exception
    End Class

    Public Class ConditionList
        Public Property Name As String
        Public Property FileExtensions As String()

        Public Function Clone() As ConditionList
            Return New ConditionList With {.Name = Name, .FileExtensions = FileExtensions.ToArray()}
        End Function
    End Class

    Public Class JobBase
        Public Property Name As String
        Public Property Description As String
        Public Property IsActive As Boolean = True
        Public Property ConditionLists As New List(Of ConditionList)

        Public Sub New(name As String, description As String)
            Me.Name = name
            Me.Description = description
        End Sub
    End Class

    Public Class JobProcessorBase
        Public Property Name As String
        Public Property JobName As String
        Public Property IsActive As Boolean = True
    End Class

    Public Class JobProcessorExportInventorBase
        Inherits JobProcessorBase
        Public Property AttachmentType As AttachmentType

        Public Sub New(name As String, jobName As String)
            Me.Name = name
            Me.JobName = jobName
        End Sub
    End Class

End Namespace
