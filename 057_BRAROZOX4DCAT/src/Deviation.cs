namespace BRAROZO.X4D.CAT
{
	/// <summary>
	/// Zulässige Abweichung beim unscharfen Matching.
	/// </summary>
	public enum Deviation
	{
		/// <summary>
		/// Names give errors per characters, for example OnePerFive allows two deviations in ten
		/// characters; UserDefined leaves the limit to other settings.
		/// </summary>
		Zero		= 0,
		OnePerTen	= 1,
		OnePerFive	= 2,
		TwoPerTen	= 3,
		OnePerFour	= 4,
		ThreePerTen	= 5,
		TwoPerFive	= 6,
		FourPerTen	= 7,
		UserDefined	= 8
	}

	/// <summary>
	/// Zulässige lokale Abweichung beim unscharfen Matching.
	/// </summary>
	public enum LocalDeviation
	{
		/// <summary>
		/// Value 0 means no local limit, unlike Deviation.Zero, which allows no deviation at all.
		/// </summary>
		Unrestricted	= 0,
		OnePerTen		= 1,
		OnePerFive		= 2,
		TwoPerTen		= 3,
		OnePerFour		= 4,
		ThreePerTen		= 5,
		TwoPerFive		= 6,
		FourPerTen		= 7
	}
}
