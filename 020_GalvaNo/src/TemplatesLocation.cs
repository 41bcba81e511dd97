using System;
using System.Collections.Generic;

namespace GalvaNo
{
    /// <summary>
    /// The template folders, as the client keeps them in the registry.
    /// </summary>
    public class TemplatesLocation
    {
        /// <summary>Installed, workgroup and downloaded templates.</summary>
        public List<string> FeaturedTemplateLocation
        {
            get { return new List<string> { Globals.GetInstalledTemplatePath(), Globals.GetWorkgroupTemplatePath(), DownloadTemplatePath }; }
        }

        public List<string> PersonalTemplateLocation
        {
            get { return new List<string> { Globals.GetPersonalTemplatePath() }; }
        }

        public string DownloadTemplatePath
        {
            get { return Globals.GetDownloadTemplatePath(); }
        }

        public string TemplateDownloadLocation
        {
            get { return DownloadTemplatePath; }
        }

        public bool IsDownloadedTemplate(string path)
        {
            var downloadPath = DownloadTemplatePath;
            return !string.IsNullOrEmpty(downloadPath) && !string.IsNullOrEmpty(path)
                && path.StartsWith(downloadPath, StringComparison.OrdinalIgnoreCase);
        }
    }
}
