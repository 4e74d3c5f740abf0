Imports System.IO
Imports ClosedXML.Excel
Imports Rad.Common.Vault.Models
Imports Rad.Common.Vault.Services
Imports Rad.Extension.RaldeNix.Constants
Imports Rad.Extension.RaldeNix.Models
Imports Rad.Extension.RaldeNix.Services
Imports Xunit

' The vault folder and the loaded entries are shared, as in the hosts.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class JobTests

    ''' <summary>
    ''' Newtonsoft reads this relaxed JSON, with unquoted names and single quotes. Its Name is the
    ''' one the plug-in recognizes; test 744 shows that another name gives Nothing. ParentProps has
    ''' three entries, while a new configuration has five. They differ in case from the drawing's
    ''' column titles, yet row 5 of the export still shows "ITEM|QTY|PART NUMBER".
    ''' </summary>
    Private Const StoredConfiguration As String = "{Name: 'RaldeNix - Inventor export partslist', JobName: 'RaldeNix.Export.Inventor.PartsList', ParentProps: ['Item', 'QTY', 'Part Number']}"

    ''' <summary>
    ''' The drawing has one sheet. Its first view shows Frame.iam, which Open resolves against the
    ''' Designs folder. Its parts list has three columns and two rows, each row with one part file.
    ''' The drawing's own Part Number, FR-100, fills the parent row of the export.
    ''' </summary>
    Private Const Drawing As String = "{PropertySets: [[{Name: 'Part Number', Value: 'FR-100'}]], Sheets: [{" &
        "DrawingViews: [{ReferencedDocumentDescriptor: {FullDocumentName: 'Frame.iam'}}], PartsLists: [{" &
        "PartsListColumns: [{Title: 'ITEM'}, {Title: 'QTY'}, {Title: 'PART NUMBER'}], PartsListRows: [" &
        "{Values: ['1', '2', 'BR-1'], ReferencedFiles: [{FullFileName: 'Bracket.ipt'}]}, " &
        "{Values: ['2', '1', 'PL-1'], ReferencedFiles: [{FullFileName: 'Plate.ipt'}]}]}]}]}"

    ''' <summary>
    ''' The explorer entry is loaded once for the whole class, and the configuration tests below
    ''' call the configuration functions without loading it again.
    ''' </summary>
    Shared Sub New()
        Dim explorer As Rad.Common.Extension.Entries.VaultExplorer = New Rad.Extension.RaldeNix.Entries.VaultExplorer
        explorer.Load(Nothing)
    End Sub

    ''' <summary>A vault in a temp folder: Frame.idw (the drawing given) of the assembly Frame.iam with two parts.</summary>
    Private Shared Function NewVault(Optional drawingJson As String = Drawing, Optional database As String = Nothing) As String
        ' Each call makes a new unique temp folder and points the static VaultFolder at it, so
        ' each test gets a fresh vault.
        VaultService.VaultFolder = Directory.CreateTempSubdirectory().FullName
        Dim designs = Directory.CreateDirectory(Path.Combine(VaultService.VaultFolder, "Designs")).FullName
        ' A given database replaces the whole vault.json, leaving Configurations and Properties
        ' empty. The default writes 'True', 'TRUE' and 'true' in three cases. Rows 3, 2 and 4 of
        ' the export each show an X for them (Bracket's Spare Part, Plate's Special, and
        ' Frame.idw's Spare Part in the parent row).
        File.WriteAllText(Path.Combine(VaultService.VaultFolder, "vault.json"), If(database, "{Configurations: [" & StoredConfiguration & "], Properties: {" &
            "'$/Designs/Bracket.ipt': {'Spare Part': 'True'}, '$/Designs/Plate.ipt': {Special: 'TRUE'}, '$/Designs/Frame.idw': {'Spare Part': 'true'}}}"))
        File.WriteAllText(Path.Combine(designs, "Frame.idw"), drawingJson)
        ' These masses come out rounded to two places: 20.456 shows as 20.46 in the parent row,
        ' 1.234 as 1.23 and 5.678 as 5.68.
        File.WriteAllText(Path.Combine(designs, "Frame.iam"), "{ComponentDefinition: {MassProperties: {Mass: 20.456}}}")
        File.WriteAllText(Path.Combine(designs, "Bracket.ipt"), "{ComponentDefinition: {MassProperties: {Mass: 1.234}}}")
        File.WriteAllText(Path.Combine(designs, "Plate.ipt"), "{ComponentDefinition: {MassProperties: {Mass: 5.678}}}")
        Return designs
    End Function

    Private Shared Function LoadJobProcessor() As Rad.Common.Extension.Entries.JobProcessor
        ' Load sets the shared Instance through which the commands reach JobData, so the processor
        ' made here is the one they see.
        Dim processor As Rad.Common.Extension.Entries.JobProcessor = New Rad.Extension.RaldeNix.Entries.JobProcessor
        processor.Load(Nothing)
        Return processor
    End Function

    Private Shared Function RunJob(vaultPath As String) As JobData
        Dim processor = LoadJobProcessor()
        ' ValidateCommonCriterias compares each configuration's JobName with this JobType. The
        ' JobData returned is the one ExecuteJob created, whose Failure FinalizeJob fills.
        processor.ExecuteJob(Nothing, New Job With {.JobType = JobNames.ExportInventorPartsList, .VaultPath = vaultPath})
        Return processor.JobData
    End Function

    Private Shared Function RowText(sheet As IXLWorksheet, row As Integer) As String
        ' Columns A to C hold the parts list columns, AL the mass, AM and AN the vault properties.
        ' GetFormattedString gives the shown text, with "" for an empty cell.
        Return String.Join("|", {"A", "B", "C", "AL", "AM", "AN"}.Select(Function(column) sheet.Cell(row, column).GetFormattedString()))
    End Function

    <Fact>
    Public Sub ExportJobUploadsThePartsListBesideTheDrawing()
        Dim designs = NewVault()

        Assert.Null(RunJob("$/Designs/Frame.idw").Failure)

        ' The target file takes the drawing's name with .xlsx, and Upload copies it into the
        ' drawing's folder.
        Using book As New XLWorkbook(Path.Combine(designs, "Frame.xlsx"))
            Dim sheet = book.Worksheet(1)
            ' The rows run upward. Row 2 is the list's second row (PL-1), row 3 its first (BR-1),
            ' row 4 the parent with item 0 and no quantity, and row 5 the headers. Row 726 asserts
            ' that nothing follows the headers.
            Assert.Equal("2|1|PL-1|5.68||X", RowText(sheet, 2))
            Assert.Equal("1|2|BR-1|1.23|X|", RowText(sheet, 3))
            Assert.Equal("0||FR-100|20.46|X|", RowText(sheet, 4))
            Assert.Equal("ITEM|QTY|PART NUMBER|Vikt i kilogram|Spare Part|Special", RowText(sheet, 5))
            Assert.Equal(5, sheet.LastRowUsed().RowNumber())
        End Using
    End Sub

    <Fact>
    Public Sub JobTypeStaysSupportedUnlessItsJobIsInactive()
        NewVault()
        Dim processor = LoadJobProcessor()
        Assert.Equal({JobNames.ExportInventorPartsList}, processor.SupportedJobs)

        ' The same processor, not reloaded, now reports no job, because SupportedJobs reads the
        ' new vault.json, where the job is inactive.
        NewVault(database:="{Jobs: [{Name: 'RaldeNix.Export.Inventor.PartsList', IsActive: false}]}")
        Assert.Empty(processor.SupportedJobs)
    End Sub

    <Fact>
    Public Sub StoredConfigurationIsReadIntoItsModelAndOthersAreLeftAlone()
        Dim configuration = Assert.IsType(Of JobProcessorInventorPartsListExport)(VaultConfigurationService.ToCommonConfiguration(StoredConfiguration))
        Assert.Equal({"Item", "QTY", "Part Number"}, configuration.ParentProps)
        Assert.Null(VaultConfigurationService.ToCommonConfiguration("{Name: 'Other', JobName: 'RaldeNix.Export.Inventor.PartsList'}"))
    End Sub

    <Fact>
    Public Sub NewConfigurationHasTheDefaultColumnsAndAnUnknownNameGivesNothing()
        ' A new configuration gets Title and Description on top of the three stored columns.
        Dim configuration = Assert.IsType(Of JobProcessorInventorPartsListExport)(VaultConfigurationService.ToNewCommonConfiguration(JobProcessorConfigurationNames.ExportInventorPartsList))
        Assert.Equal({"Item", "QTY", "Part Number", "Title", "Description"}, configuration.ParentProps)
        Assert.Null(VaultConfigurationService.ToNewCommonConfiguration("Other"))
    End Sub

    <Fact>
    Public Sub ConfigurationsListNamesTheConfigurationWithItsJob()
        Dim configuration = Assert.Single(Rad.Extension.iTools.Services.VaultConfigurationService.LoadiToolsConfigurations())
        Assert.Equal(JobProcessorConfigurationNames.ExportInventorPartsList, configuration.ConfigurationName)
        Assert.Equal(JobNames.ExportInventorPartsList, configuration.JobName)
    End Sub

    <Fact>
    Public Sub JobsListHoldsThePartsListJobWithACopyOfTheDrawingsConditions()
        Dim job = Assert.Single(VaultConfigurationService.GetJobsList())
        Assert.Equal(JobNames.ExportInventorPartsList, job.Name)
        Dim conditions = Assert.Single(job.ConditionLists)
        ' The job holds a clone, so changing its conditions leaves the shared list untouched,
        ' while the extensions stay equal.
        Assert.NotSame(VaultConfigurationService.InventorDrawingsConditionList, conditions)
        Assert.Equal(VaultConfigurationService.InventorDrawingsConditionList.FileExtensions, conditions.FileExtensions)
    End Sub

    <Fact>
    Public Sub NoSpreadsheetUnlessTheFirstViewIsAnAssemblyAndTheSheetHasAPartsList()
        ' Replace turns the only view into a part. The second drawing's sheet has an assembly view
        ' but no parts list. Both jobs succeed yet write no spreadsheet.
        For Each drawingJson In {Drawing.Replace("Frame.iam", "Bracket.ipt"), "{Sheets: [{DrawingViews: [{ReferencedDocumentDescriptor: {FullDocumentName: 'Frame.iam'}}]}]}"}
            Dim designs = NewVault(drawingJson)
            Assert.Null(RunJob("$/Designs/Frame.idw").Failure)
            Assert.False(File.Exists(Path.Combine(designs, "Frame.xlsx")))
        Next
    End Sub

    <Fact>
    Public Sub JobOnAFileThatIsNotADrawingRecordsItsFailure()
        NewVault()
        ' Open gives a PartDocument for .ipt, and the job records the InvalidCastException instead
        ' of throwing it.
        Assert.IsType(Of InvalidCastException)(RunJob("$/Designs/Bracket.ipt").Failure)
    End Sub

    <Fact>
    Public Sub IPropertyGetIgnoresCaseAndGivesEmptyForAMissingProperty()
        ' iPropertyGet is called on a service built with Nothing for each argument.
        Dim service As New JobProcessorExportInventorPartsListService(Nothing, Nothing, Nothing)
        Dim propertySets As New Inventor.PropertySets From {New Inventor.PropertySet From {New Inventor.Property With {.Name = "Part Number", .Value = "FR-100"}}}
        ' "PART NUMBER" finds "Part Number" regardless of case, and a property that is not there
        ' gives "" rather than Nothing.
        Assert.Equal("FR-100", service.iPropertyGet(propertySets, "PART NUMBER"))
        Assert.Equal("", service.iPropertyGet(propertySets, "Title"))
    End Sub

End Class
