/*
 * Holds the layout limits for text lines and items (vertical ranges, gap, height, line start,
 * character counts, item distance) and saves them to or loads them from a Data tree. WriteToXML
 * writes every Range row but only the scalar values that differ from their defaults. LoadFromXML
 * passes each current value as the fallback, so an element that was left out keeps whatever value
 * the instance holds.
 */
using System;
using BRAROZO.X4D.CAT.Internal;

#pragma warning disable 436

namespace BRAROZO.X4D.CAT.Internal
{



public class GalsaVelCfg
{
	/// <summary>
	/// Each row is {Top, Height}: column 0 is written as Top and column 1 as Height.
	/// </summary>
	public int[,] RangeY = { { 48, 21 }, { 55, 21 }, { 62, 21 } };
	public int MaxGapPercent = 20;
	public double MaxHeightFactor = 2.0;
	public int MaxLineBegPercent = 20;
	public int MinLineChars = 10;
	public int ManyLineChars = 18;
	public int MinLineAlphas = 6;
	public int MaxItemDist = 200;
	public bool DistOverQuality = false;

	//---------------------------------------------------------------------------

	internal void WriteToXML(Data oData)
	{
		int iLen = RangeY.GetLength(0);
		for(int i = 0; i < iLen; i++)
		{
			// Each Range node gets its own Top and Height children, and SetToPred steps back so
			// the next Range becomes a sibling.
			oData.SetToNewSucc("Range");
			oData.CreateChildStr("Top", RangeY[i,0].ToString());
			oData.CreateChildStr("Height", RangeY[i,1].ToString());
			oData.SetToPred();
		}
		// These literals must equal the field initializers above, so that a value left out of the
		// file means the default when it is loaded into a fresh instance.
		if(MaxGapPercent != 20)
			oData.CreateChildStr("MaxGapPercent", MaxGapPercent.ToString());
		if(MaxHeightFactor != 2.0)
			oData.CreateChildStr("MaxHeightFactor", MaxHeightFactor.ToString());
		if(MaxLineBegPercent != 20)
			oData.CreateChildStr("MaxLineBegPercent", MaxLineBegPercent.ToString());
		if(MinLineChars != 10)
			oData.CreateChildStr("MinLineChars", MinLineChars.ToString());
		if(ManyLineChars != 18)
			oData.CreateChildStr("ManyLineChars", ManyLineChars.ToString());
		if(MinLineAlphas != 6)
			oData.CreateChildStr("MinLineAlphas", MinLineAlphas.ToString());
		if(MaxItemDist != 200)
			oData.CreateChildStr("MaxItemDist", MaxItemDist.ToString());
		if(DistOverQuality)
			oData.CreateChildStr("DistOverQuality", true.ToString());
	}

	//---------------------------------------------------------------------------

	internal void LoadFromXML(Data oData)
	{
		int[] arr = oData.GetNamedSuccArr("Range");
		// If no Range node exists, RangeY becomes an empty 0x2 array instead of the three default
		// rows. A node without Top reads 0, and one without Height reads 100.
		if(arr != null && arr.Length > 0)
		{
			RangeY = new int[arr.Length, 2];
			for(int i = 0; i < arr.Length; i++)
			{
				oData.SetToNode(arr[i]);
				RangeY[i,0] = Data.ReadChildInt(oData, "Top", 0);
				RangeY[i,1] = Data.ReadChildInt(oData, "Height", 100);
				oData.SetToPred();
			}
		}
		else
			RangeY = new int[0,2];
		MaxGapPercent = Data.ReadChildInt(oData, "MaxGapPercent", MaxGapPercent);
		MaxHeightFactor = Data.ReadChildDbl(oData, "MaxHeightFactor", MaxHeightFactor);
		MaxLineBegPercent = Data.ReadChildInt(oData, "MaxLineBegPercent", MaxLineBegPercent);
		MinLineChars = Data.ReadChildInt(oData, "MinLineChars", MinLineChars);
		ManyLineChars = Data.ReadChildInt(oData, "ManyLineChars", ManyLineChars);
		MinLineAlphas = Data.ReadChildInt(oData, "MinLineAlphas", MinLineAlphas);
		MaxItemDist = Data.ReadChildInt(oData, "MaxItemDist", MaxItemDist);
		DistOverQuality = Data.ReadChildBool(oData, "DistOverQuality", DistOverQuality);
	}

}

}
