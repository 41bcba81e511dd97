/*
 * Supplies plug-in metadata to a COM host through IPlugInMetaData. Description, author and version
 * come from the version resource of the assembly file holding this class, the icon path points
 * beside that file, and the help URL and keywords are fixed.
 */
using System;
using System.Runtime.InteropServices;
using System.Reflection;
using PlugInMetaData;
using System.Diagnostics;

namespace TruePlannerPlugIn
{
	[Guid("11F0C60E-CCEA-4DE4-8BDD-7E0C46BCEDF5")]
	[ProgId("TruePlannerPlugIn16SR4.ApplicationInfo")]
	[ComVisible(true)]
	[ClassInterface(ClassInterfaceType.None)]
	[ComDefaultInterface(typeof(IPlugInMetaData))]
	public class LANVEMEXPlugInInfo : IPlugInMetaData
	{
		private Assembly _assembly;

		public LANVEMEXPlugInInfo()
		{
			if (_assembly == null)
			{
				_assembly = Assembly.GetExecutingAssembly();
			}
		}

		public string getDescription()
		{
			if (_assembly == null)
			{
				return "";
			}

			// Reads the file's Win32 version resource; getAuthor and getVersion read other fields
			// of it the same way.
			FileVersionInfo _loc = FileVersionInfo.GetVersionInfo(_assembly.Location);
			
			return _loc.FileDescription;
		}

		public string getAuthor()
		{
			if (_assembly == null)
			{
				return "";
			}

			FileVersionInfo _loc = FileVersionInfo.GetVersionInfo(_assembly.Location);

			return _loc.CompanyName;
		}

		public string getVersion()
		{
			if (_assembly == null)
			{
				return "";
			}

			FileVersionInfo _loc = FileVersionInfo.GetVersionInfo(_assembly.Location);

			return _loc.FileVersion;
		}

		public string getHelpURL()
		{
            string sTheURL = "www.vendor.example";

            return sTheURL;
		}

		public string getKeywords()
		{
			return "";
		}

		public string getIconLocation()
		{
			if (_assembly == null)
			{
				return "";
			}

			string _loc = _assembly.Location;
			// For "C:\Plugins\tp.dll" the last backslash cuts the folder to "C:\Plugins", giving
			// "C:\Plugins\trueplanner.ico".
			int _occurance = _loc.LastIndexOf('\\');
			string _path = _loc.Substring(0, _occurance);
			return _path + "\\trueplanner.ico";
		}
	}
}
