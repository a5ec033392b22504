/*
 * Plain dense-matrix routines over double[,] arrays: transpose, product, and an in-place
 * Gauss-Jordan inverse with full pivoting. None of them check shapes, so callers must pass
 * compatible dimensions, and a square matrix for the inverse.
 * VolatilityPricingCalculator.CalculateModel chains them as transpose, multiply, invert, multiply
 * to solve a least-squares fit.
 */
using System;

namespace EvtaTro.Tools.VolatilityPricingModel.Model.Calculations.Matrix
{
    public class MatrixCalculator : IMatrixCalculator
    {
        /// <summary>
        /// Transposes the matrix.
        /// </summary>
        /// <param name="InMatrix">The inmatrix.</param>
        public double[,] MatrixTranspose(double[,] InMatrix)
        {
            // Sizes come from the upper bounds, so a 5x3 input with bounds 4 and 2 gives a 3x5
            // result.
            int nRow = InMatrix.GetUpperBound(0) + 1;
            int nCol = InMatrix.GetUpperBound(1) + 1;
            double[,] matrix = new double[nCol, nRow];
            for (int i = InMatrix.GetLowerBound(0); i < nRow; i++)
                for (int j = InMatrix.GetLowerBound(1); j < nCol; j++)
                    matrix[j, i] = InMatrix[i, j];
            return matrix;
        }

        /// <summary>
        /// Multiplies the matrix.
        /// </summary>
        /// <param name="InMatrix1">The inmatrix1.</param>
        /// <param name="InMatrix2">The inmatrix2.</param>
        public double[,] MatrixMult(double[,] InMatrix1, double[,] InMatrix2)
        {
            // The result is the first's row count by the second's column count. The inner sum runs
            // over the first's columns, so the second needs at least that many rows.
            int nRow = InMatrix1.GetUpperBound(0) + 1;
            int nCol = InMatrix2.GetUpperBound(1) + 1;
            double[,] Matrix = new double[nRow, nCol];
            for (int i = 0; i < nRow; i++)
            {
                for (int j = 0; j < nCol; j++)
                {
                    double Number = 0;
                    for (int k = 0; k < InMatrix1.GetUpperBound(1) + 1; k++)
                        Number = Number + InMatrix1[i, k] * InMatrix2[k, j];
                    Matrix[i, j] = Number;
                }
            }
            return Matrix;
        }

        /// <summary>
        /// Matrixes the inverse.
        /// </summary>
        /// <param name="InMatrix">The inmatrix.</param>
        public double[,] MatrixInverse(double[,] InMatrix)
        {
            // The inverse is built in InMatrix itself, and that same array is returned, so the
            // caller's matrix is overwritten. hold marks each index already used as a pivot, and
            // ik/jk record each step's pivot position for the final unscrambling.
            int Dim = InMatrix.GetUpperBound(0) + 1;
            Double[] hold = new double[Dim];
            int[] ik = new int[Dim];
            int[] jk = new int[Dim];
            Double Number;
            int i, j;
            int k;

            for (k = 0; k < Dim; k++)
            {
                i = 0;
                j = 0;
                Number = 0;

                //Global Pivoting
                for (i = 0; i < Dim; i++)
                {
                    // Scans every entry whose row and column are not yet pivoted and keeps the
                    // largest absolute value. Because the scan starts at 0 and compares with >=,
                    // some entry is always chosen.
                    if (hold[i] != 1)
                        for (j = 0; j < Dim; j++)
                        {
                            if (hold[j] == 0)
                                if (Math.Abs(InMatrix[i, j]) >= Number)
                                {
                                    Number = Math.Abs(InMatrix[i, j]);
                                    ik[k] = i;
                                    jk[k] = j;
                                }
                        }
                }

                //End of Pivoting
                hold[jk[k]] = hold[jk[k]] + 1;
                // Moves the pivot onto the diagonal by swapping rows. This swap is undone at the
                // end as a column swap.
                if (ik[k] != jk[k])
                    for (j = 0; j < Dim; j++)
                    {
                        Number = InMatrix[ik[k], j];
                        InMatrix[ik[k], j] = InMatrix[jk[k], j];
                        InMatrix[jk[k], j] = Number;
                    }
                double Temp;
                //Scale Row by InMatrix[jk,jk]
                if (InMatrix[jk[k], jk[k]] == 0)
                    Temp = 1;
                else
                    Temp = 1 / InMatrix[jk[k], jk[k]];

                // Setting the diagonal to 1 before scaling leaves 1/pivot there, which is that
                // entry of the inverse.
                InMatrix[jk[k], jk[k]] = 1;
                for (j = 0; j < Dim; j++)
                    InMatrix[jk[k], j] = InMatrix[jk[k], j] * Temp;

                //Row Operation
                for (i = 0; i < Dim; i++)
                {
                    if (i != jk[k])
                    {
                        // Zeroing the pivot-column entry before subtracting leaves -entry/pivot in
                        // that column, again building the inverse in place.
                        Number = InMatrix[i, jk[k]];
                        InMatrix[i, jk[k]] = 0;
                        for (j = 0; j < Dim; j++)
                            InMatrix[i, j] = InMatrix[i, j] - InMatrix[jk[k], j] * Number;
                    }
                }
            }

            //Unscramble Result
            for (i = Dim - 1; i >= 0; i--)
                if (ik[i] != jk[i])
                    for (j = 0; j < Dim; j++)
                    {
                        // Runs from the last step back to the first and swaps columns ik and jk,
                        // because row swaps on the input permute the columns of the inverse.
                        Number = InMatrix[j, ik[i]];
                        InMatrix[j, ik[i]] = InMatrix[j, jk[i]];
                        InMatrix[j, jk[i]] = Number;
                    }
            return InMatrix;
        }
    }
}
