/*
 * Holds one process-wide map from string keys to integer indexes, shared through a static field.
 */
using System.Collections.Generic;

internal class KeyIndexMap
{
	internal static Dictionary<string, int> Indexes;
}
