// Stand-in for the geometry library: Matrix (dense, rows by columns).
using System;
namespace Rhino.Geometry
{
    public partial class Matrix
    {
        double[,] m_v;
        public Matrix(int rowCount, int columnCount) { m_v = new double[rowCount, columnCount]; }
        public int RowCount => m_v.GetLength(0);
        public int ColumnCount => m_v.GetLength(1);
        public bool IsSquare => RowCount == ColumnCount;
        public double this[int row, int column] { get => m_v[row, column]; set => m_v[row, column] = value; }
        public Matrix Duplicate() { var m = new Matrix(RowCount, ColumnCount); m.m_v = (double[,])m_v.Clone(); return m; }
        public void SetDiagonal(double value) { for (int i = 0; i < Math.Min(RowCount, ColumnCount); i++) m_v[i, i] = value; }
        public bool SwapRows(int rowA, int rowB)
        {
            if (rowA < 0 || rowB < 0 || rowA >= RowCount || rowB >= RowCount) return false;
            for (int j = 0; j < ColumnCount; j++) { double t = m_v[rowA, j]; m_v[rowA, j] = m_v[rowB, j]; m_v[rowB, j] = t; }
            return true;
        }
        public bool SwapColumns(int columnA, int columnB)
        {
            if (columnA < 0 || columnB < 0 || columnA >= ColumnCount || columnB >= ColumnCount) return false;
            for (int i = 0; i < RowCount; i++) { double t = m_v[i, columnA]; m_v[i, columnA] = m_v[i, columnB]; m_v[i, columnB] = t; }
            return true;
        }
        public bool Transpose()
        {
            var t = new double[ColumnCount, RowCount];
            for (int i = 0; i < RowCount; i++) for (int j = 0; j < ColumnCount; j++) t[j, i] = m_v[i, j];
            m_v = t; return true;
        }
        // Gauss-Jordan with partial pivoting; a pivot not above zeroTolerance means singular and leaves the matrix as it was
        public bool Invert(double zeroTolerance)
        {
            if (!IsSquare) return false;
            int n = RowCount; var a = (double[,])m_v.Clone(); var inv = new double[n, n];
            for (int i = 0; i < n; i++) inv[i, i] = 1;
            for (int c = 0; c < n; c++)
            {
                int p = c; for (int r = c + 1; r < n; r++) if (Math.Abs(a[r, c]) > Math.Abs(a[p, c])) p = r;
                if (Math.Abs(a[p, c]) <= zeroTolerance || a[p, c] == 0) return false;
                for (int j = 0; j < n; j++) { double t = a[c, j]; a[c, j] = a[p, j]; a[p, j] = t; t = inv[c, j]; inv[c, j] = inv[p, j]; inv[p, j] = t; }
                double f = 1.0 / a[c, c];
                for (int j = 0; j < n; j++) { a[c, j] *= f; inv[c, j] *= f; }
                for (int r = 0; r < n; r++)
                {
                    if (r == c || a[r, c] == 0) continue;
                    double g = a[r, c];
                    for (int j = 0; j < n; j++) { a[r, j] -= g * a[c, j]; inv[r, j] -= g * inv[c, j]; }
                }
            }
            m_v = inv; return true;
        }
        public static Matrix operator *(Matrix a, Matrix b)
        {
            if (a.ColumnCount != b.RowCount) throw new ArgumentException("column count of a must match row count of b");
            var m = new Matrix(a.RowCount, b.ColumnCount);
            for (int i = 0; i < a.RowCount; i++) for (int j = 0; j < b.ColumnCount; j++)
            {
                double s = 0; for (int k = 0; k < a.ColumnCount; k++) s += a[i, k] * b[k, j];
                m[i, j] = s;
            }
            return m;
        }
    }
}
