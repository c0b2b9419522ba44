// Stand-in for the outside MatrixLibrary.Matrix: a dense matrix of doubles with the members 008 calls.
using System;

namespace MatrixLibrary
{
    public class Matrix
    {
        readonly double[,] values;

        public Matrix(double[,] values) { this.values = (double[,])values.Clone(); }
        public Matrix(int rows, int cols) { values = new double[rows, cols]; }

        public int NoRows => values.GetLength(0);
        public int NoCols => values.GetLength(1);

        public double this[int row, int col]
        {
            get => values[row, col];
            set => values[row, col] = value;
        }

        public double[,] toArray() => (double[,])values.Clone();

        public static double[,] Identity(int n)
        {
            var r = new double[n, n];
            for (int i = 0; i < n; i++) r[i, i] = 1;
            return r;
        }

        public static Matrix Multiply(Matrix a, Matrix b)
        {
            if (a.NoCols != b.NoRows) throw new ArgumentException("Matrix sizes do not match for multiplication.");
            var r = new Matrix(a.NoRows, b.NoCols);
            for (int i = 0; i < a.NoRows; i++)
                for (int j = 0; j < b.NoCols; j++)
                    for (int k = 0; k < a.NoCols; k++)
                        r.values[i, j] += a.values[i, k] * b.values[k, j];
            return r;
        }

        public static Matrix Transpose(Matrix m)
        {
            var r = new Matrix(m.NoCols, m.NoRows);
            for (int i = 0; i < m.NoRows; i++)
                for (int j = 0; j < m.NoCols; j++)
                    r.values[j, i] = m.values[i, j];
            return r;
        }

        /// <summary>The unit quaternion {W, X, Y, Z} of a 3x3 rotation matrix; branches on the trace or the
        /// largest diagonal element so the divisor stays away from zero.</summary>
        public static double[] MatrixToQuaternionWXYZ(Matrix m)
        {
            double[,] a = m.values;
            double w, x, y, z;
            if (a[0, 0] + a[1, 1] + a[2, 2] > 0)
            {
                double s = Math.Sqrt(1 + a[0, 0] + a[1, 1] + a[2, 2]) * 2;
                w = s / 4; x = (a[2, 1] - a[1, 2]) / s; y = (a[0, 2] - a[2, 0]) / s; z = (a[1, 0] - a[0, 1]) / s;
            }
            else if (a[0, 0] > a[1, 1] && a[0, 0] > a[2, 2])
            {
                double s = Math.Sqrt(1 + a[0, 0] - a[1, 1] - a[2, 2]) * 2;
                w = (a[2, 1] - a[1, 2]) / s; x = s / 4; y = (a[0, 1] + a[1, 0]) / s; z = (a[0, 2] + a[2, 0]) / s;
            }
            else if (a[1, 1] > a[2, 2])
            {
                double s = Math.Sqrt(1 + a[1, 1] - a[0, 0] - a[2, 2]) * 2;
                w = (a[0, 2] - a[2, 0]) / s; x = (a[0, 1] + a[1, 0]) / s; y = s / 4; z = (a[1, 2] + a[2, 1]) / s;
            }
            else
            {
                double s = Math.Sqrt(1 + a[2, 2] - a[0, 0] - a[1, 1]) * 2;
                w = (a[1, 0] - a[0, 1]) / s; x = (a[0, 2] + a[2, 0]) / s; y = (a[1, 2] + a[2, 1]) / s; z = s / 4;
            }
            return new[] { w, x, y, z };
        }
    }
}
