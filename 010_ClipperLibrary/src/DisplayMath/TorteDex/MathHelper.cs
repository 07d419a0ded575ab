using System;

namespace DisplayMath.TorteDex
{
	/// <summary>
	/// Series of mathematical utility functions
	/// </summary>
	public static class MathHelper
	{
        /// <summary>
        /// One full turn in radians, about 6.2832.
        /// </summary>
        public const double TwoPI = 2.0 * Math.PI;

		/// <summary>
		/// Clamps a number between a maximum and a minimum.
		/// </summary>
		/// <param name="n">The number to clamp.</param>
		/// <param name="min">The minimum allowed value.</param>
		/// <param name="max">The maximum allowed value.</param>
		/// <returns>
		/// Returns a number that is within the specified range.
		/// </returns>
		public static double Clamp(double n, double min, double max)
		{
			// Min is applied before Max, so if min exceeds max the result is min.
			return Math.Max(Math.Min(n, max), min);
		}

		/// <summary>
		/// For example, 180 degrees gives Math.PI.
		/// </summary>
		public static double DegreesToRadians(double degrees)
		{
			return degrees * (Math.PI / 180.0);
		}

		public static double RadiansToDegrees(double radians)
		{
			return radians * (180.0 / Math.PI);
		}
	}
}
