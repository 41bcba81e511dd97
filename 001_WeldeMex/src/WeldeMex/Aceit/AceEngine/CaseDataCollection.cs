/*
 * Holds an ordered, growable list of CaseData entries, exposed directly so callers change it
 * through Cases.
 */
using System.Collections.Generic;
using WeldeMex.Aceit.Util;

namespace WeldeMex.Aceit.AceEngine
{
    public class CaseDataCollection
    {
        List<CaseData> m_Cases;

        public CaseDataCollection()
        {
            m_Cases = new List<CaseData>();
        }

        public List<CaseData> Cases { get { return m_Cases; } }
    }
}
