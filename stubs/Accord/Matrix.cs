// Stands in for Accord.NET's Accord.Math.Matrix: the vector extremes the program calls.
using System;

namespace Accord.Math
{
    public static class Matrix
    {
        /// <summary>Largest element of a non-empty vector.</summary>
        public static double Max(double[] values)
        {
            if (values == null || values.Length == 0) throw new ArgumentException("The vector is empty.", nameof(values));
            double m = values[0];
            foreach (var v in values) if (v > m) m = v;
            return m;
        }

        /// <summary>Smallest element of a non-empty vector.</summary>
        public static double Min(double[] values)
        {
            if (values == null || values.Length == 0) throw new ArgumentException("The vector is empty.", nameof(values));
            double m = values[0];
            foreach (var v in values) if (v < m) m = v;
            return m;
        }
    }
}
