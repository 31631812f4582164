/*
 * Holds a fixed code and name plus a mutable list of string values, which starts empty and is
 * never replaced.
 */
using System.Collections.Generic;

namespace IPSxDesigner
{
    public class WizardControlSummaryItem
    {
        public string Code { get; }
        public string Name { get; }
        public List<string> Values { get; }

        public WizardControlSummaryItem(string code, string name)
        {
            Values = new List<string>();
            Code = code;
            Name = name;
        }
    }
}
