/*
 * Implements IExcelAccess with one method that returns a fixed greeting string.
 */
using System.Linq;
using SpreadsheetGear;
using EMViewerLib.Domain;
using LaunchPadUtility;

namespace EMViewerLib.DAL
{
    public class ExcelAccessStub : IExcelAccess
    {
        public string HelloWorld()
        {
            return "Hello World from ExcelAccessStub";
        }
    }
}
