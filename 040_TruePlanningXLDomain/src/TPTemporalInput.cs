/*
 * Temporal input holding a type, a spread, a scale, a first-period date string and a list of
 * period values, from which it derives a start date and a period count.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace TruePlanningXLDomain
{
	public class TPTemporalInput
	{
		public string Type { get; set; }
		public string Spread { get; set; }
		public string Scale { get; set; }
		public string FirstPeriod { get; set; }
		public List<string> Values { get; set; }

		public DateTime GetStartDate()
		{
			DateTime ret = DateTime.MinValue;
			// Returns DateTime.MinValue when FirstPeriod is null or empty.
			if (!string.IsNullOrEmpty(FirstPeriod))
			{
				// Expects three dash-separated parts in year-month-day order. A leading zero in
				// the month or day is removed, so "07" becomes "7".
				string[] vals = FirstPeriod.Split('-');
				int year;
				int month;
				int day;
				string mon = vals[1];
				string da = vals[2];
				if (mon[0] == '0')
				{
					mon = mon[1].ToString();
				}
				if (da[0] == '0')
				{
					da = da[1].ToString();
				}
				if (!int.TryParse(vals[0], out year))
				{
					throw new Exception(string.Format("FirstPeriod improperly formed: {0}",FirstPeriod));
				}
				if (!int.TryParse(mon, out month))
				{
					throw new Exception(string.Format("FirstPeriod improperly formed: {0}", FirstPeriod));
				}
				if (!int.TryParse(da, out day))
				{
					throw new Exception(string.Format("FirstPeriod improperly formed: {0}", FirstPeriod));
				}

				// An out-of-range month or day makes the DateTime constructor throw
				// ArgumentOutOfRangeException rather than the messages above.
				ret = new DateTime(year, month, day);
			}
			return ret;
		}

		public int GetTimePeriodCount()
		{
			// Values has no default, so it must be assigned before this is called.
			return Values.Count();
		}
	}
}
