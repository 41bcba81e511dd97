/*
 * Plain container for one input: its name, sheet and type, plus its row strings in a list the
 * constructor creates empty.
 */
using System.Collections.Generic;

namespace ActReport.Utility
{
    public class ExcelInputWrapper
    {
        public const int ExcelInputWrapperColumnCnt = 4;
        public string InputName { get; set; }
        public string SheetName { get; set; }
        public string InputType { get; set; }
        public List<string> rows;
        public ExcelInputWrapper()
        {
            rows = new List<string>();
        }
    }
}
