/*
 * Contract for sorting a VarArray range with a settable comparison function.
 */
namespace DContextEngine
{
    interface ISortClass<TYPE>
    {
                ICompFunc<TYPE> CompFunc {set;}
        void Sort(VarArray<TYPE> arr, int low, int high);
        void Exchange(VarArray<TYPE> arr, int i, int j);
    }
}
