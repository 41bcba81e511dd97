/*
 * Turns one command request into one action. ProcessCmd reads the Command string carried by an
 * ExcelSheetInfo and calls the single handler method matched to it, passing the same object on so
 * the handler works from its fields. A request that is null, or whose Command matches no case,
 * does nothing. The engine keeps one IBrain, supplied at construction and held for the life of the
 * instance.
 */
using TruePlanningXLBrain;
using TruePlanningXLDomain;

namespace TruePlanningXLAddin.Engine
{
    public partial class ExcelEngine
    {
        /// <summary>
        /// Set once in the constructor and never reassigned here, so every command run through this
        /// engine instance shares the same IBrain.
        /// </summary>
        private IBrain myBrain;

        /// <summary>
        /// Stores the argument without checking it, so a null IBrain is accepted and kept as is.
        /// </summary>
        public ExcelEngine(IBrain inBrain)
        {
            myBrain = inBrain;
        }

        /// <summary>
        /// Matches inSI.Command by exact, case-sensitive ordinal string equality. Each case ends in
        /// break, so at most one handler runs per call. With no default case, an unrecognised or
        /// null Command returns without effect or error.
        /// </summary>
        public void ProcessCmd(ExcelSheetInfo inSI)
        {
            // Returning here avoids a NullReferenceException when Command is read in the switch
            // below.
            if (inSI == null) return;

            switch (inSI.Command)
            {
                // Several actions come in families, such as by current sheet, by sheet name or by
                // two-part id. Each family member has its own command string and method, so adding
                // a variant means adding both a case and a handler.
                case "ExcelCmd_ReformatSheetWithHeaders":
                    ReformatSheet(inSI);
                    break;

                case "ExcelCmd_ReformatSheetWithHeadersBySheetName":
                    ReformatSheetBySheetName(inSI);
                    break;

                case "ExcelCmd_FillSheetFromTPData":
                    FillSheetWithData(inSI);
                    break;

                // Both sheet-reading commands receive the same object. The NoHeaders variant is
                // chosen purely by the Command text.
                case "ExcelCmd_GetDataFromSheet":
                    GetSheetDataForProcessing(inSI);
                    break;

                case "ExcelCmd_GetDataFromSheetNoHeaders":
                    GetSheetDataForProcessingNoHeaders(inSI);
                    break;

                case "ExcelCmd_DumpDataToFile":
                    DumpDataToFile(inSI);
                    break;

                case "ExcelCmd_GetTPFileName":
                    GetTPFileName(inSI);
                    break;

                case "ExcelCmd_GetHeadersFromSheet":
                    GetHeadersFromSheet(inSI);
                    break;

                case "ExcelCmd_UpdateSingleColumn":
                    UpdateOneColumn(inSI);
                    break;

                case "ExcelCmd_GetSingleColumn":
                    GetSingleColumn(inSI);
                    break;

                case "ExcelCmd_GetSingleColumnRowCnt":
                    GetSingleColumnRowCnt(inSI);
                    break;

                case "ExcelCmd_AppendColumns":
                    AppendColumns(inSI);
                    break;

                case "ExcelCmd_ReplaceOrAppendColumnByHeader":
                    ReplaceOrAppendColumnsByHeader(inSI);
                    break;

                case "ExcelCmd_CheckForSheetById":
                    CheckForSheetId(inSI);
                    break;

                case "ExcelCmd_CheckForSheetByTwoPartId":
                    CheckForSheetByTwoPartId(inSI);
                    break;

                case "ExcelCmd_GetHeadersFromAllSheets":
                    GetHeadersFromAllSheetsWithId(inSI);
                    break;

                case "ExcelCmd_GetAllSheetInfo":
                    GetAllSheetInfo(inSI);
                    break;

                // Screen updating is switched only through this command. Callers that turn it off
                // must send a second request to turn it back on.
                case "ExcelCmd_SetExcelScreenUpdating":
                    UpdateScreenUpdating(inSI);
                    break;

				case "ExcelCmd_CreateInputViewPbs":
                    CreateInputViewPbs(inSI);
                    break;

                // Temporal and calculator sheets each have their own create, fill and
                // header-reading commands, dispatched the same way as ordinary sheets.
                case "ExcelCmd_CreateTemporalSheetIfNeeded":
                    CreateTemporalSheetIfNeeded(inSI);
                    break;

                case "ExcelCmd_NameCells":
                    NameCells(inSI);
                    break;

                // Case strings and method names do not always match. Here
                // ExcelCmd_GetModelCenterTPFileName calls GetModelCenterProjectName, so trace a
                // command from its case label, not from its name.
                case "ExcelCmd_GetModelCenterTPFileName":
                    GetModelCenterProjectName(inSI);
                    break;

                case "ExcelCmd_FillTemporalSheetWithData":
                    FillTemporalSheet(inSI);
                    break;

                case "ExcelCmd_GetHeadersFromTemporalSheetsWithId":
                    GetHeadersFromTemporalSheetsWithId(inSI);
                    break;

                case "ExcelCmd_GetDataFromSheetBySheetName":
                    GetDataFromSheetBySheetName(inSI);
                    break;

                case "ExcelCmd_GetTemporalSheetDataByInputName":
                    GetTemporalSheetDataByInputName(inSI);
                    break;

                case "ExcelCmd_SetSelectedSheet":
                    SelectSheet(inSI);
                    break;

                case "ExcelCmd_GetCurrentlySelectedSheet":
                    GetCurrentlySelectedSheet(inSI);
                    break;

				case "ExcelCmd_GetListOfExistingSheets":
					GetListOfExistingSheets(inSI);
					break;

                case "ExcelCmd_SelectSheetNameBySheetId":
                    SelectSheetNameBySheetId(inSI);
                    break;

				case "ExcelCmd_FillSheetWithDataNoFormattingClear":
					FillSheetWithDataNoFormattingClear(inSI);
					break;

				case "ExcelCmd_FillSheetWithDataNoFormattingClearInvariantCulture":
					FillSheetWithDataNoFormattingClearInvariantCulture(inSI);
					break;
				
				case "ExcelCmd_CreateCalculatorSheetIfNeeded":
					CreateCalculatorSheetIfNeeded(inSI);
					break;

				case "ExcelCmd_FillCalculatorSheetWithData":
                    FillCalculatorSheet(inSI);
                    break;

                // The two-part sheet id commands pair up with ExcelCmd_CheckForSheetByTwoPartId
                // above. Checking for a sheet, filling it and reading it back are separate
                // requests.
                case "ExcelCmd_FillSheetByTwoPartSheetId":
                    FillSheetByTwoPartSheetId(inSI);
                    break;

                case "ExcelCmd_GetSheetDataByTwoPartSheetId":
                    GetSheetDataByTwoPartSheetId(inSI);
                    break;

                case "ExcelCmd_GetHeadersFromCalculatorSheetsWithId":
                    GetHeadersFromCalculatorSheetsWithId(inSI);
                    break;

                case "ExcelCmd_GetHeadersFromSheetsWithId":
                    GetHeadersFromSheetsWithId(inSI);
                    break;

                case "ExcelCmd_CopyAndInsertColumn":
                    CopyAndInsertColumn(inSI);
                    break;

                case "ExcelCmd_AddColumn":
                    AddColumnWithHeaders(inSI);
                    break;

                case "ExcelCmd_DeleteColumn":
                    DeleteColumn(inSI);
                    break;

                case "ExcelCmd_UpdateSingleCell":
                    UpdateSingleCell(inSI);
                    break;

                case "ExcelCmd_GetHeadersFromSheetBySheetName ":
                    GetHeadersFromSheetByName(inSI);
                    break;

                case "ExcelCmd_AddCalibrationFailedFormatting":
                    AddCalibrationFailedFormatting(inSI);
                    break;

                case "ExcelCmd_CreateMCOptimizationCharts":
                    CreateMCOptimizationCharts(inSI);
                    break;

                // The two clear commands differ in how the target sheet is found: one by name, one
                // by id.
                case "ExcelCmd_ClearSheetBySheetName":
                    ClearSheetBySheetNameLeaveSheetId(inSI);
                    break;

                case "ExcelCmd_ClearSheetBySheetId":
                    ClearSheetBySheetIdLeaveSheetId(inSI);
                    break;

                // From here, six cases call handlers with no argument: GetDecimalSeparator,
                // ValidateSheetIDs, ValidatePbsID, ScanInputViewSheets, ClearCalibrationColumns
                // and DeletePbsCellsLeaveHeaders. For these, inSI only selects the action, and
                // none of its other fields reach the handler.
                case "ExcelCmd_GetDecimalSeparator":
                    GetDecimalSeparator();
                    break;

                case "ExcelCmd_FormatCell":
                    FormatCell(inSI);
                    break;

                case "ExcelCmd_ValidateSheetIDs":
                    ValidateSheetIDs();
                    break;

                case "ExcelCmd_ValidatePbsID":
                    ValidatePbsID();
                    break;

				case "ExcelCmd_ActivateSheetBySheetId":
					ActivateSheetBySheetId(inSI);
					break;

				case "ExcelCmd_ScanInputViewSheets":
					ScanInputViewSheets();
					break;

				// Callers must send ExcelCmd_AutoFitColumnsWithWidth, even though the method it
				// runs is AutoFitColumnsWithWrapping.
				case "ExcelCmd_AutoFitColumnsWithWidth":
					AutoFitColumnsWithWrapping(inSI);
					break;

				case "ExcelCmd_ClearCalibrationColumns":
					ClearCalibrationColumns();
					break;

				// Last case in the switch. Any Command not matched above falls out of the switch,
				// and ProcessCmd returns.
				case "ExcelCmd_DeletePbsCellsLeaveHeaders":
					DeletePbsCellsLeaveHeaders();
					break;
            }
        }
    }
}
