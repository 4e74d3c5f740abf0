' Exports the parts list on the first sheet of an Inventor drawing to an Excel workbook, then
' saves and uploads it. ExportPartsList checks that the sheet has a parts list and that its first
' view shows an assembly. DataToExcel then opens Excel through GetExcelApplication and fills the
' sheet bottom-up: parts rows in reverse order from row 2, then a row of parent iProperties, then
' the column titles. Weight comes from each referenced Inventor file, and the spare-part and
' special flags come from Vault through GetSpareParts and GetSpecial. GetEndColumn sizes each
' written range to the parts list's column count.
Imports System.Collections.Generic
Imports Rad.Common.Vault.Utils
Imports Rad.Extension.RaldeNix.Constants

Namespace Services

	Public Class JobProcessorExportInventorPartsListService
		Inherits Rad.Common.Vault.Services.JobProcessorExportServiceBase


#Region " Constructors "

		''' <summary>
		''' Keeps the drawing given by the caller; every later step reads its first sheet.
		''' </summary>
		Public Sub New(ByVal jobConfiguration As Object, ByVal jobData As Common.Vault.Models.JobData, ByVal doc As Inventor.DrawingDocument)
			MyBase.New(jobConfiguration, jobData)
			Me.InventorDocument = doc
		End Sub

#End Region ' Constructors


#Region " Public methods "

		Public Sub ExportPartsList()


			' Only the first sheet is considered; parts lists on other sheets are ignored.
			Dim sheet = Me.InventorDocument.Sheets(1)

			' A missing or empty parts list ends the export quietly, so no workbook is created or
			' uploaded.
			If sheet.PartsLists Is Nothing OrElse sheet.PartsLists.Count = 0 Then
				Return
			End If

			Dim firstViewFileInfo = New Rad.Common.Inventor.Models.DrawingFirstViewFileInformation(sheet)

			'Kontrollera om den första vyn är en sammansättning.
			If firstViewFileInfo.DocumentType <> Inventor.DocumentTypeEnum.kAssemblyDocumentObject Then
				Return
			End If

			DataToExcel()

		End Sub

#End Region ' Public methods


#Region " Private methods "


		''' <summary>
		''' Starts a new visible Excel instance with one new workbook and selects A1, so the
		''' returned application's ActiveSheet is that workbook's sheet.
		''' </summary>
		Private Function GetExcelApplication() As Microsoft.Office.Interop.Excel.Application

			Dim xlApp = New Microsoft.Office.Interop.Excel.Application()
			xlApp.Visible = True

			With xlApp

				Dim xlWb As Microsoft.Office.Interop.Excel.Workbook = .Workbooks.Add()
				Dim xlSht As Microsoft.Office.Interop.Excel.Worksheet = xlWb.ActiveSheet

				xlSht.Range(ExcelColumns.A1).Select()

			End With

			Return xlApp

		End Function

		''' <summary>
		''' Row 1 stays empty. With 4 parts rows, the parts go in rows 2–5 (last parts row first),
		''' parent properties in row 6, and titles in row 7.
		''' </summary>
		Private Sub DataToExcel()

			Dim activeSheet = Me.InventorDocument.Sheets(1)
			Dim activePartsList = activeSheet.PartsLists(1)

			Dim xlApp = GetExcelApplication()
			Dim xlSheet As Microsoft.Office.Interop.Excel.Worksheet = xlApp.ActiveSheet

			Try

				Dim currentRow As Integer = 2

				' PartsListRows is copied into a list so it can be reversed; the sheet then lists
				' rows in the opposite order to the drawing.
				Dim reversedRows = New List(Of Inventor.PartsListRow)

				For Each itm In activePartsList.PartsListRows
					reversedRows.Add(itm)
				Next

				reversedRows.Reverse()

				For Each partsRowItr As Inventor.PartsListRow In reversedRows

					xlApp.ActiveWindow.SmallScroll(Down:=1)

					'Rit ut texten i excel.
					Dim xlRange = xlSheet.Range(ExcelColumns.A & currentRow.ToString, GetEndColumn(activePartsList, currentRow))

					' The range has one cell per parts list column, so cell i takes the value of
					' the row's cell i.
					For i As Integer = 1 To xlRange.Count
						xlRange.Item(i).Value = partsRowItr.Item(i).Value
					Next

					' Only the first referenced file of a row is used, and rows without a file
					' name get no weight or flags.
					If partsRowItr.ReferencedFiles.Count > 0 AndAlso Not String.IsNullOrWhiteSpace(partsRowItr.ReferencedFiles.Item(1).FullFileName) Then

						Dim fileFullName = partsRowItr.ReferencedFiles.Item(1).FullFileName

						' The extension test is case-insensitive and matches the name's ending
						' without a dot.
						If fileFullName.ToUpper.EndsWith("IAM") OrElse fileFullName.ToUpper.EndsWith("IPT") Then

							Dim doc = InventorService.InventorServer.Documents.Open(fileFullName, True)
							Dim oMassProps As Inventor.MassProperties = doc.ComponentDefinition.MassProperties

							' Accuracy is set before Mass is read, and the mass is rounded to two
							' decimals.
							oMassProps.Accuracy = Inventor.MassPropertiesAccuracyEnum.kMediumAccuracy
							xlSheet.Cells.Item(currentRow, ExcelColumns.AL).Value = Math.Round(oMassProps.Mass, 2)

						End If

						'Spare Part
						xlSheet.Cells.Item(currentRow, ExcelColumns.AM).Value = GetSpareParts(fileFullName)

						'Special
						xlSheet.Cells.Item(currentRow, ExcelColumns.AN).Value = GetSpecial(fileFullName)

					End If

					currentRow += 1

				Next

				'Rit ut texten i excel åt vänster (kolumnen B,C etc)
				Dim xlRangeEnd = xlSheet.Range(ExcelColumns.A & currentRow.ToString, GetEndColumn(activePartsList, currentRow))

				For i As Integer = 1 To xlRangeEnd.Count

					' ParentProps is read zero-based per column, so it needs at least as many
					' entries as the parts list has columns.
					Dim parentProperty = Me.iPropertyGet(Me.InventorDocument.PropertySets, Me.JobConfiguration.ParentProps(i - 1))

					' Only the first column falls back to "0" when its property is blank; the
					' others may stay empty.
					If i = 1 AndAlso String.IsNullOrWhiteSpace(parentProperty) Then
						parentProperty = "0"
					End If

					xlRangeEnd.Item(i).Value = parentProperty

				Next

				' The parent row's weight comes from the document of the first drawing view, but
				' only when that is an assembly.
				If activeSheet.DrawingViews.Count > 0 Then

					Dim fileFullName = activeSheet.DrawingViews.Item(1).ReferencedDocumentDescriptor.FullDocumentName

					If fileFullName.ToUpper.EndsWith("IAM") Then

						Dim compDoc As Inventor.AssemblyDocument = InventorService.InventorServer.Documents.Open(fileFullName, True)

						Dim oMassProps = compDoc.ComponentDefinition.MassProperties
						oMassProps.Accuracy = Inventor.MassPropertiesAccuracyEnum.kMediumAccuracy

						'Sista raden
						xlSheet.Cells.Item(currentRow, ExcelColumns.AL).Value = Math.Round(oMassProps.Mass, 2)

					End If

				End If

				'Spare Part
				xlSheet.Cells.Item(currentRow, ExcelColumns.AM).Value = GetSpareParts(Me.InventorDocument.FullDocumentName)

				' The titles go in the row after the parent row, which is PartsListRows.Count + 3.
				currentRow += 1

				'Rubriker
				Dim xlRangeTitles = xlSheet.Range(ExcelColumns.A & currentRow.ToString, GetEndColumn(activePartsList, currentRow))

				For i As Integer = 1 To xlRangeTitles.Count
					xlRangeTitles.Item(i).Value = activePartsList.PartsListColumns.Item(i).Title
				Next

				'Viktrubriker i sista raden
				currentRow = activePartsList.PartsListRows.Count + 3
				' currentRow is recomputed to the same title row, so these headers sit beside the
				' column titles.
				xlSheet.Cells.Item(currentRow, ExcelColumns.AL).Value = ExcelHeaders.ViktIKilogram
				xlSheet.Cells.Item(currentRow, ExcelColumns.AM).Value = ExcelHeaders.SparePart
				xlSheet.Cells.Item(currentRow, ExcelColumns.AN).Value = ExcelHeaders.Special

				'Formatera texten till vänster
				xlSheet.UsedRange.Columns.AutoFit()
				xlSheet.UsedRange.Columns.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft

				xlSheet.Range(ExcelColumns.A1).Select()

				xlSheet.SaveAs(TargetFileFullName)

				' KillExcel runs after the save and again in Finally, so it is reached both on
				' success and on failure.
				Rad.Common.Services.ProcessService.KillExcel()

				'Exportera data på server
				MyBase.Upload(TargetFileFullName, Me.JobConfiguration)

			Catch ex As Exception

				Throw ex

			Finally

				Rad.Common.Services.ProcessService.KillExcel()

			End Try

		End Sub

		''' <summary>
		''' Maps the column count to a letter plus the row, for example 5 columns and row 3 give
		''' "E3". Counts outside 2–23 return an empty string.
		''' </summary>
		Private Function GetEndColumn(ByVal activePartsList As Inventor.PartsList, ByVal currentRow As Integer) As String
			Select Case activePartsList.PartsListColumns.Count
				Case 2
					Return "B" & currentRow
				Case 3
					Return "C" & currentRow
				Case 4
					Return "D" & currentRow
				Case 5
					Return "E" & currentRow
				Case 6
					Return "F" & currentRow
				Case 7
					Return "G" & currentRow
				Case 8
					Return "H" & currentRow
				Case 9
					Return "I" & currentRow
				Case 10
					Return "J" & currentRow
				Case 11
					Return "K" & currentRow
				Case 12
					Return "L" & currentRow
				Case 13
					Return "M" & currentRow
				Case 14
					Return "N" & currentRow
				Case 15
					Return "O" & currentRow
				Case 16
					Return "P" & currentRow
				Case 17
					Return "Q" & currentRow
				Case 18
					Return "R" & currentRow
				Case 19
					Return "S" & currentRow
				Case 20
					Return "T" & currentRow
				Case 21
					Return "U" & currentRow
				Case 22
					Return "V" & currentRow
				Case 23
					Return "W" & currentRow
				Case Else
					Return String.Empty
			End Select
		End Function

		''' <summary>
		''' Searches every property set and compares names case-insensitively. The first match wins,
		''' and a match with no value returns an empty string, as does no match.
		''' </summary>
		Public Function iPropertyGet(ByVal propertySets As Inventor.PropertySets, ByVal propertyName As String) As String

			For Each propertySet As Inventor.PropertySet In propertySets
				For Each iProperty As Inventor.Property In propertySet
					If propertyName.ToUpper = iProperty.Name.ToUpper() Then
						If iProperty.Value IsNot Nothing Then
							Return iProperty.Value
						Else
							Return String.Empty
						End If
					End If
				Next iProperty
			Next propertySet

			Return String.Empty

		End Function

		''' <summary>
		''' Finds the Vault file by its working-folder path and returns "X" when "Spare Part" reads
		''' TRUE in any letter case; otherwise it returns an empty string.
		''' </summary>
		Public Function GetSpareParts(ByVal fullFileName As String) As String

			Dim file = VaultService.GetVaultFileByWorkFolderName(fullFileName)
			Dim partSparePart = VaultService.GetPropertyValue(file.ToFileIteration, "Spare Part")

			If partSparePart IsNot Nothing AndAlso partSparePart.Val IsNot Nothing AndAlso partSparePart.Val.ToString.ToUpper = "TRUE" Then
				Return "X"
			End If

			Return String.Empty

		End Function

		''' <summary>
		''' Same lookup as GetSpareParts, but for the "Special" property.
		''' </summary>
		Public Function GetSpecial(ByVal fullFileName As String) As String

			Dim file = VaultService.GetVaultFileByWorkFolderName(fullFileName)
			Dim partSpecial = VaultService.GetPropertyValue(file.ToFileIteration, "Special")

			If partSpecial IsNot Nothing AndAlso partSpecial.Val IsNot Nothing AndAlso partSpecial.Val.ToString.ToUpper = "TRUE" Then
				Return "X"
			End If

			Return String.Empty

		End Function

#End Region


#Region " Private properties "

		Private Property InventorDocument As Inventor.DrawingDocument

		''' <summary>
		''' Recasts the base configuration to the parts-list export model; CType throws if the base
		''' holds another type.
		''' </summary>
		Private ReadOnly Property JobConfiguration As Models.JobProcessorInventorPartsListExport
			Get
				Return CType(MyBase.JobConfiguration, Models.JobProcessorInventorPartsListExport)
			End Get
		End Property

		''' <summary>
		''' Reads the Inventor service from the job processor's shared instance on each access.
		''' </summary>
		Private ReadOnly Property InventorService As Common.Inventor.Services.InventorService
			Get
				Return Rad.Common.Extension.Entries.JobProcessor.Instance.InventorService
			End Get
		End Property

#End Region ' Private properties

	End Class

End Namespace
