using System;

namespace DContextEngine
{
    /// <summary>
    /// Despite the name, this is an insertion sort: each element moves left past larger neighbours
    /// until it meets one that is not larger. Equal elements keep their order.
    /// </summary>
    class BubbleSort<TYPE> : ISortClass<TYPE>
    {
        private ICompFunc<TYPE> mCompFunc;
                //Construtor;
        public BubbleSort()
        {
            mCompFunc = null;
        } //BubbleSort(); 

        public ICompFunc<TYPE> CompFunc
        {
            set 
            { 
                mCompFunc = value; 
            }
        }//protected ICompFunc CompFunc
        
        /// <summary>
        /// Sorts arr in place between low and high, both inclusive. Nothing happens if an index is
        /// negative, if fewer than two elements are in range, or if no CompFunc has been set.
        /// </summary>
        public void Sort(VarArray<TYPE> arr, int low, int high)
        {
            try
            {
                        //Test ob das array mindestens 2 Elemente enthält
                        //Wenn nicht dann das Sortieren abbrechen
                if((high < 0) | (low < 0) | ((high - low) < 1))
                    return;
                        //Alle Elemente abarbeiten in ein array  x mal Loopen
                        //index variation [i] auf plus 1 + low überprüfen
                        
                //abfrage schleife sb
                if(mCompFunc != null)
                {
                    for (int iSortIndex = low; iSortIndex <= high; iSortIndex++)
                    {
                                //Alle elemente von Anfang an abhandeln  x mal mal loopen

                                // index varibale [j] manipulieren +1 und -x [j] auf 
                                //-1 + low stellen

                                // array element mit dem element davor mittels der
                                //vergleichsfunkton [Compare || CompareIndex] vergleichen

                                // if true dann formel eingeben com.[i - 1]  > com.[i] ist dann tausch [insert] 
                                for (int i = iSortIndex; i >= low + 1; i = i + -1)
                                {
                                    // The comparison is strict, so equal elements stop the inner
                                    // loop. Example: for 3,1,2 the 1 moves to the front, then 2
                                    // stops behind 3 and swaps once, giving 1,2,3.
                                    if (mCompFunc.Compare(arr[i], arr[i - 1]) < 0)
                                        Exchange(arr, i - 1, i);
                                    else
                                        break;
                                }
                    }
                }
            }
            catch (Exception ErrorInfo)
            {
                string x = ErrorInfo.StackTrace;
                // The exception is rethrown unchanged, so callers see the original stack.
                throw;
            }
        }//public void Sort(array)
        /// <summary>
        /// Swaps the elements at indices i and j. Both indices must be valid for arr.
        /// </summary>
        public void Exchange(VarArray<TYPE> arr, int i, int j)
        {
            try
            {
                //Werte an index var x austauschen
                TYPE varX = arr[i];
                arr[i] = arr[j];
                arr[j] = varX;
            }
            catch (Exception ErrorInfo)
            {
                string y = ErrorInfo.StackTrace;
                throw;
            }
        }//public void Exchange(array, Leftindex,rightindex)
    } //BubbleSort
}   //Namespace
