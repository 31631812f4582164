using System;

namespace DContextEngine.Finders
{
    public static partial class CatDB4Context
    {
        /// <summary>
        /// The names of the master-data tables of the attached database (its "tables" list); empty
        /// when no database is attached or it can't list them.
        /// </summary>
        public static string[] TableNames
        {
            get
            {
                if (gCatDB == null || gCatDB.Apply("tables", new object[0]) != 0) return new string[0];
                return (gCatDB.Result ?? "").Split(new[] { ' ', '\t', '\r', '\n' }, StringSplitOptions.RemoveEmptyEntries);
            }
        }
    }
}
