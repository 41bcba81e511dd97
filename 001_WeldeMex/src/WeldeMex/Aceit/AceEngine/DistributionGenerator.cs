/*
 * Holds the settings for building a distribution (count, iterations defaulting to 200, a skew
 * flag, interpolation bounds 0 and 1) and summary statistics that start as NaN. Risk groups are
 * kept by name, so each name maps to one group. NextRNum draws integers from native random
 * routines and records them, so one instance never returns the same value twice.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace WeldeMex.Aceit.AceEngine
{
	/// <summary>
	/// Creates a probability distribution given specified data
	/// </summary>
	public class DistributionGenerator : IDisposable
	{
		private int m_Count;

		private int m_Iterations;

		private bool m_IsAdjustingForSkew;

		private double m_LowInterp;

		private double m_HighInterp;

		private double m_Min = double.NaN;

		private double m_Max = double.NaN;

		private double m_Mode = double.NaN;

		private double m_Mean = double.NaN;

		private double m_StdDev = double.NaN;

		private Dictionary<string, RiskGroup> m_Groups;

		private SortedSet<int> m_UsedSeeds;

		public int Count
		{
			get
			{
				return m_Count;
			}
			set
			{
				m_Count = value;
			}
		}

		public int Iterations
		{
			get
			{
				return m_Iterations;
			}
			set
			{
				m_Iterations = value;
			}
		}

		public bool IsAdjustingPercentilesForSkew
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				return m_IsAdjustingForSkew;
			}
			[param: MarshalAs(UnmanagedType.U1)]
			set
			{
				m_IsAdjustingForSkew = value;
			}
		}

		public double LowInterp => m_LowInterp;

		public double HighInterp => m_HighInterp;

		public double Min => m_Min;

		public double Max => m_Max;

		public double Mode => m_Mode;

		public double Mean => m_Mean;

		public double StdDev => m_StdDev;

		public DistributionGenerator()
		{
			m_Count = 0;
			m_Iterations = 200;
			m_IsAdjustingForSkew = false;
			m_LowInterp = 0.0;
			m_HighInterp = 1.0;
			m_Groups = new Dictionary<string, RiskGroup>();
			m_UsedSeeds = new SortedSet<int>();
		}

		/// <summary>
		/// Adds the risk group with the specified name to the group, if needed
		/// </summary>
		public RiskGroup AddGroup(string name)
		{
			// A repeated name returns the existing group unchanged; a null name makes the
			// dictionary throw.
			if (!m_Groups.ContainsKey(name))
			{
				m_Groups.Add(name, new RiskGroup(name));
			}
			return m_Groups[name];
		}

		private unsafe int NextRNum()
		{
			int num;
			do
			{
				// Scales the native unit value by int.MaxValue and truncates, e.g. 0.5 gives
				// 1073741823.
				num = (int)(NativeMethods.RandomUnit(NativeMethods.RandomSeed()) * (double)2147483647u);
			}
			while (m_UsedSeeds.Contains(num));
			// Recording the value is what makes the loop above reject it on later calls.
			m_UsedSeeds.Add(num);
			GC.KeepAlive(this);
			return num;
		}

		protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			if (disposing)
			{
				// Only drops references without disposing the groups; later AddGroup or NextRNum
				// calls would meet null collections.
				m_UsedSeeds = null;
				m_Groups = null;
			}
		}

		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}
	}
}
