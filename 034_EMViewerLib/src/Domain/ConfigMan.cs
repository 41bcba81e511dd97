/*
 * Keeps a string-keyed store of arbitrary configuration objects and the current external
 * application mode, which starts as Undefined. GetData returns null for a missing key, so a
 * missing key reads the same as one stored with null.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SpreadsheetGear;


namespace EMViewerLib.Domain
{
    public class ConfigMan
    {
        private SortedDictionary<string, Object> _conData;
        public enum ExternalAppMode { Undefined, QDVLaunched, QDVFile, ACEIT}
        private ExternalAppMode _currExtAppMode;

        public ConfigMan()
        {
            _currExtAppMode = ExternalAppMode.Undefined;
            _conData = new SortedDictionary<string, Object>();
        }

        public void SetCurrentExternalAppMode(ExternalAppMode extAppMode)
        {
            _currExtAppMode = extAppMode;
        }

        public ExternalAppMode GetCurrentExternalAppMode()
        {
            return _currExtAppMode;
        }

        public Object GetData(string key)
        {
            if (_conData.Keys.Contains(key)) return _conData[key];
            else return null;
        }

        public void SetData(string key, Object value)
        {
            // Indexer assignment inserts a new key or replaces the existing value, so the last
            // value set wins.
            _conData[key] = value;
        }
    }
}
