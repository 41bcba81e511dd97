using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using WeldeMex.Aceit.AceEngine;
using Xunit;

namespace AceEngine.Tests
{
    public class EstimateTests
    {
        internal static string NewFile()
        {
            string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            Directory.CreateDirectory(folder);
            return Path.Combine(folder, "estimate.aces");
        }

        internal static Session NewEstimate(string file, params string[] names)
        {
            var session = new Session();
            Assert.Equal(AceError.Code.NoError, session.Open(file));
            session.Estimate.InsertAt(1, names.Length);
            for (int i = 0; i < names.Length; i++)
                session.Estimate[i + 1].SetAttribute((int)Row.AttributeID.Name, names[i]);
            return session;
        }

        private static string[] Names(Estimate estimate)
        {
            return estimate.Select(r => r.GetAttribute((int)Row.AttributeID.Name)).ToArray();
        }

        [Fact]
        public void RowsColumnsAndYearsSurviveSaveAndReopen()
        {
            string file = NewFile();
            Session session = NewEstimate(file, "Vehicle", "Frame");
            Column column = session.Estimate.Columns.Add("FY 2027", "u1", Column.Content.Cost);
            session.Estimate[2].SetAttribute(column.ID, "120");
            session.Estimate.Properties.LastYear = 2030;
            Assert.Null(session.Estimate.Columns.Add("FY 2027", "u2", Column.Content.Cost));
            Assert.Equal(AceError.Code.NoError, session.SaveAs(file));
            session.Close();

            session = new Session();
            Assert.Equal(AceError.Code.NoError, session.Open(file));
            Assert.Equal(new[] { "Vehicle", "Frame" }, Names(session.Estimate));
            Assert.Equal("120", session.Estimate[2].GetAttribute(session.Estimate.Columns.GetColumnID("FY 2027")));
            Assert.Equal(2030, session.Estimate.Properties.LastYear);
            session.Close();
        }

        [Fact]
        public void RowsMoveInsertAndRemoveAsBlocks()
        {
            Session session = NewEstimate(NewFile(), "A", "B", "C", "D");
            Model model = session.Estimate;
            Assert.True(model.MoveAt(1, 2, 5));
            Assert.Equal(new[] { "C", "D", "A", "B" }, Names(session.Estimate));
            Assert.True(model.MoveAt(4, 1, 1));
            Assert.Equal(new[] { "B", "C", "D", "A" }, Names(session.Estimate));
            Assert.Equal("", model.InsertNew(2, 1, false).GetAttribute((int)Row.AttributeID.Name));
            Assert.Equal(new[] { "B", "C", "", "D", "A" }, Names(session.Estimate));
            Assert.False(model.RemoveAt(5, 2));
            Assert.True(model.RemoveAt(2, 2));
            Assert.Equal(new[] { "B", "D", "A" }, Names(session.Estimate));
            Assert.Null(model[4]);
            session.Close();
        }

        [Fact]
        public void FindMatchesWholeWordsAndReplaceKeepsTheRest()
        {
            Session session = NewEstimate(NewFile(), "Cost of cost", "costly COST_1", "none");
            var finder = new FindReplacer(session, false, true);
            List<FindResult> found = finder.Find("cost");
            Assert.Equal(new[] { 1 }, found.Select(f => f.RowIndex));
            Assert.Equal(2, found[0].OccurrenceCount);
            Assert.Equal("Name", found[0].ColumnTitle);

            finder.MatchWholeWord = false;
            finder.MatchCase = true;
            Assert.Equal(2, finder.Replace("cost", "fee").Count);
            Assert.Equal(new[] { "Cost of fee", "feely COST_1", "none" }, Names(session.Estimate));
            session.Close();
        }
    
        [Fact]
        public void UniqueIdRenameReplacesWholeTokensAndTheIdCell()
        {
            Session session = NewEstimate(NewFile(), "Item A", "Total");
            int equation = session.Estimate.Columns.GetColumnID("Equation / Throughput");
            session.Estimate[1].SetAttribute((int)Row.AttributeID.UniqueID, "PUMP(1)");
            session.Estimate[2].SetAttribute(equation, "pump * 2 + PUMPX + Pump");
            var replacer = new UniqueIDReplacer(session);
            Assert.Equal(2, replacer.GetReferenceCount("PUMP"));
            Assert.Equal(new[] { 1 }, replacer["PUMP"]);

            Assert.Equal(2, replacer.Replace("PUMP", "MOTOR"));
            Assert.Equal("MOTOR * 2 + PUMPX + MOTOR", session.Estimate[2].GetAttribute(equation));
            Assert.Equal("MOTOR(1)", session.Estimate[1].GetAttribute((int)Row.AttributeID.UniqueID));
            Assert.Equal(new[] { 1, 2 }, replacer.ModifiedRows.OrderBy(r => r));
            session.Close();
        }
    }
}
