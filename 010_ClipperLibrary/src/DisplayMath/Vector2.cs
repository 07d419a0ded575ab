namespace DisplayMath
{
    /// <summary>
    /// A 2D point or direction in double precision.
    /// </summary>
    public struct Vector2
    {
        public double X;
        public double Y;

        public Vector2(double x, double y)
        {
            X = x;
            Y = y;
        }
    }
}
