/*
 * ContextFreetext only has an empty Reset. ContextRules keeps named string settings with names
 * upper-cased and trimmed. Apply passes dotted names whose first part equals the position-data
 * table name to ApplyTable. A name of the form table.POSITIONS.FROM or table.POSITIONS.TO then
 * sets the shared row range in TableFinder.
 */
namespace DContextEngine
{
    public class ContextFreetext
    {
        public void Reset()
        {
        }


    }
    public class ContextRules
    {
        private System.Collections.Generic.Dictionary<string, string> StringProperties = new System.Collections.Generic.Dictionary<string, string>();
        private System.Collections.Generic.Dictionary<string, int> IntProperties = new System.Collections.Generic.Dictionary<string, int>();
        /// <summary>
        /// Lookups ignore case and surrounding spaces, and a missing name reads as null. Assigning
        /// null keeps the name with a null value.
        /// </summary>
        public string this[string Name]
        {
            get
            {
                Name = Name.ToUpper().Trim();
                if (StringProperties.ContainsKey(Name))
                    return StringProperties[Name];
                else
                    return null;
            }
            set
            {
                Name = Name.ToUpper().Trim();
                if (StringProperties.ContainsKey(Name) == false)
                    StringProperties.Add(Name, null);
                StringProperties[Name] = value;
            }
        }
        public void Apply()
        {
            foreach (string f1 in StringProperties.Keys)
            {
                // Keys are already upper-case, so only the table name needs upper-casing for the
                // comparison.
                string[] Prop = f1.Split('.');
                if (Prop[0] == Context.LastCreatedInstance.FieldMapping.TableOfPositionData.ToUpper())
                    ApplyTable(Prop, StringProperties[f1]);
            }
        }
        private void ApplyTable(string[] Prop, string Value)
        {
            // At least three dot-separated parts are needed.
            if (Prop.GetUpperBound(0) < 2) return;

            if (Prop[1] == "POSITIONS")
                ApplyTablePositions(Prop[2], Value);
        }
        /// <summary>
        /// Each call sets one bound and takes the other from TableFinder's current range; the pair
        /// is swapped if reversed. Example: range 5..20 and TO set to 3 gives 5..3, stored as 3..5.
        /// Convert.ToInt32 throws on non-numeric text, and negative values fall back to the current
        /// bound.
        /// </summary>
        private void ApplyTablePositions(string Prop, string Value)
        {
            Prop = Prop.Trim();
            int From = -1, To = -1;

            if (Prop == "FROM")
                From = System.Convert.ToInt32(Value);

            if (Prop == "TO")
                To = System.Convert.ToInt32(Value);

            if (From < 0) From = Finders.TableFinder.TableFrom;
            if (To < 0) To = Finders.TableFinder.TableTo;

            if (From > To)
            {
                int Temp = From;
                From = To;
                To = Temp;
            }
            Finders.TableFinder.TableFrom = From;
            Finders.TableFinder.TableTo = To;
        }


    }
}
