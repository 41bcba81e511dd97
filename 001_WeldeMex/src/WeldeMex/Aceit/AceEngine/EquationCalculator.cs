/*
 * Records which plain variables and which per-row DEC variables have been declared, giving each a
 * NaN placeholder value, and answers whether a name, or a name on a given row, is present.
 * Disposal frees the engine only when disposing is true.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.IO;

namespace WeldeMex.Aceit.AceEngine
{
    public partial class EquationCalculator : IDisposable
    {
        unsafe TCalcEngine* m_Parser = null;

        private Dictionary<string, double> m_DefinedVariables = new Dictionary<string, double>();
        /// <summary>
        /// Keyed by (row, name), so the same name can be declared separately on different rows.
        /// </summary>
        private Dictionary<Tuple<int, string>, double> m_DefinedDECVariables = new Dictionary<Tuple<int, string>, double>();

        #region API Functions

		public bool IsVariableDefined(string variable)
		{
			return this.m_DefinedVariables.ContainsKey(variable);
		}

		public bool IsDECDefined(string variable, int row)
		{
			return this.m_DefinedDECVariables.ContainsKey(Tuple.Create<int, string>(row, variable));
		}

        public void AddVariable(string variableName)
        {
            if (!m_DefinedVariables.ContainsKey(variableName))
            {
                // Adding a name that already exists does nothing, so a value already stored is
                // never reset to NaN.
                m_DefinedVariables[variableName] = Double.NaN;
            }
        }

        public void AddDECVariable(string variableName, int rowNumber)
        {
            if (!m_DefinedDECVariables.ContainsKey(Tuple.Create<int, string>(rowNumber, variableName)))
            {
                m_DefinedDECVariables[Tuple.Create<int, string>(rowNumber, variableName)] = Double.NaN;
            }
        }

        #endregion

		#region IDisposable Support
		protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			if (disposing)
				FreeEngine();
			}

        public void Dispose()
		{
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }
		#endregion
	}
}
