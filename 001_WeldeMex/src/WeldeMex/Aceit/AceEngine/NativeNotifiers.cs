/*
 * Several classes expose property-change notification over native data: each holds an unmanaged
 * pointer in m_InternalRef and has a protected raise_PropertyChanged that forwards a sender and
 * event arguments to any subscribers. ConfigFunctions casts its enum to the native
 * TConfigFunctionList.TConfigFunction type and turns the native name or description lookup into a
 * managed string. UnixTimeNotifier also converts Unix-epoch seconds to local time.
 * RiskSpecificationCollection copies its items through its own enumerator, and its Iterator
 * releases native state through delete when disposed.
 */
using System;
using System.ComponentModel;
using System.Runtime.InteropServices;

namespace WeldeMex.Aceit.AceEngine
{
	// NativeNotifierBase
	public class NativeNotifierBase : INotifyPropertyChanged
	{
		public virtual event PropertyChangedEventHandler PropertyChanged;

		/// <summary>
		/// The event is copied to a local before the null test, so a subscriber that unsubscribes
		/// between the test and the call cannot cause a null invocation; value0 becomes the sender
		/// that handlers see.
		/// </summary>
		protected virtual void raise_PropertyChanged(object value0, PropertyChangedEventArgs value1)
		{
			PropertyChangedEventHandler handler = this.PropertyChanged;
			if (handler != null) {
				handler(value0, value1);
			}
		}
		/// <summary>
		/// The class only stores this pointer; nothing here allocates or frees it.
		/// </summary>
		protected unsafe ValidationRange* m_InternalRef;
	}

	// ConfigFunctions
	public class ConfigFunctions
	{
		/// <summary>
		/// Each number is cast straight to TConfigFunctionList.TConfigFunction below, so the values
		/// must keep the same numbering as that type; Unknow = 0 is also the default of an unset
		/// field.
		/// </summary>
		public enum ConfigFunction : int
		{
			Unknow = 0,
			BaseYear = 1,
			Units = 2,
			UnitFactor = 3,
			Curency = 4,
			RiskIter = 5,
			RiskConf = 6,
			RiskAlloc = 7,
			RiskActGroup = 8,
			FYFirst = 9,
			FYLast = 10,
			SystemInf = 11,
			CustomInf = 12,
			CalcTime = 13,
			CalcDate = 14,
			RiskTime = 15,
			RiskDate = 16,
			SessionName = 17,
			SessionPath = 18,
			SessionTime = 19,
			SessionDate = 20,
			Case = 21,
			PVProjectYear = 22,
			PVPeriodOfAnalysis = 23,
			PVDiscountRate = 24,
			PVDiscountMethod = 25,
			RiskAllocStdDev = 26,
			ResultType = 27
		};

		public static unsafe string GetFunctionName(ConfigFunctions.ConfigFunction Function)
		{
			// The native lookup's null-terminated text is copied into a new managed string.
			return new string(Module1.get_ConfigFunctions_GetFunctionName((TConfigFunctionList.TConfigFunction)Function));
		}
		public static unsafe string GetFunctionDescription(ConfigFunctions.ConfigFunction Function)
		{
			return new string(Module1.get_ConfigFunctions_GetFunctionDescription((TConfigFunctionList.TConfigFunction)Function));
		}
	}

	// UnixTimeNotifier
	public class UnixTimeNotifier : INotifyPropertyChanged
	{
		public virtual event PropertyChangedEventHandler PropertyChanged;

		protected virtual void raise_PropertyChanged(object value0, PropertyChangedEventArgs value1)
		{
			PropertyChangedEventHandler handler = this.PropertyChanged;
			if (handler != null) {
				handler(value0, value1);
			}
		}

		/// <summary>
		/// Seconds = 86400 gives 1970-01-02 00:00 UTC, which is then shifted to the machine's time
		/// zone; negative values give times before 1970.
		/// </summary>
		public static DateTime SecondsToTime(int Seconds)
		{
			DateTime epoch = new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc);
			DateTime time = epoch.AddSeconds((double)Seconds);
			return time.ToLocalTime();
		}
		protected unsafe RawRecordBa* m_InternalRef;
	}

	// NativeChangeNotifier
	public class NativeChangeNotifier : INotifyPropertyChanged
	{
		public virtual event PropertyChangedEventHandler PropertyChanged;

		protected virtual void raise_PropertyChanged(object value0, PropertyChangedEventArgs value1)
		{
			PropertyChangedEventHandler handler = this.PropertyChanged;
			if (handler != null) {
				handler(value0, value1);
			}
		}
		protected unsafe NativeItemCollection* m_InternalRef;
	}

	// RiskSpecificationCollection
	public partial class RiskSpecificationCollection : NativeChangeNotifier, System.Collections.ICollection, System.Collections.IEnumerable, System.Collections.Generic.IEnumerable<RiskSpecification>
	{
		/// <summary>
		/// No synchronization is provided, and SyncRoot hands out the collection itself as the lock
		/// object.
		/// </summary>
		public virtual bool IsSynchronized {
			get { return false; }
		}

		public virtual object SyncRoot {
			get { return this; }
		}

		/// <summary>
		/// Items go into consecutive slots starting at index; no space check runs first, so a short
		/// array makes SetValue throw partway, leaving earlier slots written.
		/// </summary>
		public virtual void CopyTo(Array myArr, int index)
		{
			System.Collections.IEnumerator iter = GetEnumerator();
			try {
				while (iter.MoveNext()) {
					RiskSpecification t = (RiskSpecification)(iter.Current);
					myArr.SetValue(t, index);
					index = unchecked(index + 1);
				}
			} finally {
				// Disposal in finally runs even when the cast or SetValue throws.
				IDisposable disposable = iter as IDisposable;
				if (disposable != null) {
					disposable.Dispose();
				}
			}
		}

		public partial class Iterator : System.Collections.Generic.IEnumerator<RiskSpecification>
		{
			/// <summary>
			/// A_0 is true only on explicit disposal, which is the only path that runs delete.
			/// </summary>
			protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool A_0)
			{
				if (A_0) {
					delete();
				}
			}

			public void Dispose()
			{
				Dispose(true);
				// Cleanup has already run, so the finalizer is skipped.
				GC.SuppressFinalize(this);
			}

			private long m_CreateTime;
			private unsafe NativeItemCollection* m_Collection;
			private unsafe std.NativeItemCursor* m_Current;
			private bool IsFirstTime;
		}
	}

	// NativeValueNotifier
	public class NativeValueNotifier : INotifyPropertyChanged
	{
		public virtual event PropertyChangedEventHandler PropertyChanged;

		protected virtual void raise_PropertyChanged(object value0, PropertyChangedEventArgs value1)
		{
			PropertyChangedEventHandler handler = this.PropertyChanged;
			if (handler != null) {
				handler(value0, value1);
			}
		}
		protected unsafe RawRecordAl* m_InternalRef;
	}

	// NativeStateNotifier
	public class NativeStateNotifier : INotifyPropertyChanged
	{
		public virtual event PropertyChangedEventHandler PropertyChanged;

		protected virtual void raise_PropertyChanged(object value0, PropertyChangedEventArgs value1)
		{
			PropertyChangedEventHandler handler = this.PropertyChanged;
			if (handler != null) {
				handler(value0, value1);
			}
		}
		protected unsafe RawRecordAr* m_InternalRef;
	}
}
