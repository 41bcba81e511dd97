namespace TruePlanningXLDomain
{
	/// <summary>
	/// Record pairing a row and column with a value, info text and table id.
	/// </summary>
	public class TPTuple
	{
		public int Row { get; set; }
		public int Column { get; set; }
		public object Value { get; set; }
		public string Info { get; set; }
		public string TableId { get; set; }
	}
}
