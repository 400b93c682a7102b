namespace GARVOVAN.ComponentLib
{
	/// <summary>
	/// Key checks shared by the C# controls and the VB part, which imports this class.
	/// </summary>
	public static class modKeysValidation
	{
		/// <summary>Digits, '.', '-' and Backspace.</summary>
		public static bool IsValidKeyForNumber(char chrKey)
		{
			return char.IsDigit(chrKey) || chrKey == '.' || chrKey == '-' || chrKey == '\b';
		}

		/// <summary>Enter, the key that moves on to the next field.</summary>
		public static bool IsValidKeyForDisableEdit(char chrKey)
		{
			return chrKey == '\r';
		}
	}
}
