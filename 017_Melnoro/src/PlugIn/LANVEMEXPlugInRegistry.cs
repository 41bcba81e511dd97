using Microsoft.Win32;

namespace Melnoro.PlugIn {
	/// <summary>
	/// A plug-in's values in the user's registry (HKCU\Software\Melnoro\PlugIns\&lt;tool&gt;), by name;
	/// a value never written reads as null.
	/// </summary>
	public class LANVEMEXPlugInRegistry {
		private readonly string _keyName;

		public LANVEMEXPlugInRegistry(string toolName) {
			_keyName = @"Software\Melnoro\PlugIns\" + toolName;
		}

		public object this[string name] {
			get {
				using (RegistryKey key = Registry.CurrentUser.OpenSubKey(_keyName))
					return key == null ? null : key.GetValue(name);
			}
			set {
				using (RegistryKey key = Registry.CurrentUser.CreateSubKey(_keyName))
					key.SetValue(name, value);
			}
		}
	}

	/// <summary>A tool started by a command the user sets (settings.startCmd).</summary>
	public interface IPHXStartCmd {
	}
}

namespace Melnoro.PlugIn {
	using System;

	public static class PHXMCUtil {
		/// <summary>
		/// A valid ModelCenter variable name for any text: each character other than a letter, digit
		/// or underscore becomes '_', and a name that does not start with a letter gets a leading '_'.
		/// </summary>
		public static string mcName(string name) {
			var chars = name.ToCharArray();
			for (int i = 0; i < chars.Length; i++)
				if (!Char.IsLetterOrDigit(chars[i]) && chars[i] != '_')
					chars[i] = '_';
			string result = new string(chars);
			return result.Length > 0 && Char.IsLetter(result[0]) ? result : "_" + result;
		}
	}
}
