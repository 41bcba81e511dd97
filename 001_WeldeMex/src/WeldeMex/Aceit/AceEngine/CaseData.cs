/*
 * Describes one case to bring in: the source case, the name it would take, where it goes and what
 * to do with it. The constructor picks the default destination and action from whether a matching
 * case was found. Both stay settable afterwards, while Actions offers every choice in enum order.
 */
using System;
using System.Collections.Generic;

namespace WeldeMex.Aceit.AceEngine
{
    public class CaseData
    {
        public enum ActionEnum
        {
            Insert,
            Overwrite,
            Merge,
            Ignore
        }

        CaseInputs m_Case;
        string m_NewCaseName;
        string m_Destination;
        List<ActionEnum> m_Actions;
        ActionEnum m_Action;
        /// <summary>
        /// Found sets the defaults: false gives Destination = NewCaseName with Insert, true gives
        /// Destination = Case.Title with Overwrite. Case must be non-null when Found is true, and
        /// whenever OldCaseName is read.
        /// </summary>
        public CaseData(CaseInputs Case, string NewCaseName, bool Found)
        {
            m_Case = Case;
            m_NewCaseName = NewCaseName;
            if(!Found)
            {
                m_Destination = NewCaseName;
                m_Action = ActionEnum.Insert;
            }
            else
            {
                m_Destination = Case.Title;
                m_Action = ActionEnum.Overwrite;
            }
            m_Actions = new List<ActionEnum>();
            m_Actions.Add(ActionEnum.Insert);
            m_Actions.Add(ActionEnum.Overwrite);
            m_Actions.Add(ActionEnum.Merge);
            m_Actions.Add(ActionEnum.Ignore);
        }

        public string OldCaseName { get { return m_Case.Title; } }
        public string NewCaseName { get { return m_NewCaseName; } }
        public string Destination { get { return m_Destination; } set { m_Destination = value; } }
        public CaseInputs Case {  get { return m_Case; } }
        public ActionEnum Action { get { return m_Action; } set { m_Action = value; } }
        public List<ActionEnum> Actions { get { return m_Actions; } }
    }
}
