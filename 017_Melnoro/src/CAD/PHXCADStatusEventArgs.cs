/*
 * Carries one status event: the type set by the constructor, plus only those of the public fields
 * that the raising operation fills, the rest left null.
 */
using System;
using Melnoro.Resources;

namespace Melnoro.CAD
{
    [Serializable]
    public class PHXCADStatusEventArgs
    {
        public	PHXCADStatusEventType type;
        public string varName;
        public string varValue;
        public string fileName;
        public string macroName;
        public string message;

        public PHXCADStatusEventArgs(PHXCADStatusEventType type)
        {
            this.type = type;
        }
    }
}
