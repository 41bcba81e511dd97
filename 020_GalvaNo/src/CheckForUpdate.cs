/*
 * Checks a cloud-hosted list of product updates and releases against the running build, and turns
 * the result into a plain-text or HTML message. GetVersionUpdateMessages drives the flow: it
 * downloads the list through the cloud drive into a temp file. GetUpdateAndReleaseInfos then
 * parses each semicolon-separated line into an UpdateAndReleaseInfo and deletes the file, and a
 * ProductInfo is built for the running process from the product name, build number and bitness.
 * GetLatestUpdatesAndReleasesForTarget keeps the newest matching patch and the newest matching
 * full release, and GenerateUpdateMessages formats them. Failure paths, including caught
 * exceptions, end in a message string rather than a thrown error.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.IO;
using System.Text;

namespace GalvaNo
{
	/// <summary>
	/// Identifies a product build by name, version and bitness, and decides whether another build
	/// is an update or a full release relative to it.
	/// </summary>
	public class ProductInfo
	{
		public string Name{get;set;}
		public Version ProductVersion{get;set;}
		public string Bit{get;set;}
		public ProductInfo()
		{
			Name="";
			ProductVersion=new Version();
			Bit="";
		}
		/// <summary>
		/// Accepts either version;bit or name;version;bit, and any other field count leaves every
		/// property unchanged. The bit text is trimmed, but the version text is passed untouched to
		/// the version's own parser.
		/// </summary>
		public void FromString(string productInfoStr)
		{
			List<string> tokens=productInfoStr.Split(new[]{';'}).ToList();
			if(tokens.Count==2)
			{
				ProductVersion.FromString(tokens[0]);
				Bit=tokens[1].Trim();
			}
			else if(tokens.Count==3)
			{
				Name=tokens[0].Trim();
				ProductVersion.FromString(tokens[1]);
				Bit=tokens[2].Trim();
			}
		}
		public bool IsUpdateToTarget(ProductInfo targetProductInfo)
		{
			if(targetProductInfo==null)
				return false;
			if(this.Bit!=targetProductInfo.Bit)
				return false;
			if(this.ProductVersion.Major!=targetProductInfo.ProductVersion.Major ||
				this.ProductVersion.Minor!=targetProductInfo.ProductVersion.Minor)
				return false;
			if(this.ProductVersion.Build>targetProductInfo.ProductVersion.Build)
				return true;
			if(this.ProductVersion.Build==targetProductInfo.ProductVersion.Build)
			{
				if(this.ProductVersion.Revision>targetProductInfo.ProductVersion.Revision)
					return true;
				return false;
			}
			return false;
		}
		/// <summary>
		/// True when both sides have the same bit and this major is higher, or the major is equal
		/// and this minor is higher; build and revision are ignored. For a target of 5.9.x,
		/// candidates 6.0 and 5.10 qualify, but 5.9 with any build does not.
		/// </summary>
		public bool IsFullReleaseToTarget(ProductInfo targetProductInfo)
		{
			if(targetProductInfo==null)
				return false;
			if(this.Bit!=targetProductInfo.Bit)
				return false;
			if(this.ProductVersion.Major>targetProductInfo.ProductVersion.Major)
				return true;
			if(this.ProductVersion.Major==targetProductInfo.ProductVersion.Major)
			{
				if(this.ProductVersion.Minor>targetProductInfo.ProductVersion.Minor)
					return true;
			}
			return false;
		}
	}
	/// <summary>
	/// One line of the downloaded update list: the product it describes, whether it is a full build
	/// or a patch, its release date and its link.
	/// </summary>
	public class UpdateAndReleaseInfo
	{
		public ProductInfo Product{get;set;}
		public bool IsFullBuild{get;set;}
		public DateTime ReleaseDate{get;set;}
		public string DownloadLink{get;set;}
		public UpdateAndReleaseInfo()
		{
			Product=new ProductInfo();
			IsFullBuild=false;
			ReleaseDate=DateTime.MinValue;
			DownloadLink="";
		}
		/// <summary>
		/// Returns the validation messages joined by new lines, or an empty string when every field
		/// checks out. Fields are read in the order version, bit, build kind, release date,
		/// download link, product name. Properties are assigned even when validation fails, so
		/// callers must check the returned text before using the object.
		/// </summary>
		public string FromString(string updateAndReleaseInfoStr)
		{
			string errorStr="";
			List<string> tokens=updateAndReleaseInfoStr.Split(new[]{';'}).ToList();
			if(tokens.Count<Globals.CHECKFORUPDATE_TOKENSIZE)
				return "missing information";
			string versionStr=tokens[0], bitStr=tokens[1], buildStr=tokens[2], releaseDateStr=tokens[3], downloadLink=tokens[4], productName = tokens[5];
			System.Version version;
			if(!System.Version.TryParse(versionStr.Replace(",", "."), out version))
			{
				errorStr+=Globals.GetDisplayName(26656u, "Invalid version number.");
			}
			if(bitStr != "32" && bitStr != "64")
			{
				errorStr+=System.Environment.NewLine+Globals.GetDisplayName(26657u, "Invalid bit.");
			}
			if(buildStr != "Full Build" && buildStr != "Update")
			{
				errorStr+=System.Environment.NewLine+Globals.GetDisplayName(26658u, "Invalid release info.");
			}
			DateTime releaseDate;
			if(!DateTime.TryParse(releaseDateStr, out releaseDate))
			{
				errorStr+=System.Environment.NewLine+Globals.GetDisplayName(26659u, "Invalid release date.");
			}
			// Rebuilt in the three-field name;version;bit form so that ProductInfo.FromString
			// takes its name branch.
			string productStr = productName + ";" + versionStr + ";" + bitStr;

			Product.FromString(productStr);
			if(buildStr == "Full Build")
				IsFullBuild=true;
			else
				IsFullBuild=false;
			// If the date did not parse, TryParse left releaseDate at DateTime.MinValue.
			ReleaseDate=releaseDate;
			DownloadLink=downloadLink;
			return errorStr;
		}
	}
	/// <summary>
	/// Holds the newest applicable patch and the newest full release found for one target; either
	/// may stay null.
	/// </summary>
	public class LastestUpdatesAndReleasesForTarget
	{
		public UpdateAndReleaseInfo Update{get;set;}
		public UpdateAndReleaseInfo Release{get;set;}
		/// <summary>
		/// True only when neither a patch nor a release was found, which makes the message builders
		/// fall back to the headline text.
		/// </summary>
		public bool IsEmpty()
		{
			if(Update==null && Release == null)
				return true;
			return false;
		}
	}
	/// <summary>
	/// Holds the two page links placed in messages and the cloud drive that the update list is
	/// fetched from.
	/// </summary>
	public class CheckForUpdatesEngine
	{
		private string m_priceDownloadPage;
		private string m_priceContactPage;
		private TPDotNetDll.Cloud.BaseCloudDrive _baseCloudDrive;
		public CheckForUpdatesEngine(TPDotNetDll.Cloud.BaseCloudDrive cloudDrive)
		{
			m_priceDownloadPage="http://support.vendor.example/support/home";
			m_priceContactPage="https://www.vendor.example/contact/";
			this._baseCloudDrive = cloudDrive;

		}
		/// <summary>
		/// Returns null when either input is null or the target's version reports an empty build,
		/// and callers treat that like no updates. An entry counts as a release only if it is a
		/// newer major.minor flagged Full Build. It counts as an update only if it is a newer build
		/// or revision of the same major.minor not flagged Full Build, and other combinations are
		/// skipped. A later match replaces the kept one only when Version.Compare reports it
		/// greater, so on ties the earlier entry stays.
		/// </summary>
		private LastestUpdatesAndReleasesForTarget GetLatestUpdatesAndReleasesForTarget(List<UpdateAndReleaseInfo> updateAndReleaseInfos, ProductInfo targetProductInfo)
		{			
			if(updateAndReleaseInfos == null || targetProductInfo == null)
				return null;
			if(targetProductInfo.ProductVersion.IsEmptyBuild())
				return null;

			LastestUpdatesAndReleasesForTarget lastestUpdatesAndReleasesForTarget = new LastestUpdatesAndReleasesForTarget();
			foreach(UpdateAndReleaseInfo updateAndReleaseInfo in updateAndReleaseInfos)
			{
				if(updateAndReleaseInfo.Product.IsFullReleaseToTarget(targetProductInfo))
				{
					if(updateAndReleaseInfo.IsFullBuild)
					{
						if(lastestUpdatesAndReleasesForTarget.Release == null)
							lastestUpdatesAndReleasesForTarget.Release = updateAndReleaseInfo;
						else
						{
							if(Version.Compare(updateAndReleaseInfo.Product.ProductVersion, lastestUpdatesAndReleasesForTarget.Release.Product.ProductVersion) > 0)
								lastestUpdatesAndReleasesForTarget.Release = updateAndReleaseInfo;
						}
					}
				}
				else if(updateAndReleaseInfo.Product.IsUpdateToTarget(targetProductInfo))
				{
					if(!updateAndReleaseInfo.IsFullBuild)
					{
						if(lastestUpdatesAndReleasesForTarget.Update == null)
							lastestUpdatesAndReleasesForTarget.Update = updateAndReleaseInfo;
						else
						{
							if(Version.Compare(updateAndReleaseInfo.Product.ProductVersion, lastestUpdatesAndReleasesForTarget.Update.Product.ProductVersion) > 0)
								lastestUpdatesAndReleasesForTarget.Update = updateAndReleaseInfo;
						}
					}
				}
			}
			return lastestUpdatesAndReleasesForTarget;
		}
		/// <summary>
		/// A null entry gives an empty string, which lets callers append both slots without
		/// checking. The HTML form is a heading plus a one-row table, and the text form is three
		/// lines. Full builds point to the contact page and updates to the download page;
		/// targetProductInfo is not read.
		/// </summary>
		private string GenerateUpdateMessage(UpdateAndReleaseInfo updateAndReleaseInfo, ProductInfo targetProductInfo, bool isHtml)
		{
			if(updateAndReleaseInfo == null)
				return "";
			string resultStr="";
			if(isHtml)
			{
				if(updateAndReleaseInfo.IsFullBuild)
					resultStr+="<h4>" + Globals.GetDisplayName(26641u, "New Release: ") + "</h4>" + System.Environment.NewLine;
				else
					resultStr+="<h4>" + Globals.GetDisplayName(26642u, "New Update: ") + "</h4>" + System.Environment.NewLine;
				resultStr+= "<table>"+System.Environment.NewLine;
				resultStr+= "<tr>" + System.Environment.NewLine;
				resultStr+= "<th>"+Globals.GetDisplayName(26648u, "Product")+"</th>" + System.Environment.NewLine;
				resultStr+= "<th>"+Globals.GetDisplayName(26649u, "Release Date")+"</th>" + System.Environment.NewLine;
				resultStr+= "<th>"+Globals.GetDisplayName(26650u, "Build Number")+"</th>" + System.Environment.NewLine;
				resultStr+= "<th>"+Globals.GetDisplayName(26651u, "Download Page")+"</th>" + System.Environment.NewLine;
				resultStr+= "</tr>" + System.Environment.NewLine;
				resultStr+= "<tr>" + System.Environment.NewLine;
				resultStr+= "<td>"+updateAndReleaseInfo.Product.Name + " ( " + updateAndReleaseInfo.Product.Bit + " " + Globals.GetDisplayName(26644u, "bit") + " )"+"</td>" + System.Environment.NewLine;
				resultStr+= "<td>"+updateAndReleaseInfo.ReleaseDate.ToShortDateString()+"</td>" + System.Environment.NewLine;
				resultStr+= "<td>"+updateAndReleaseInfo.Product.ProductVersion.VersionString+"</td>" + System.Environment.NewLine;
				if(updateAndReleaseInfo.IsFullBuild)
					resultStr+= "<td>"+ "<a href = \"" + m_priceContactPage + "\">" + Globals.GetDisplayName(26645u, "Please Contact Fabrikam to get the new release.") + "</a></td>" + System.Environment.NewLine;
				else
					resultStr+= "<td>"+ "<a href = \"" + m_priceDownloadPage + "\">" + Globals.GetDisplayName(26652u, "Fabrikam Download Page")+ "</a></td>" + System.Environment.NewLine;
				resultStr+= "</tr>" + System.Environment.NewLine;
				resultStr+= "</table>" + System.Environment.NewLine;
				
			}
			else
			{
				if(updateAndReleaseInfo.IsFullBuild)
					resultStr+=Globals.GetDisplayName(26641u, "New Release: ");
				else
					resultStr+=Globals.GetDisplayName(26642u, "New Update: ");
				resultStr+= updateAndReleaseInfo.Product.Name + " (" + updateAndReleaseInfo.Product.ProductVersion.VersionString + ") ( "+ updateAndReleaseInfo.Product.Bit + " " + Globals.GetDisplayName(26644u, "bit") + " )";
				resultStr+=System.Environment.NewLine + Globals.GetDisplayName(26643u, "Release Date: ")+updateAndReleaseInfo.ReleaseDate.ToShortDateString();
				resultStr+=System.Environment.NewLine;
				if(updateAndReleaseInfo.IsFullBuild)
					resultStr+=Globals.GetDisplayName(26645u, "Please Contact Fabrikam to get the new release.");
				else
					resultStr+= Globals.GetDisplayName(26646u, "Download Page :") + m_priceDownloadPage;
			}
			return resultStr;
		}
		/// <summary>
		/// The headline defaults to the up-to-date text unless an exception message is given, and
		/// it survives only when nothing was found. HTML output lists the update before the release
		/// and is wrapped by GenreateFullHTML. In text mode, the two messages are separated by a
		/// blank line only when both are non-empty.
		/// </summary>
		private string GenerateUpdateMessages(List<UpdateAndReleaseInfo> updateAndReleaseInfos, ProductInfo targetProductInfo, bool isHtml, string exceptionMessage="")
		{
			string resultStr;
			if(exceptionMessage == "")
				resultStr = Globals.GetDisplayName(26640u, "Your application is up to date.");
			else
				resultStr = exceptionMessage;
			LastestUpdatesAndReleasesForTarget lastestUpdatesAndReleasesForTarget = GetLatestUpdatesAndReleasesForTarget(updateAndReleaseInfos, targetProductInfo);
			if(isHtml)
			{
				// A null lookup (missing inputs) and an empty one both show the headline, which
				// may be an error text.
				if(lastestUpdatesAndReleasesForTarget == null || lastestUpdatesAndReleasesForTarget.IsEmpty())
					resultStr="<h3>"+resultStr+"</h3>";
				else
				{
					resultStr="<h3>"+Globals.GetDisplayName(26653u, "The following updates or new release are available.")+"</h3>";
					resultStr+=System.Environment.NewLine;
					resultStr+=GenerateUpdateMessage(lastestUpdatesAndReleasesForTarget.Update, targetProductInfo, true);
					if(resultStr.Length!=0)
					{
						resultStr+="<br>";
						resultStr+=System.Environment.NewLine;
					}
					resultStr+=GenerateUpdateMessage(lastestUpdatesAndReleasesForTarget.Release, targetProductInfo, true);
				}
				resultStr=GenreateFullHTML(resultStr);
			}
			else
			{
				if(lastestUpdatesAndReleasesForTarget == null)
					return resultStr;
				// Clearing only when something was found keeps the headline when both slots are
				// null, since the appended messages are then empty.
				if(!lastestUpdatesAndReleasesForTarget.IsEmpty())
					resultStr = "";
				resultStr+=GenerateUpdateMessage(lastestUpdatesAndReleasesForTarget.Update, targetProductInfo, false);
				string releaseMessage=GenerateUpdateMessage(lastestUpdatesAndReleasesForTarget.Release, targetProductInfo, false);
				if(releaseMessage.Length!=0 && resultStr.Length!=0)
				{
					resultStr+=System.Environment.NewLine;
					resultStr+=System.Environment.NewLine;
				}
				resultStr+=releaseMessage;
			}
			return resultStr;
		}
		/// <summary>
		/// Wraps the content in a full HTML page with inline table, body and scrollbar styles, with
		/// a line break above and below it.
		/// </summary>
		private string GenreateFullHTML(string htmlContent)
		{
			string fullHtml = "<!DOCTYPEhtml><html><head><style>table{font-family:arial,sans-serif;font-size:12px;border-collapse:collapse;width:100%;}th{border:1pxsolid#dddddd;text-align:left;padding:8px;}td{border:1pxsolid#dddddd;text-align:left;padding:8px;}";
			fullHtml+="body{background-color:#BBCEE6;}html,body{overflow:auto;scrollbar-base-color:#A8B9CF;scrollbar-face-color:#C0D3EB;scrollbar-arrow-color:#C0D3EB;}</style></head>";
			fullHtml+="<body>";
			fullHtml+="<br>";
			fullHtml+=htmlContent;
			fullHtml+="<br>";
			fullHtml+="</body></html>";
			return fullHtml;
		}
		/// <summary>
		/// Reads the downloaded file line by line as UTF-8. A short line or one failing validation
		/// adds one message to errorList, and a valid line is kept only when its version is not an
		/// empty build. The file is deleted after the lines are read, so each check downloads it
		/// again.
		/// </summary>
		private List<UpdateAndReleaseInfo> GetUpdateAndReleaseInfos(string updateAndReleaseInfoFilePath, List<string> errorList)
		{
			List<UpdateAndReleaseInfo> resultUpdateAndReleaseInfos = new List<UpdateAndReleaseInfo>();
			foreach (string line in File.ReadLines(updateAndReleaseInfoFilePath, Encoding.UTF8))
			{
				List<string> tokens=line.Split(new char[]{';'}).ToList();
				// Checked here as well as in FromString, so that a short line gets this localized
				// message rather than FromString's fixed text.
				if(tokens.Count < Globals.CHECKFORUPDATE_TOKENSIZE)
				{
					errorList.Add(Globals.GetDisplayName(26654u, "Missing update information."));
					continue;
				}
				UpdateAndReleaseInfo updateAndReleaseInfo = new UpdateAndReleaseInfo();
				string errorStr=updateAndReleaseInfo.FromString(line);
				if(errorStr!="")
					errorList.Add(errorStr);
				else
				{
					if(!updateAndReleaseInfo.Product.ProductVersion.IsEmptyBuild())				
						resultUpdateAndReleaseInfos.Add(updateAndReleaseInfo);
				}
				
			}
			File.Delete(updateAndReleaseInfoFilePath);
			return resultUpdateAndReleaseInfos;
		}
		/// <summary>
		/// Public entry point. With no product name, template search disabled or no connection, it
		/// returns the up-to-date message without contacting the cloud drive. A failed download
		/// replaces the headline with an error text, and any exception, including the one raised
		/// for invalid lines, is caught and its message becomes the headline.
		/// </summary>
		public string GetVersionUpdateMessages(string productName, string buildNumber, bool isHtml)
		{
			try
			{
				if (string.IsNullOrEmpty(productName))
				{
					return GenerateUpdateMessages(null, null, isHtml);
				}
				if(!Globals.CanSearchInternetTemplates())
					return GenerateUpdateMessages(null, null, isHtml);
				if(!Globals.DetectInternetConnection())
					return GenerateUpdateMessages(null, null, isHtml);
			   
				string s3Key = "UpdateAndReleaseInfo.txt";
				string tempPath=Globals.GetTempPath();
				string updateFilePath=Path.Combine(tempPath, "UpdateAndReleaseInfo.txt");
				if (!this._baseCloudDrive.GetFile(s3Key, updateFilePath))
				{
					return GenerateUpdateMessages(null, null, isHtml, Globals.GetDisplayName(26655u, "Can not get the update information file on the cloud."));
				}
				List<string> errorList=new List<string>();
				List<UpdateAndReleaseInfo> updateAndReleaseInfos=GetUpdateAndReleaseInfos(updateFilePath, errorList);
				// A single bad line rejects the whole list, because this throw is turned into the
				// headline by the catch below.
				if(errorList.Count > 0)
				{
					throw new Exception(Globals.GetDisplayName(26660u, "Invalid update information:") + System.Environment.NewLine + string.Join(System.Environment.NewLine, errorList));
				}
				ProductInfo productInfo=new ProductInfo();
				string processBit="";
				// Bitness comes from this assembly's processor architecture: only X86 maps to 32,
				// and any other value, MSIL included, maps to 64. It must equal an entry's bit
				// field for that entry to match.
				if (Assembly.GetExecutingAssembly().GetName().ProcessorArchitecture == ProcessorArchitecture.X86)
				{
					processBit="32";
				}
				else
				{
					processBit="64";
				}
				// Uses the same name;version;bit form as the list entries, so both sides are
				// parsed the same way.
				string productInfoStr=productName + ";" + buildNumber + ";" + processBit;
				productInfo.FromString(productInfoStr);
				return GenerateUpdateMessages(updateAndReleaseInfos, productInfo, isHtml);
			}
			catch (Exception ex)
			{
				return GenerateUpdateMessages(null, null, isHtml, ex.Message);
			}
		}
	}
}
