// Stand-in for Bluebit.MatrixLibrary, which cannot be had here. It holds only the members that
// RallaVik calls (Matrix, Vector, Eigen, Complex, ComplexVector) and hands the arithmetic on to
// MathNet.Numerics. Unlike MathNet's fixed-size types, these matrices and vectors grow and shrink
// in place (Rows, Cols, Resize), keeping their contents, as the callers expect.
using System;
using System.Linq;
using MathNet.Numerics.LinearAlgebra;

namespace Bluebit.MatrixLibrary
{
    public class Matrix : IDisposable
    {
        // Entries are held only while both sizes are above zero; the sizes are kept either way.
        private Matrix<double> m;
        private int rows, cols;

        public Matrix() { }

        public Matrix(int rows, int cols) { Resize(rows, cols); }

        private Matrix(Matrix<double> values)
        {
            m = values;
            if (m != null) { rows = m.RowCount; cols = m.ColumnCount; }
        }

        public int Rows { get => rows; set => Resize(value, cols); }

        public int Cols { get => cols; set => Resize(rows, value); }

        public double this[int row, int col] { get => m[row, col]; set => m[row, col] = value; }

        /// <summary>Sets the size, keeping the entries that still fit; new entries are 0.</summary>
        public void Resize(int rows, int cols)
        {
            if (rows == this.rows && cols == this.cols) return;
            Matrix<double> n = null;
            if (rows > 0 && cols > 0)
            {
                n = Matrix<double>.Build.Dense(rows, cols);
                for (int i = 0; i < Math.Min(rows, this.rows); i++)
                    for (int j = 0; j < Math.Min(cols, this.cols); j++)
                        n[i, j] = m[i, j];
            }
            m = n;
            this.rows = rows;
            this.cols = cols;
        }

        public void Clear() => m?.Clear();

        public Matrix Clone() => new Matrix(m?.Clone()) { rows = rows, cols = cols };

        public Matrix Transpose() => new Matrix(m.Transpose());

        public Matrix Inverse => new Matrix(m.Inverse());

        public Matrix Times(Matrix b) => new Matrix(m * b.m);

        public static Matrix Multiply(Matrix a, Matrix b) => a.Times(b);

        public static Matrix Subtract(Matrix a, Matrix b) => new Matrix(a.m - b.m);

        public void SwapRows(long i, long j)
        {
            var row = m.Row((int)i);
            m.SetRow((int)i, m.Row((int)j));
            m.SetRow((int)j, row);
        }

        public void SwapCols(long i, long j)
        {
            var col = m.Column((int)i);
            m.SetColumn((int)i, m.Column((int)j));
            m.SetColumn((int)j, col);
        }

        public Vector ColVector(int col) => new Vector(m.Column(col).ToArray());

        public void SetColumn(int col, Vector v)
        {
            for (int i = 0; i < Rows; i++) m[i, col] = v[i];
        }

        internal Matrix<double> Values => m;

        public void Dispose() { }
    }

    public class Vector
    {
        private double[] v = new double[0];

        public Vector() { }

        internal Vector(double[] values) { v = values; }

        public int Length => v.Length;

        public double this[int i] { get => v[i]; set => v[i] = value; }

        /// <summary>Sets the length, keeping the entries that still fit; new entries are 0.</summary>
        public void Resize(int length) => Array.Resize(ref v, length);

        public Vector Clone() => new Vector((double[])v.Clone());

        public static Vector operator *(Vector a, double f) => new Vector(a.v.Select(x => x * f).ToArray());

        public static Vector operator /(Vector a, double f) => new Vector(a.v.Select(x => x / f).ToArray());

        public static Vector operator +(Vector a, Vector b) => new Vector(a.v.Zip(b.v, (x, y) => x + y).ToArray());
    }

    public struct Complex
    {
        internal Complex(double real) { Real = real; }
        public double Real { get; }
    }

    public class ComplexVector
    {
        private readonly Complex[] v;
        internal ComplexVector(Complex[] values) { v = values; }
        public Complex this[int i] => v[i];
    }

    /// <summary>
    /// Eigenvalues and eigenvectors of a general square matrix. The pairs are ordered by the real
    /// part of the eigenvalue, largest first.
    /// </summary>
    public class Eigen : IDisposable
    {
        private readonly Complex[] values;
        private readonly ComplexVector[] vectors;

        public Eigen(Matrix a)
        {
            var evd = a.Values.Evd();
            int n = a.Rows;
            var order = Enumerable.Range(0, n).OrderByDescending(i => evd.EigenValues[i].Real).ToArray();
            values = order.Select(i => new Complex(evd.EigenValues[i].Real)).ToArray();
            vectors = order.Select(i => new ComplexVector(evd.EigenVectors.Column(i).Select(x => new Complex(x)).ToArray())).ToArray();
        }

        public Complex Eigenvalue(int i) => values[i];

        public ComplexVector Eigenvector(int i) => vectors[i];

        public void Dispose() { }
    }
}
