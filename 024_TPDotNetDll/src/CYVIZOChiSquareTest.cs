using Accord.Statistics.Testing;

namespace TPDotNetDll
{
    /// <summary>
    /// Represents a wrapper class for Accord Statistics ChiSquareTest class. Documentation https://accord-framework.net/docs/html/T_Accord_Statistics_Testing_ChiSquareTest.htm
    /// </summary>
    public class CYVIZOChiSquareTest
    {
        /// <summary>
        /// The wrapped ChiSquareTest object
        /// </summary>
        public ChiSquareTest ChiSquareTest { get; set; }

        /// <summary>
        /// Represents a pass through function to ChiSquareTest constructor
        /// </summary>
        /// <param name="expectedValues">The expected values.</param>
        /// <param name="observedValues">The observed values.</param>
        /// <param name="degreesOfFreedom"> A non-negative integer indicating the degrees of freedom in the Chi-Square distribution extracting the test's p-value. </param>
        public CYVIZOChiSquareTest(double[] expectedValues, double[] observedValues, int degreesOfFreedom)
        {
            // The test is computed once here. Every property below forwards to whatever
            // ChiSquareTest currently holds, so assigning a new test through its setter changes
            // all of them.
            ChiSquareTest = new ChiSquareTest(expectedValues, observedValues, degreesOfFreedom);
        }

        /// <summary>
        /// Like the other forwarding properties, this throws NullReferenceException if
        /// ChiSquareTest has been set to null.
        /// </summary>
        public double CriticalValue => ChiSquareTest.CriticalValue;

        /// <summary>
        /// Gets the degrees of freedom in the Chi-Square distribution extracting the test's p-value.
        /// </summary>
        /// <value>The degrees of freedom.</value>
        public int DegreesOfFreedom => ChiSquareTest.DegreesOfFreedom;

        /// <summary>
        /// Gets the probability of type-I error (the p-value) for the test.
        /// </summary>
        public double PValue => ChiSquareTest.PValue;

        /// <summary>
        /// Gets a value indicating whether the null hypothesis has been rejected.
        /// </summary>
        public bool Significant => ChiSquareTest.Significant;

        /// <summary>
        /// Gets the size of the samples used during the test.
        /// </summary>
        public double Size => ChiSquareTest.Size;

        /// <summary>
        /// Gets the test statistic (a value calculated from values observed during the experiment).
        /// </summary>
        public double Statistic => ChiSquareTest.Statistic;
    }
}
