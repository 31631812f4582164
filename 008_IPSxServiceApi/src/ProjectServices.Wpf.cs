// The missing part of IPSxServiceApi that the Project Manager's panels (043) call: the project services of a repository folder,
// with its users, groups and permissions (users.xml, groups.xml, permissions.xml).
namespace IPSxServiceApi
{
    public partial class ProjectManagerService
    {
        public ProjectManagerService(string repositoryPath) : this(ProjectManager.Load(repositoryPath, new AccessControl(), true)) { }
    }
}
