/*
 * Reads the statistics of a native risk row for one phase, m_Index. It covers per-iteration draws
 * and rank order, mean and standard deviations, point estimate, cost at a confidence, confidence
 * at a cost, and an output CDF. Each member forwards to Module1 and casts ResultTypeEnum straight
 * to the native return type. Parameterless forms and one-argument overloads use Value.
 * GetOutputCDF returns null for a point distribution; otherwise it allocates a new 400-byte CDF
 * spec and wraps it in an unlinked RiskSpecification.
 */
using System;
using System.Runtime.InteropServices;
namespace WeldeMex.Aceit.AceEngine
{
	public partial class RiskStatistics : NativeNotifier2, IDisposable
	{
		/// <summary>
		/// The explicit numbers matter: the enum is cast directly to TRiskRow.TReturnType, so
		/// Factor=0, Percent=1 and Value=2 must stay as they are.
		/// </summary>
		public enum ResultTypeEnum
		{
			Value = 2,
			Factor = 0,
			Percent = 1
		}

		private unsafe TRiskRow* m_Stats;

		private int m_Index;

		private bool m_IsPersonal;

		public unsafe double GetDraw(int Iteration)
		{
			double result = Module1.GetDraw(m_Stats, Iteration, m_Index);
			GC.KeepAlive(this);
			return result;
		}

		public unsafe double GetOutputDraw(int Iteration)
		{
			double result = Module1.GetOutputDraw(m_Stats, Iteration, m_Index);
			GC.KeepAlive(this);
			return result;
		}

		public unsafe int GetRankOrder(int Iteration)
		{
			// Unlike GetDraw and GetOutputDraw, rank order is looked up by iteration alone,
			// without the phase index.
			int result = Module1.GetRankOrder(m_Stats, Iteration);
			GC.KeepAlive(this);
			return result;
		}

		public unsafe RiskSpecification GetOutputCDF()
		{
			// A point distribution returns null before any native memory is allocated.
			if (Module1.IsPointDistribution(m_Stats))
			{
				GC.KeepAlive(this);
				return null;
			}
			TRiskCDFSpec* ptr = (TRiskCDFSpec*)Module1.@new(400ul);
			bool constructed = false;
			TRiskCDFSpec* output;
			try
			{
				if (ptr != null)
				{
					// If the allocation yields null, output stays null and the wrapper is built
					// around a null spec.
					output = Module1.CreateOutputCDF(m_Stats, ptr);
				}
				else
				{
					output = null;
				}
				constructed = true;
			}
			finally
			{
				if (!constructed)
				{
					Module1.delete(ptr, 400ul);
				}
			}
			// The new specification is marked not linked.
			RiskSpecification result = new RiskSpecification(output)
			{
				IsLinked = false
			};
			GC.KeepAlive(this);
			return result;
		}

		public unsafe double GetCost(double ConfidenceAsFactor, ResultTypeEnum ResultType)
		{
			// Confidence arrives as a factor and is scaled to percent, so 0.8 becomes 80.0.
			double result = Module1.GetCost(m_Stats, ConfidenceAsFactor * 100.0, (TRiskRow.TReturnType)ResultType);
			GC.KeepAlive(this);
			return result;
		}

		public unsafe double GetCost(double ConfidenceAsFactor)
		{
			double result = Module1.GetCost(m_Stats, ConfidenceAsFactor * 100.0, (TRiskRow.TReturnType)ResultTypeEnum.Value);
			GC.KeepAlive(this);
			return result;
		}

		public unsafe double GetConfidence(double Cost)
		{
			// Requests the result in Factor form, matching the factor-form confidence that GetCost
			// takes.
			double result = Module1.GetConfidence(m_Stats, Cost, (TRiskRow.TReturnType)ResultTypeEnum.Factor, 1e-06);
			GC.KeepAlive(this);
			return result;
		}

		/// <summary>
		/// Typed counterpart of StdDeviation, which always uses Value.
		/// </summary>
		public unsafe double get_StdDeviation(ResultTypeEnum ResultType)
		{
			double result = Module1.GetStdDeviation(m_Stats, (TRiskRow.TReturnType)ResultType, m_Index);
			GC.KeepAlive(this);
			return result;
		}

		public unsafe double StdDeviation
		{
			get
			{
				double result = Module1.GetStdDeviation(m_Stats, (TRiskRow.TReturnType)ResultTypeEnum.Value, m_Index);
				GC.KeepAlive(this);
				return result;
			}
		}

		/// <summary>
		/// Typed counterpart of Mean, which always uses Value.
		/// </summary>
		public unsafe double get_Mean(ResultTypeEnum ResultType)
		{
			double result = Module1.GetMean(m_Stats, (TRiskRow.TReturnType)ResultType, m_Index);
			GC.KeepAlive(this);
			return result;
		}

		public unsafe double Mean
		{
			get
			{
				double result = Module1.GetMean(m_Stats, (TRiskRow.TReturnType)ResultTypeEnum.Value, m_Index);
				GC.KeepAlive(this);
				return result;
			}
		}

		public unsafe double PointEstimate
		{
			get
			{
				double result = Module1.GetPointEstimate(m_Stats, m_Index);
				GC.KeepAlive(this);
				return result;
			}
		}

		public unsafe bool IsPointDistribution
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				bool result = Module1.IsPointDistribution(m_Stats);
				GC.KeepAlive(this);
				return result;
			}
		}

		public int PhaseIndex => m_Index;

		/// <summary>
		/// The adjusted standard deviation is read without m_Index, as with GetRankOrder.
		/// </summary>
		public unsafe double get_AdjustedStdDeviation(ResultTypeEnum ResultType)
		{
			double result = Module1.GetAdjustedStdDeviation(m_Stats, (TRiskRow.TReturnType)ResultType);
			GC.KeepAlive(this);
			return result;
		}

		public unsafe double AdjustedStdDeviation
		{
			get
			{
				double result = Module1.GetAdjustedStdDeviation(m_Stats, (TRiskRow.TReturnType)ResultTypeEnum.Value);
				GC.KeepAlive(this);
				return result;
			}
		}

		protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			if (disposing)
			{
				ReleaseNative();
			}
		}

		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}
	}
}
