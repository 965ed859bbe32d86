namespace VALRETIA.Framework.Math
{
    public static class DoubleExtensions
    {
        /// <summary>True when both values differ by no more than the tolerance.</summary>
        public static bool EqualWithTolerance(this double value, double other, double tolerance)
        {
            return System.Math.Abs(value - other) <= tolerance;
        }
    }
}
