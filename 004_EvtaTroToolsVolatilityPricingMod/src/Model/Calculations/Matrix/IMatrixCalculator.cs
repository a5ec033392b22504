/*
 * Contract for transposing, multiplying and inverting two-dimensional double matrices, each
 * returning a double[,].
 */
namespace EvtaTro.Tools.VolatilityPricingModel.Model.Calculations.Matrix
{

    public interface IMatrixCalculator
    {
        #region Methods

        double[,] MatrixTranspose(double[,] InMatrix);
        double[,] MatrixMult(double[,] InMatrix1, double[,] InMatrix2);
        double[,] MatrixInverse(double[,] InMatrix);

        #endregion
    }

}
