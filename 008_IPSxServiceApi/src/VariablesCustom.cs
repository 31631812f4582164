// The missing part of IPSxServiceApi's Project: its custom variables as the core's variables (the connector export of 065 sends
// the value of each one the program's variables hold).
using System.Collections.Generic;
using System.Linq;

namespace IPSxServiceApi
{
    public partial class Project
    {
        /// <summary>The project's custom variables (CustomVariables), each by its name.</summary>
        public virtual IEnumerable<Variable> GetVariablesCustom()
        {
            return CustomVariables.Keys.Select(name => new Variable { ShortName = name }).ToList();
        }
    }
}
