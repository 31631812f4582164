/*
 * Describes one constraint field: its name plus the InOnly and MustBeValid flags. All three are
 * fixed in the constructor and exposed read-only through IFieldInfo, and ToString returns the bare
 * name that ConstraintInfo.ToString lists.
 */
namespace BRAROZO.X4D.DCore.Extensions.SearchField2
{
    internal class FieldInfo : IFieldInfo
    {
        private string _name;
        private bool _inOnly;
        private bool _mustBeValid;


        public FieldInfo(string name, bool inOnly, bool mustBeValid)
        {
            _name = name;
            _inOnly = inOnly;
            _mustBeValid = mustBeValid;
        }

        public override string ToString()
        {
            return _name;
        }

        public string Name
        {
            get { return _name; }
        }

        public bool InOnly
        {
            get { return _inOnly; }
        }

        public bool MustBeValid
        {
            get { return _mustBeValid; }
        }
    }
}
