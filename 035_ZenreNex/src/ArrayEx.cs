using System;

namespace ZenreNex
{
    public static class ArrayEx
    {
        /// <summary>
        /// Determines the row,column location of a value in a 2D array.
        /// </summary>
        public static Tuple<int, int> CoordinatesOf<T>(this T[,] matrix, T value, int offset = 0)
        {
            int w = matrix.GetLength(0); // width
            int h = matrix.GetLength(1); // height

            // Offset must equal the array's lower bound in both dimensions; with offset 1 and
            // width 3, x runs 1 to 3.
            for (int x = offset; x < w + offset; ++x)
            {
                for (int y = offset; y < h + offset; ++y)
                {
                    // Static Equals matches two nulls and compares boxed values by content.
                    if (Equals(matrix[x, y], value))
                        return Tuple.Create(x, y);
                }
            }

            return Tuple.Create(-1, -1);
        }
    }
}
