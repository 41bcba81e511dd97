/*
 * Holds a reference kind, an item key and a column ID, all set once in the constructor and read
 * back through get-only properties.
 */
using System;

namespace WeldeMex.Aceit.AceEngine
{
    public class ItemReference
    {
        public enum ReferenceTypeEnum { Cell, Milestone, DataTable, RiskCDF, Section };

    ReferenceTypeEnum m_RefType;
    string m_ItemKey;
    int m_Index;
    int m_ColID;

    public ItemReference(ReferenceTypeEnum Type, string ItemKey, int ColID)
    {
      m_RefType = Type;
      m_ItemKey = ItemKey;
      // Index is not a constructor argument, so every new reference starts with -1 here.
      m_Index = -1;
      m_ColID = ColID;
    }

    public ReferenceTypeEnum Type { get { return m_RefType;} }
    public string ItemKey { get { return m_ItemKey; } }
    public int Index { get { return m_Index; } }
    public int ColumnID { get { return m_ColID; } }
  }
}
