namespace Melnoro.PlugIn {
	/// <summary>
	/// Different types of releases
	/// 
	/// -1 is always invalid, 0-4 are actual release types
	/// </summary>
	public enum ReleaseType {
		TECHNOLOGY_PREVIEW = 0,
		ALPHA,
		BETA,
		RELEASE_CANDIDATE,
		FINAL
	}
}
