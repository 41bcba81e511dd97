using Microsoft.Office.Interop.Excel;
using Microsoft.Office.Tools.Ribbon;
using System;
using System.Collections.Generic;
using System.Linq;
using TruePlanningXLBrain;
using TruePlanningXLDomain;

namespace TruePlanningXLAddin.Engine
{
    public partial class ExcelEngine
    {
        //used to obtain a matrix of data of the either the whole sheet
        private ExcelData GetSheetData(Worksheet ws, bool textOnly)
        {
            // A null worksheet is rejected outright rather than returning an empty grid, so
            // callers can tell a missing sheet from an empty one.
            if (ws == null)
            {
                throw new Exception(string.Format("Worksheet data cannot be obtained because the inbound Worksheet object was null."));
            }

            int rowcnt = GetLastRowUsed(ws);
            int colcnt = GetLastColumnUsed(ws);

            // A value of -1 from either count means the sheet has no used cells, so an empty
            // ExcelData is returned and no range is read.
            if (rowcnt == -1 || colcnt == -1)
            {
                return new ExcelData();
            }

            // The range always starts at A1, so grid index [0,0] is cell A1 even when the used
            // area begins further in.
            Range first = ws.Cells[1, 1];
            Range last = ws.Cells[rowcnt, colcnt];
            Range wholerange = ws.Range[first, last];

            object[,] objarr = null;
            if (textOnly)
            {
                //do Autofit on columns for the sheet in question so we can get the text off the sheet properly
                wholerange.Columns.AutoFit();

                // The grid is filled cell by cell so it is zero-based from the start, matching the
                // zero-based copy below.
                objarr = new object[rowcnt, colcnt];
                for (int r = 1; r <= rowcnt; r++)
                {
                    for (int c = 1; c <= colcnt; c++)
                    {
                        //IMPORTANT:
                        //use .Text to obtain an string approximation of the cell
                        //use .Value2 (or .Value) to obtain the raw data in the cell (e.g. 3518 whereas Text might have been 03/15/1919)
                        Range oRng = ws.Cells[r,c];
                        // Empty cells become "" instead of their Text. Text is the displayed
                        // string, which depends on column width and format; the AutoFit above
                        // keeps it from showing as "####".
                        objarr[r - 1, c - 1] = oRng.Value2 == null ? "" : oRng.Text;
                    }
                }
            }
            else
            {
                //dump whole sheet contents to array
                object rangeValue = wholerange.Value2;
                // Value2 of a multi-cell range is a one-based object[,], so the indexes run from
                // 1, not 0.
                objarr = rangeValue as object[,];
                if (objarr == null)
                {
                    //a single cell range gives a single value rather than an array
                    objarr = new object[1, 1];
                    objarr[0, 0] = rangeValue;
                }
            }

            // The grid is copied into a zero-based array of the same shape so that GetCell(0, 0)
            // reads A1 for both branches.
            object[,] obj = new object[objarr.GetLength(0), objarr.GetLength(1)]; ;
                int cnt = objarr.GetLength(0) * objarr.GetLength(1);
            // Array.Copy treats both rank-2 arrays as flat row-major runs. For example, 3 rows by
            // 4 columns copies 12 elements in order.
            Array.Copy(objarr, objarr.GetLowerBound(0), obj, obj.GetLowerBound(0), cnt);

            ExcelData data = new ExcelData();
            data.RowCnt = rowcnt;
            data.ColCnt = colcnt;
            data.Data = obj;
            data.SheetName = ws.Name;
            // The ID is taken from A1. SheetId is left unset when A1 is empty.
            object id = data.GetCell(0, 0);
            if (id != null)
            {
                data.SheetId = id.ToString();
            }
            return data;
        }

        private void GetHeadersFromSheetsWithId(ExcelSheetInfo esi)
        {
            //this will be a return object
            List<ExcelData> sheetheaders = new List<ExcelData>();

            //assume the ID (GUID) is always the first thing on the sheet in A1
            List<string> ids = new List<string>() { esi.SheetId };

            //we only check sheets that contain an ID in A1
            foreach (Worksheet ws in Globals.ThisAddIn.Application.ActiveWorkbook.Worksheets)
            {
                //get the headers row which is the same number of columns as the data on the sheet
                //this presumes headers match any data!
                //note that the second row of the Input type sheets will potentially contain two entries (one for Mapped Columns, one for Summary Columns
                //but we only need the first lines for header matching
                int colcntA = GetLastColumnUsed(ws);
                // Sheets with no used columns are skipped.
                if (colcntA > 0)
                {
                    Range fstA = ws.Cells[1, 1];
                    // Reading two rows guarantees that Value2 is an object[,] even when there is
                    // only one column, so the cast below holds.
                    Range lastA = ws.Cells[2, colcntA];
                    Range wholerangeA = ws.Range[fstA, lastA];

                    //dump headers contents to array
                    object[,] objarrA = (object[,])wholerangeA.Value2;

                    //check if header id matches desired id
                    if (objarrA[1, 1] != null)
                    {
                        string thisid = objarrA[1, 1].ToString();
                        if (ids.Contains(thisid))
                        {
                            // A matching sheet is made visible, so the headers handed on always
                            // come from visible sheets.
                            if (ws.Visible != XlSheetVisibility.xlSheetVisible)
                            {
                                ws.Visible = XlSheetVisibility.xlSheetVisible; //we might have to show this sheet as some sheet needed this GUID/header sheet set is hidden
                            }
                            ExcelData sheetheader = new ExcelData();
                            sheetheader.SetDataSize(2, colcntA); //give the ExcelData enough rows to capture the two header rows
                            for (int x = 1; x <= colcntA; x++)
                            {
                                // A summary header is only kept where the column also has a mapped
                                // header in row 2.
                                if (objarrA[2, x] != null)
                                {
                                    sheetheader.SetCell(1, x - 1, objarrA[2, x]); //mapped column (second header row) (unless there's an error of course!)
                                    if (objarrA[1, x] != null)
                                    {
                                        sheetheader.SetCell(0, x - 1, objarrA[1, x]); //summary column (first header row)
                                    }
                                }
                                else
                                {
                                    //When HETs TES XL des with XLAData.IncrementInputsEditionIdValue() (i.e. "(1)") in it the mapped columns are missing from the headers!
                                    //we have to exclude this type of header from the list above, but still allow it here!
                                    if (x == 1)
                                    {
                                        // Keeps A1 as the ID when row 2 is blank, so GetCell(0, 0)
                                        // below is never null: A1 was checked non-null above.
                                        sheetheader.SetCell(0, 0, objarrA[1, 1]); //set the summary column to our "id" (cell A1)
                                    }
                                }
                            }

                            sheetheader.SheetName = ws.Name; //NOTE:  sheetheader.SheetName will be what the userr calls the sheet in Excel - this is a name added by the .cs dll DataContracts!
                            sheetheader.SheetId = sheetheader.GetCell(0, 0).ToString(); //keep the Guid id with the headers
                            sheetheaders.Add(sheetheader);
                        }
                    }
                }    
            }

            // The list is passed on even when it is empty, meaning no sheet carried a matching ID.
            myBrain.SetExcelData(sheetheaders);
        }

        private void CreateGenericSheetIfNeeded(ExcelSheetInfo esi)
        {
            //if we get here we need to check if the sheet exists, and if it doesn't, we need to create it with the needed these identifying info

            //get the sheets for checking
            bool foundsheet = false;
            string sheetname = string.Empty;
            List<string> sheets = new List<string>();
            foreach (Worksheet ws in Globals.ThisAddIn.Application.ActiveWorkbook.Worksheets)
            {
                sheets.Add(ws.Name);
                // A sheet counts as existing only when A1 matches the ID and B1 matches the full
                // name info. An ID match alone is not enough.
                object v = ws.Cells[1, 1].Value;
                if (v != null && v.ToString() == esi.SheetId)
                {
                    v = ws.Cells[1, 2].Value;
                    if (v != null && v.ToString() == esi.FullSheetNameInfo)
                    {
                        foundsheet = true;
                        break;
                    }
                }
            }

            if (!foundsheet)
            {
                //if we get here we need to create the sheet with the identifiers and values
                //there might be an existing sheet with this name but not the same inputs/output, so we have to find a new name for this temporal sheet
                //BUT in most cases the FullSheetName stays the same
                string sheetname2 = esi.GetSheetName();

                //truncate to 31 chars if too long for Excel
                if (sheetname2.Length > 31)
                {
                    // Excel sheet names allow at most 31 characters. This cut leaves 30.
                    sheetname2 = sheetname2.Substring(0, 30);
                }

                // Suffixes run from (2) to (99). If every candidate is taken, the check below
                // throws.
                int cnt = 2;
                while (cnt <= 99) //if we make 99 sheets of this same name, the sheet names are getting clogged up - we should archive these temporal sheets and the new ones from then
                {
                    if (sheets.Contains(sheetname2))
                    {
                        string cs = cnt.ToString();

                        //make room for the chars that will be appended (i.e. "(2)" ,"(3)"
                        if (cs.Length == 1)
                        {
                            // A one-digit suffix such as "(5)" adds 3 characters, so 27 + 3 = 30.
                            if (sheetname2.Length > 27)
                            {
                                sheetname2 = sheetname2.Substring(0, 27);
                            }
                        }
                        else
                        {
                            // A two-digit suffix such as "(12)" adds 4 characters, so 26 + 4 = 30.
                            if (sheetname2.Length > 26)
                            {
                                sheetname2 = sheetname2.Substring(0, 26);
                            }
                        }

                        //append it
                        sheetname2 = sheetname2 + "(" + cs + ")";
                        cnt++;
                    }
                    else
                    {
                        // Setting the counter past 99 ends the loop with the first free name.
                        cnt = 100; //exit
                    }
                }


                // This check is reached when all 98 suffixed names were already taken.
                if (sheets.Contains(sheetname2))
                {
                    throw new Exception(string.Format("Unable to create a sheet name for temporal input: {0}", esi.GetSheetName()));
                }

                //add it
                Worksheet temp = Globals.ThisAddIn.Application.ActiveWorkbook.Worksheets.Add();
                // The added sheet is found as the one name that is not in the list taken before
                // the Add, rather than by relying on the Add return value.
                foreach (Worksheet ws in Globals.ThisAddIn.Application.ActiveWorkbook.Worksheets)
                {
                    if (!sheets.Contains(ws.Name))
                    {
                        temp = ws;
                        temp.Name = sheetname2;

                        // A1 and B1 carry the ID and full name info, the same pair the search
                        // above uses to recognise the sheet.
                        temp.Cells[1, 1].Value = esi.SheetId;
                        temp.Cells[1, 2].Value = esi.FullSheetNameInfo;

                        if (esi.EData != null)
                        {
                            // Only the first four cells of EData row index 1 are copied, into A2
                            // to D2, and null cells are left blank.
                            for (int x = 0; x < 4; x++)
                            {
                                int y = x + 1;
                                object cell = esi.EData.GetCell(1, x);
                                if (cell != null)
                                {
                                    temp.Cells[2, y].Value = cell.ToString();
                                }
                            }
                        }    
                    }
                }
            }
            return;
        }
    }
}
