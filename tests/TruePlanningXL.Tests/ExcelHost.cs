using System.Collections.Generic;
using TruePlanningXLBrain;
using TruePlanningXLDAL;
using TruePlanningXLDomain;
using TruePlanningXLVM.ViewModels;

namespace TruePlanningXL.Tests
{
    /// <summary>
    /// Does the add-in host's part in the tests: wires the engine as the add-in's TpXlEngine does,
    /// keeps the workbook's sheets in memory, answers the brain's sheet reads as the add-in's
    /// ExcelEngine does, and records every command and message.
    /// </summary>
    public class ExcelHost
    {
        /// <summary>The brain is one per process, so the tests share one host.</summary>
        public static readonly ExcelHost Instance = new ExcelHost();

        public const string TPVersion = "TruePlanning_16_4";
        public readonly Dictionary<string, ExcelData> Sheets = new Dictionary<string, ExcelData>();
        public readonly List<ExcelSheetInfo> Commands = new List<ExcelSheetInfo>();
        public readonly List<string> Messages = new List<string>();
        public readonly EngineBucket eb = new EngineBucket();
        public readonly IBrain Brain;
        public readonly MainViewModel VM;

        private ExcelHost()
        {
            // The cost tool's client key, as its installation leaves it.
            Microsoft.Win32.Registry.CurrentUser.CreateSubKey(@"Software\PRICE Systems\" + TPVersion).Dispose();
            eb.myLog = new LogManager(TPVersion);
            eb.myMsg = new MsgDispenser();
            eb.myMsg.SendMsgEvent += (s, e) => Messages.Add(e.msg);
            eb.myMsg.ErrorMsgEvent += (s, e) => Messages.Add("Error: " + e.Msg + " " + e.Details);
            eb.myMsg.AskYesNoEvent += (s, e) => Brain.SetYesNo(true);
            eb.myFB = new FileBridge();
            eb.myXB = new XmlBridge();
            eb.myReg = new RegBridge(TPVersion);
            eb.myCmd = new CmdDispenser();
            eb.myCmd.ExcelCmdEvent += (s, e) => Excel(e.mySI);
            // The add-in's resource table: a key stands for its own text here.
            eb.myCmd.GetResEvent += (s, e) => Brain.SetResourceValue(e.resourceId);
            Brain = TruePlanningXLBrain.Brain.GetBrains(eb);
            Brain.SetCurTPVersion(TPVersion);
            VM = new MainViewModel(Brain, TPVersion);
        }

        public static ExcelData Sheet(int cols, params object[] cells)
        {
            var sheet = new ExcelData();
            sheet.SetDataSize(cells.Length / cols, cols);
            for (int i = 0; i < cells.Length; i++)
            {
                sheet.SetCell(i / cols, i % cols, cells[i]);
            }
            return sheet;
        }

        public void Clear()
        {
            Sheets.Clear();
            Commands.Clear();
            Messages.Clear();
        }

        private void Excel(ExcelSheetInfo si)
        {
            Commands.Add(si);
            switch (si.Command)
            {
                case "ExcelCmd_CheckForSheetById":
                case "ExcelCmd_GetDataFromSheet":
                case "ExcelCmd_GetDataFromSheetNoHeaders":
                case "ExcelCmd_GetHeadersFromSheet":
                    if (Sheets.TryGetValue(si.SheetId, out ExcelData sheet))
                    {
                        sheet.SheetId = si.SheetId;
                        Brain.SetExcelData(new List<ExcelData> { sheet });
                    }
                    break;
                case "ExcelCmd_GetDataFromSheetBySheetName":
                    if (Sheets.TryGetValue(si.GetSheetName(), out ExcelData named))
                    {
                        Brain.SetExcelData(new List<ExcelData> { named });
                    }
                    break;
                default:
                    if (si.EData != null && si.SheetId != null)
                    {
                        Sheets[si.SheetId] = si.EData;
                    }
                    break;
            }
        }
    }
}
