/*
 * Gives each instance of a derived class the next value of a static counter shared by all derived
 * types, so the first object gets ID 1.
 */
using DContextEngine.Finders;

namespace DContextEngine
{
    [System.ComponentModel.Browsable(false), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never), System.Runtime.InteropServices.ComVisible(false)]
    public class IDClass
    {
        // The ID of this object instance.
        protected int ID;

        protected IDClass()
        {
            GlobalID++;
            ID = GlobalID;
        }
        protected static int GlobalID = 0;
    }
}
