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
        public void IndentStopsAtZeroAndRowStatesAreSavedWithTheEstimate()
        {
            string file = NewFile();
            Session session = NewEstimate(file, "A", "B", "C");
            Model model = session.Estimate;
            int indent = (int)Row.AttributeID.TrueIndent;
            Assert.True(model.IndentBlocks(new[] { new[] { 3, 2 }, new[] { 3 } }, 2));
            Assert.True(model.IndentAt(1, 3, -1));
            Assert.Equal(new[] { "0", "1", "3" }, session.Estimate.Select(r => r.GetAttribute(indent)));
            Assert.False(model.IndentAt(3, 2, 1));

            Assert.True(model.ToggleRowStateBlocks(new[] { new[] { 1, 2 } }, Row.StateType.Hidden));
            Assert.True(model.ToggleRowStateBlocks(new[] { new[] { 2 } }, Row.StateType.Hidden));
            Assert.True(model.SetRowStateBlocks(new[] { new[] { 3 } }, Row.StateType.Locked, true));
            Assert.False(model.SetRowStateBlocks(new[] { new[] { 4 } }, Row.StateType.Locked, true));
            Assert.Equal(AceError.Code.NoError, session.SaveAs(file));
            session.Close();

            session = new Session();
            session.Open(file);
            Assert.Equal(new[] { "Hidden", "", "Locked" }, session.Estimate.Engine.Rows.Select(r => string.Join(",", r.States)));
            Assert.Equal("3", session.Estimate[3].GetAttribute(indent));
            session.Close();
        }

        [Fact]
        public void ColumnQueriesAnswerFromTheCells()
        {
            Session session = NewEstimate(NewFile(), "Frame", "Notes");
            Estimate estimate = session.Estimate;
            Column year = estimate.Columns.Add("FY 2027", "u1", Column.Content.Cost);
            Assert.Equal(2027, estimate.GetFYFromColumnID(year.ID));
            Assert.Equal(0, estimate.GetFYFromColumnID((int)Row.AttributeID.Name));

            int units = estimate.Columns.GetColumnID("Units");
            estimate[2].SetAttribute((int)Row.AttributeID.UniqueID, Identifier.CommentPrefix + "NOTE");
            estimate[2].SetAttribute(units, "each");
            Assert.True(estimate.IsColumnEmpty(year.ID));
            Assert.False(estimate.IsColumnEmpty(units));
            Assert.True(estimate.IsColumnEmpty(units, true));
            Assert.Equal("$M", estimate.Properties.GetUnitsString(CaseConfiguration.Units.Millions));
            session.Close();
        }

        private class Listener : IListener
        {
            public readonly List<string> Heard = new List<string>();
            public ActionTypeEnum EngineType { get; set; }
            public Type DelegateType { get { return null; } }
            public bool CheckInheritedDelegates { get { return false; } }
            public bool AlwaysListen { get { return false; } }
            public void OnAction(AceAction Action, ActionDirectionEnum Direction) { Heard.Add(Action.Description); }
        }

        [Fact]
        public void EngineReportsReachTheRegisteredListenersOfAllActions()
        {
            var session = new Session();
            var all = new Listener { EngineType = ActionTypeEnum.All };
            var delegates = new Listener { EngineType = ActionTypeEnum.Delegate };
            session.Register(all);
            session.Register(delegates);
            Assert.True(session.FireEngineStatusChanged(Session.EngineStatus.Busy));
            session.FireCaseUpdate(2, 5);
            session.Unregister(all);
            Assert.True(session.FireCalcProgress(40));
            Assert.Equal(new[] { "Engine status: Busy", "Case 5 updated in row 2" }, all.Heard);
            Assert.Empty(delegates.Heard);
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
