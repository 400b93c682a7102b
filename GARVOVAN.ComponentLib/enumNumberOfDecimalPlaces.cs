namespace GARVOVAN.ComponentLib
{
	/// <summary>
	/// Each member's value is its number of decimal places.
	/// </summary>
	public enum enumNumberOfDecimalPlaces : byte
	{
		Two = 2,
		Three = 3,
		Four = 4,
		TwoDecimal = 2,
		ThreeDecimal = 3,
		FourDecimal = 4,
		TwoDecimalPlaces = 2,
		Percentage = 2
	}
}
