/*
 * Exposes a native case to managed code. Title and Description build new managed strings from the
 * native text on each read. The nullable setters write a value when one is given; a null (or, for
 * GroupActivation, a zero) turns the matching property off through a separate enable call instead.
 * m_IsPersonal records whether the wrapper is personal, and IsLinked is its inverse. Each native
 * call is followed by GC.KeepAlive so the wrapper stays reachable while m_Case is in use.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
namespace WeldeMex.Aceit.AceEngine
{
	public partial class CaseInputs : TimeConversionNotifier, ICollection, IDisposable
	{
		private unsafe TCase* m_Case;

		private bool m_IsPersonal;

		public unsafe string Title
		{
			get
			{
				string result = new string(Module1.GetTitle(m_Case));
				GC.KeepAlive(this);
				return result;
			}
		}

		public unsafe string Description
		{
			get
			{
				string result = new string(Module1.GetDescription(m_Case));
				GC.KeepAlive(this);
				return result;
			}
		}

		public unsafe bool? IsRiskEnabled
		{
			set
			{
				if (value.HasValue)
				{
					Module1.SetIsRiskEnabled(m_Case, value.Value);
				}
				else
				{
					Module1.SetEnablePropertyRisk(m_Case, false);
				}
				GC.KeepAlive(this);
			}
		}

		public unsafe int? RiskIterations
		{
			set
			{
				if (value.HasValue)
				{
					Module1.SetRiskIterations(m_Case, value.Value);
				}
				else
				{
					Module1.SetEnablePropertyRiskIterations(m_Case, false);
				}
				GC.KeepAlive(this);
			}
		}

		public unsafe CaseConfiguration.GroupingActivation GroupActivation
		{
			set
			{
				// Zero is never written as a setting: it disables group activation, so it acts as
				// "unset".
				if (value != 0)
				{
					Module1.SetGroupActivationSetting(m_Case, (TConfiguration.TGroupingActivation)value);
				}
				else
				{
					Module1.SetEnableGroupActivation(m_Case, false);
				}
				GC.KeepAlive(this);
			}
		}

		public bool IsLinked => !m_IsPersonal;

		public unsafe bool HasTotalOverrides
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				// Asks for Override entries at target 0, which is the value of TargetType.Total.
				bool result = Module1.HasEntries(m_Case, (TCase.TEntry.TType)Entry.Type.Override, 0);
				GC.KeepAlive(this);
				return result;
			}
		}

		public virtual bool IsSynchronized
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				return false;
			}
		}

		/// <summary>
		/// IsSynchronized is false, so callers that need locking lock on the wrapper itself.
		/// </summary>
		public virtual object SyncRoot => this;

		[return: MarshalAs(UnmanagedType.U1)]
		public unsafe bool HasTargetEntries(Entry.Type TypeOfValue, int Target)
		{
			// The cast passes Entry.Type's numeric value through unchanged, so Input=0, Actual=1,
			// Override=2 must line up with the native entry types.
			bool result = Module1.HasEntries(m_Case, (TCase.TEntry.TType)TypeOfValue, Target);
			GC.KeepAlive(this);
			return result;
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
