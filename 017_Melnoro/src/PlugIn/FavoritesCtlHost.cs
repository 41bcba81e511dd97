namespace Melnoro.PlugIn {
	/// <summary>
	/// Interface for FavoritesCtl host
	/// </summary>
	public interface FavoritesCtlHost {
		string getCurrentSetup();
		void applySetup(string setupString);

		string FavoritesType { get; }
	}
}
