/*
 * Builds a table that maps each string in a list to its zero-based position and hands it to the
 * base converter through the inherited hash field, along with a starting selected index.
 */
using System.Collections;
using System.Collections.Generic;

using static ValdeTo.Message.TID;

public class CustomComboItemConverter : ValdeTo.Model.ComboBoxItemTypeConverter
{
    private Hashtable _comboHash;

    public override void GetConvertHash()
    {
        _hash = _comboHash;
    }

    public CustomComboItemConverter(List<string> values)
    {
        _comboHash = new Hashtable();
        for (int i = 0; i < values.Count; i++)
        {
            // Each key is the string's list index, so ["Low", "High"] gives 0 → "Low" and 1 →
            // "High".
            _comboHash.Add(i, values[i]);
        }
        // The table must be built before this call, because this call copies the reference into
        // the base field.
        this.GetConvertHash();
        this.value = 0;
    }
    public int value { get; set; }

    public CustomComboItemConverter(List<string> values, int s)
    {
        _comboHash = new Hashtable();
        for (int i = 0; i < values.Count; i++)
        {
            _comboHash.Add(i, values[i]);
        }
        this.GetConvertHash();
        // The index in s is stored as given, with no check against values.Count.
        this.value = s;
    }
}
