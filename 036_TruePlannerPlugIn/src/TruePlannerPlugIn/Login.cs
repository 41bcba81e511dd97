namespace TruePlannerPlugIn
{
    /// <summary>
    /// The connection a server project is opened through, with the user's name and password; an
    /// empty connection name means the project is a file.
    /// </summary>
    public class Login
    {
        public string ConnectionName { get; set; }
        public string UserName { get; set; }
        public string Password { get; set; }

        public Login()
        {
            Clear();
        }

        public Login(Login other)
        {
            Copy(other);
        }

        public void Clear()
        {
            ConnectionName = UserName = Password = "";
        }

        public void Copy(Login other)
        {
            ConnectionName = other.ConnectionName;
            UserName = other.UserName;
            Password = other.Password;
        }

        public bool IsBlank()
        {
            return string.IsNullOrEmpty(ConnectionName) && string.IsNullOrEmpty(UserName) && string.IsNullOrEmpty(Password);
        }
    }

    /// <summary>A project by name and owner; an empty owner means ProjectName is the path of a project file.</summary>
    public class ProjectRecord
    {
        public string ProjectName { get; set; }
        public string Owner { get; set; }

        public ProjectRecord()
        {
            Clear();
        }

        public ProjectRecord(ProjectRecord other)
        {
            Copy(other);
        }

        public void Clear()
        {
            ProjectName = Owner = "";
        }

        public void Copy(ProjectRecord other)
        {
            ProjectName = other.ProjectName;
            Owner = other.Owner;
        }

        public bool IsBlank()
        {
            return string.IsNullOrEmpty(ProjectName);
        }
    }
}
