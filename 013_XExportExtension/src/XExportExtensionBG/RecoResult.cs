/*
 * Holds a serializable recognition result as a list of boxes, each with four edge coordinates and
 * a string value. Callers add boxes, enumerate them or clear them.
 */
using System;
using System.Collections.Generic;

namespace XExportExtensionBG
{
    [Serializable]
    public class RecoResultClone
    {
	[Serializable]
	public struct Box
	{
            public int Bottom;
            public int Left;
            public int Right;
            public int Top;
            public string value;
	}

	private List<Box> content = new List<Box>();

	public RecoResultClone()
	{
	}

	/// <summary>
	/// Returns the internal list itself, not a copy.
	/// </summary>
	public IEnumerable<Box> GetContent()
	{
		return content;
	}

	public void Clear()
	{
		content.Clear();
	}

	public void AddBox(Box NewBox)
	{
		content.Add(NewBox);
	}
    }
}
