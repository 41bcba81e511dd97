/*
 * Four classes implement INotifyPropertyChanged the same way, each with a virtual event, a
 * protected raiser and a protected pointer that starts as null. Two of them add static conversions
 * between DateTime and Unix-epoch time.
 */
using System;
using System.Data.Common;
using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace WeldeMex.Aceit.AceEngine
{
	public class TimeStampConverter : INotifyPropertyChanged
	{
		unsafe protected CellStyleRef* m_InternalRef = null;

		/// <summary>
		/// Converts Time to UTC before subtracting the epoch, so local and UTC inputs for the same
		/// instant agree. For example, 1970-01-01 00:00:01 UTC writes 1000. The cast drops any
		/// fractional milliseconds, and the caller's pointer is returned.
		/// </summary>
		unsafe public static std.chrono.ChronoValue* TimeToMilliseconds(std.chrono.ChronoValue* milliseconds, DateTime Time)
		{
			DateTime UTime = new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc);
			TimeSpan span = Time.ToUniversalTime().Subtract(UTime);
			*(Int64*)milliseconds = (Int64)span.TotalMilliseconds;
			return milliseconds;
		}
#pragma warning disable 0067 //Events are part of our contract, whether they're used or not.
		public virtual event PropertyChangedEventHandler PropertyChanged;
#pragma warning restore
		protected virtual void raise_PropertyChanged(Object sender, PropertyChangedEventArgs e)
		{
			// Copying the delegate to a local stops an unsubscribe on another thread, between the
			// check and the call, from causing a null invocation.
			PropertyChangedEventHandler handler = this.PropertyChanged;
			if (handler != null) handler(sender, e);
		}
	}
	public class PropertyNotifier : INotifyPropertyChanged
	{
		unsafe protected RawRecordAw* m_InternalRef = null;

#pragma warning disable 0067 //Events are part of our contract, whether they're used or not.
		public virtual event PropertyChangedEventHandler PropertyChanged;
#pragma warning restore
		protected virtual void raise_PropertyChanged(Object sender, PropertyChangedEventArgs e)
		{
			PropertyChangedEventHandler handler = this.PropertyChanged;
			if (handler != null) handler(sender, e);
		}

	}
	public class SecondsTimeConverter : INotifyPropertyChanged
	{
		unsafe protected RawRecordAk* InternalReference = null;

		/// <summary>
		/// Adds Seconds to the UTC epoch and then shifts to local time. For example, 86400 gives
		/// midnight on 2 January 1970 UTC, shown in the local zone.
		/// </summary>
		public static DateTime SecondsToTime(int Seconds)
		{
			DateTime UTime = new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc);
			return UTime.AddSeconds(Seconds).ToLocalTime();
		}

#pragma warning disable 0067 //Events are part of our contract, whether they're used or not.
		public virtual event PropertyChangedEventHandler PropertyChanged;
#pragma warning restore
		protected virtual void raise_PropertyChanged(Object sender, PropertyChangedEventArgs e)
		{
			PropertyChangedEventHandler handler = this.PropertyChanged;
			if (handler != null) handler(sender, e);
		}

	}
    public class ObservableRecord : INotifyPropertyChanged
    {
        unsafe protected RawRecordAc* m_InternalRef = null;

#pragma warning disable 0067 //Events are part of our contract, whether they're used or not.
        public virtual event PropertyChangedEventHandler PropertyChanged;
#pragma warning restore
        protected virtual void raise_PropertyChanged(Object sender, PropertyChangedEventArgs e)
        {
            PropertyChangedEventHandler handler = this.PropertyChanged;
            if (handler != null) handler(sender, e);
        }
    }
}
