/*
 * Creates or grows arrays whose slots are filled: when default(T) is null, each slot gets its own
 * new T(); otherwise it keeps the default.
 */
using System;


namespace BRAROZO.X4D.PdfLib
{
    /// <summary>
    /// Usage T[] myMethod(int size) { return ArrayInit<T>.Init(size); }
    /// </summary>
    internal static class ArrayInit<T> where T : new()
	{
		internal static T[] Init(int size)
		{
			T[] array = new T[size];
			for (int i = 0; i < array.Length; i++)
			{
				array[i] = default(T) == null ? new T() : default(T);
			}
			return array;
		}
        internal static void Resize(ref T[] source, int newsize)
        {
			int oldsize = source == null ? 0 : source.Length;
			Array.Resize(ref source, newsize);
            // Only slots past the old length are filled, counting from zero for a null source, so
            // shrinking fills none.
            for (int i = oldsize; i < source.Length; i++)
            {
                source[i] = default(T) == null ? new T() : default(T);
            }
        }
	}

}
