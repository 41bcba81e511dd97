/*
 * Wraps a native results object and reads risk statistics, buying-year results, learning slopes
 * and yearly buy quantities from it through Module1, keeping the wrapper alive across each call.
 * IsLinked only reports whether the pointer is shared. GetBYResults and GetLearningCurveData hand
 * out new wrappers over native data reached from the same pointer.
 */
#region Using Directives

using System;
using System.Runtime.InteropServices;

#endregion

namespace WeldeMex.Aceit.AceEngine;

public partial class Results : UnixTimeNotifier, IDisposable
{
	private unsafe TResults* m_Results;

	private bool m_IsPersonal;

	public static unsafe string GetResultsLabel(CaseConfiguration.InflationType InflationType, CaseConfiguration.ResultValueType ResultType)
	{
		// The enum values are cast straight to the native types, so their numbering must match.
		// new string(char*) copies characters up to the first null.
		return new string(Module1.LocalResultResultsLabel((TICEInflator.TType)InflationType, (TConfiguration.TResultType)ResultType));
	}

	public bool IsLinked
	{
		[return: MarshalAs(UnmanagedType.U1)]
		get
		{
			return !m_IsPersonal;
		}
	}

	public unsafe bool HasRiskStats
	{
		[return: MarshalAs(UnmanagedType.U1)]
		get
		{
			bool result = Module1.HasProperRiskStats(m_Results);
			GC.KeepAlive(this);
			return result;
		}
	}

	public unsafe Results GetBYResults([MarshalAs(UnmanagedType.U1)] bool IsWithRiskOK)
	{
		// The third argument is always true here; a null native result gives null rather than an
		// empty Results.
		TResults* properBuyingYearResults = Module1.GetProperBuyingYearResults(m_Results, IsWithRiskOK, true);
		if (properBuyingYearResults == null)
		{
			GC.KeepAlive(this);
			return null;
		}
		GC.KeepAlive(this);
		return new Results(properBuyingYearResults);
	}

	public unsafe LearningCurveData GetLearningCurveData(int ItemID)
	{
		return new LearningCurveData(m_Results, ItemID);
	}

	public unsafe double GetLearningSlope(int ItemID)
	{
		double result = Module1.GetProperLearningSlope(m_Results, ItemID);
		GC.KeepAlive(this);
		return result;
	}

	public unsafe double GetYearBuyQty(int ItemID, int Year)
	{
		double result = Module1.GetProperYearBuyQty(m_Results, ItemID, Year);
		GC.KeepAlive(this);
		return result;
	}

	public RiskStatistics GetRiskStats(int ItemID, string Date)
	{
		// Both overloads forward a null code to GetRiskStatsWithCode.
		return GetRiskStatsWithCode(ItemID, null, Date);
	}

	public RiskStatistics GetRiskStats(int ItemID)
	{
		return GetRiskStatsWithCode(ItemID, null);
	}

	protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool ExplicitDispose)
	{
		if (ExplicitDispose)
		{
			DeleteManaged();
		}
	}

	public void Dispose()
	{
		Dispose(ExplicitDispose: true);
		GC.SuppressFinalize(this);
	}
}
