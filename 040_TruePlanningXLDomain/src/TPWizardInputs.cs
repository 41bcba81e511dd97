/*
 * Wizard input holding a value, a unit and two string lists filled from semicolon-separated text.
 */
using System;
using System.Collections.Generic;

namespace TruePlanningXLDomain
{
	public class TPWizardInputs
	{
		public TPWizardInputs()
		{
			Units = new List<string>();
			Selections = new List<string>();
		}
		public string Name { get; set; }
		public string Unit { get; set; }
		public string Value { get; set; }
		public List<string> Units { get; set; }
		public List<string> Selections { get; set; }
		public int Column { get; set; }

		public void SetUnitList(string inU)
		{
			// Clearing first makes each call replace the list. For example, "a;;b;" yields [a, b],
			// because empty pieces are dropped; null or empty input leaves the list empty.
			Units.Clear();
			if (String.IsNullOrEmpty(inU))
			{
				return;
			}

			var u = inU.Split(';');
			for (int i = 0; i < u.GetLength(0); i++)
			{
				if (!String.IsNullOrEmpty(u[i]))
				{
					Units.Add(u[i]);
				}
			}
		}

		public void SetSelectionList(string inS)
		{
			// Same parsing as SetUnitList, applied to Selections.
			Selections.Clear();
			if (String.IsNullOrEmpty(inS))
			{
				return;
			}

			var s = inS.Split(';');
			for (int i = 0; i < s.GetLength(0); i++)
			{
				if (!String.IsNullOrEmpty(s[i]))
				{
					Selections.Add(s[i]);
				}
			}
		}
	}
}
