using System;

namespace GalvaNo
{
    /// <summary>
    /// The state of the client's current project, passed in by SetProjectState as
    /// Name=Value fields joined by Globals.PlaceSeparator, for example
    /// "IsOpened=1@@2@@IsSaved=0@@2@@ProjectPath=C:\Projects\A.tpprj". Flags take 1/0 or true/false;
    /// a field that is not given keeps its default.
    /// </summary>
    public class ProjectState
    {
        public bool IsOpened { get; set; }
        public bool IsSaved { get; set; }
        public bool IsFromDB { get; set; }
        public bool IsFromFileMenu { get; set; }
        public string ProjectPath { get; set; }
        public string CurrentConnectionName { get; set; }

        public void SetDefaultValues()
        {
            IsOpened = false;
            IsSaved = false;
            IsFromDB = false;
            IsFromFileMenu = false;
            ProjectPath = "";
            CurrentConnectionName = "";
        }

        public void ParseStateString(string projectStateString)
        {
            SetDefaultValues();
            if (string.IsNullOrEmpty(projectStateString))
                return;

            foreach (var field in projectStateString.Split(new[] { Globals.PlaceSeparator }, StringSplitOptions.RemoveEmptyEntries))
            {
                var index = field.IndexOf('=');
                if (index < 0)
                    continue;
                var value = field.Substring(index + 1);
                var flag = value == "1" || value.Equals("true", StringComparison.OrdinalIgnoreCase);
                switch (field.Substring(0, index))
                {
                    case "IsOpened": IsOpened = flag; break;
                    case "IsSaved": IsSaved = flag; break;
                    case "IsFromDB": IsFromDB = flag; break;
                    case "IsFromFileMenu": IsFromFileMenu = flag; break;
                    case "ProjectPath": ProjectPath = value; break;
                    case "CurrentConnectionName": CurrentConnectionName = value; break;
                }
            }
        }
    }
}
