/*
 * Declares a builder that takes an ID and precision and builds an option over an underlying. It
 * also declares the option's read-only precision, tenor, expiry and underlying members.
 */
using System;

namespace Models
{
    public interface IOptionBuilder
    {
        IOptionBuilder ID(String s);
        IOptionBuilder Precision(int p);
        IOption Build(Underlying instrument);
        /// <summary>
        /// The generic overload keeps the concrete underlying type in the result.
        /// </summary>
        Option<U> Build<U>(U instrument) where U : Underlying;
    }

    public interface IOption
    {
        UInt32 StrikePrecision { get; }
        UInt32 ChainPrecision { get; }
        string TenorValue { get; }
        string TenorDisplay { get; }
        DateTime ExpiryDate { get; }
        Underlying Underlying { get; }
    }
}
