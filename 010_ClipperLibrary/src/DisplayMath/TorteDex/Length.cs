namespace DisplayMath.TorteDex
{
	/// <summary>
	/// Series of length functions.
	/// </summary>
	public static class Length
	{
		/// <summary>
		/// Counts divisions by ten while i is above 1, so 1, 0 and negatives give 0 and 10 gives 1.
		/// </summary>
		public static int IntLength(int i)
		{
			int len = 0;
			for (; i > 1; i /= 10)
				len++;
			return len;
		}
	}
}
