/*
 * Models tradable instruments as a small class tree: FX and CFD are underlyings, Option<U> is a
 * derivative over one of them, and every instrument notifies bound views when Description or
 * IsAvailable changes. Type-specific work uses double dispatch: each concrete class's accept calls
 * visitor.visit(this), so the overload for its runtime type runs. OptionTypeBuilder uses this to
 * choose an option's InstrumentType from its underlying. OptionBuilder uses it to route Build
 * through build, which copies the underlying's name, pip size and precisions into the new option;
 * tenor and expiry are fixed by ToBuilder, while ID and Precision may be set before Build.
 */
using System;
using System.Collections;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.ComponentModel;

namespace Models
{
    public abstract class Instrument : INotifyPropertyChanged, IEnumerable
    {
        private bool isAvailable = false;
        private string description = String.Empty;

        /// <summary>
        /// Each concrete subclass implements this as visitor.visit(this), which lets visitors such
        /// as OptionBuilder and OptionTypeBuilder tell FX, CFD and options apart without type
        /// checks.
        /// </summary>
        public abstract R accept<R>(InstrumentVisitor<R> visitor);

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Shared by both protected constructors. Description goes through its setter, which raises
        /// PropertyChanged, but no handler can be attached yet at this point.
        /// </summary>
        private Instrument(InstrumentType type, string id, string name, string description, double pipSize)
        {
            InstrumentType = type;
            ID = id;
            Name = name;
            Description = description;
            PipSize = pipSize;
        }

        /// <summary>
        /// Takes the precisions as given; Derivative uses this to copy them from its underlying.
        /// </summary>
        protected Instrument(InstrumentType type, string id, string name, string description, double pipSize, uint precision, uint fractionalPrecision)
            : this(type, id, name, description, pipSize)
        {
            Precision = precision;
            FractionalPrecision = fractionalPrecision;
        }

        protected Instrument(InstrumentType type, string id, string name, string description, uint decimalPlaces, double pipSize)
            : this(type, id, name, description, pipSize)
        {
            // The fractional part is computed first because GetPrecision takes it as an input;
            // both values come from ApplicationModel, based on decimalPlaces and pipSize.
            var fractionalPrecision = Application.ApplicationModel.GetFractionalPrecision(decimalPlaces, pipSize);
            Precision = Application.ApplicationModel.GetPrecision(decimalPlaces, fractionalPrecision);
            FractionalPrecision = fractionalPrecision;
        }

        public string ID { get; private set; }

        public string Name { get; private set; }

        public string Description
        {
            get
            {
                return description;
            }

            set
            {
                this.description = value;
                this.OnPropertyChanged("Description");
            }
        }

        public static readonly object SyncRoot = new object();
        /// <summary>
        /// Shared by every instrument. OrderFactory's builder searches CashInstrumentList by ID
        /// when an option order is placed as a cash order.
        /// </summary>
        public static readonly List<Instrument> CashInstrumentList = new List<Instrument>();
        public static readonly List<Instrument> OptionInstrumentList = new List<Instrument>();

        /// <summary>
        /// Never filled here, so enumerating an instrument yields no items.
        /// </summary>
        private List<Instrument> emptyList = new System.Collections.Generic.List<Instrument>();

        // must implement IEnumerable interface so it can be databound in the view
        public IEnumerator GetEnumerator()
        {
            return emptyList.GetEnumerator();
        }

        public InstrumentType InstrumentType { get; private set; }

        public double PipSize { get; private set; }

        public uint Precision { get; private set; }

        public uint FractionalPrecision { get; private set; }

        /// <summary>
        /// The sum of the two parts; for example, Precision 4 and FractionalPrecision 1 give 5.
        /// </summary>
        public uint TotalPrecision
        {
            get
            {
                return Precision + FractionalPrecision;
            }
        }

        public override string ToString()
        {
            return Name;
        }

        public bool IsAvailable
        {
            get
            {
                return isAvailable;
            }
            set
            {
                this.isAvailable = value;
                this.OnPropertyChanged("IsAvailable");
            }
        }

        protected void OnPropertyChanged(string name)
        {
            // Copying the delegate first means that an unsubscribe between the null check and the
            // call cannot leave a null to invoke.
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(name));
            }
        }
    }

    /// <summary>
    /// Base for instruments that can back an option; it always derives precision from decimal
    /// places and pip size.
    /// </summary>
    public abstract class Underlying : Instrument
    {
        protected Underlying(InstrumentType type, string id, string name, string description, uint decimalPlaces, double pipSize)
            : base(type, id, name, description, decimalPlaces, pipSize)
        {

        }
    }

    public class FX : Underlying
    {
        public FX(string id, string name, string description, uint decimalPlaces, double pipSize) : base(InstrumentType.FX, id, name, description, decimalPlaces, pipSize)
        {
        }
        public override R accept<R>(InstrumentVisitor<R> visitor)
        {
            return visitor.visit(this);
        }
    }

    public class CFD : Underlying
    {
        public CFD(string id, string name, string description, uint decimalPlaces, double pipSize) : base(InstrumentType.CFD, id, name, description, decimalPlaces, pipSize)
        {
        }
        public override R accept<R>(InstrumentVisitor<R> visitor)
        {
            return visitor.visit(this);
        }
    }

    public abstract class Derivative : Instrument
    {
        /// <summary>
        /// Name, pip size and both precisions come from the underlying, so an option reads like the
        /// instrument it is based on; a null underlying fails before the base constructor runs.
        /// </summary>
        protected Derivative(InstrumentType type, string id, Underlying underlying, string description)
            : base(type, id, underlying.Name, description, underlying.PipSize, underlying.Precision, underlying.FractionalPrecision)
        {
            Underlying = underlying;
        }

        public virtual Underlying Underlying { get; private set; }
    }

    public class Option<U> : Derivative, IOption where U : Underlying
    {
        private static readonly OptionTypeBuilder itBuilder = new OptionTypeBuilder();

        /// <summary>
        /// The InstrumentType comes from OptionTypeBuilder visiting the underlying, so an FX
        /// underlying gives FX_OPTION. tenorDisplay also becomes the Description, and precision is
        /// kept as ChainPrecision while Precision stays the underlying's.
        /// </summary>
        protected internal Option(string id, U underlying, uint precision, string tenorValue, string tenorDisplay, DateTime expiry, uint strikePrecision)
            : base(underlying.accept<InstrumentType>(itBuilder), id, underlying, tenorDisplay)
        {
            this.TenorValue = tenorValue;
            this.TenorDisplay = tenorDisplay;
            this.ChainPrecision = precision;
            this.StrikePrecision = strikePrecision;
            this.IsCashOrder = false;
            this.ExpiryDate = expiry;
        }

        /// <summary>
        /// Hides the base property with the typed underlying; the cast holds because the
        /// constructor only accepts a U.
        /// </summary>
        public new U Underlying
        {
            get
            {
                return (U)base.Underlying;
            }
        }

        public uint StrikePrecision
        {
            get; private set;
        }

        public uint ChainPrecision
        {
            get; private set;
        }

        public string TenorValue
        {
            get; private set;
        }

        public string TenorDisplay
        {
            get; private set;
        }

        public DateTime ExpiryDate
        {
            get; private set;
        }

        public override R accept<R>(InstrumentVisitor<R> visitor)
        {
            return visitor.visit(this);
        }

        /// <summary>
        /// Starts false. When true, OrderFactory builds the order on the cash instrument with the
        /// same ID instead of on the option.
        /// </summary>
        public bool IsCashOrder { get; set; }
    }

    /// <summary>
    /// Maps an underlying to its option's InstrumentType: FX to FX_OPTION and CFD to CFD_OPTION.
    /// Passing an option as the underlying throws NotSupportedException.
    /// </summary>
    internal class OptionTypeBuilder : InstrumentVisitor<InstrumentType>
    {
        public InstrumentType visit(FX visitee)
        {
            return InstrumentType.FX_OPTION;
        }

        public InstrumentType visit(CFD visitee)
        {
            return InstrumentType.CFD_OPTION;
        }

        public InstrumentType visit<U>(Option<U> visitee) where U : Underlying
        {
            throw new NotSupportedException("An option cannot be the underlying of an option");
        }
    }

    /// <summary>
    /// Fluent builder for options. Tenor and expiry are fixed by ToBuilder, ID and Precision are
    /// optional, and Build hands the builder to the underlying's accept, so visit(FX) or visit(CFD)
    /// reaches build with the concrete type.
    /// </summary>
    public class OptionBuilder : IOptionBuilder, InstrumentVisitor<IOption>
    {
        /// <summary>
        /// Null means build takes the underlying's ID.
        /// </summary>
        private string id = null;
        /// <summary>
        /// Stays -1 unless Precision is called. Only a negative value makes build fall back to the
        /// underlying's Precision.
        /// </summary>
        private int precision = -1;
        private readonly string tenorValue;
        private readonly string tenorDisplay;
        private readonly DateTime expiry = DateTime.MinValue;

        private OptionBuilder() { }

        private OptionBuilder(string tenorValue, string tenorDisplay, DateTime expiry)
        {
            this.tenorValue = tenorValue;
            this.tenorDisplay = tenorDisplay;
            this.expiry = expiry;
        }

        public static IOptionBuilder ToBuilder(string tenorValue, string tenorDisplay, DateTime expiry)
        {
            return new OptionBuilder(tenorValue, tenorDisplay, expiry);
        }

        public IOptionBuilder ID(string id)
        {
            this.id = id;
            return this;
        }

        public IOptionBuilder Precision(int precision)
        {
            this.precision = precision;
            return this;
        }

        public IOption Build(Underlying underlying)
        {
            return underlying.accept(this);
        }

        /// <summary>
        /// The cast holds when U is the underlying's runtime type: Build&lt;FX&gt;(fx) returns
        /// Option&lt;FX&gt;. With U as Underlying on an FX, the result is still Option&lt;FX&gt;,
        /// and the cast throws InvalidCastException.
        /// </summary>
        public Option<U> Build<U>(U underlying) where U : Underlying
        {
            return (Option<U>)underlying.accept<IOption>(this);
        }

        public Option<U> build<U>(U underlying) where U : Underlying
        {
            var id = this.id != null ? this.id : underlying.ID;
            // With no Precision call the field stays -1, so ChainPrecision becomes the
            // underlying's Precision; after Precision(2) it is 2.
            var precision = this.precision < 0 ? underlying.Precision : Convert.ToUInt32(this.precision);
            // Strike decimal places are looked up from ApplicationModel by the underlying's name
            // and the tenor value.
            var strikePrecision = (uint)Application.ApplicationModel.GetStrikeDecimalPlaces(underlying.Name, tenorValue);
            return new Option<U>(id, underlying, precision, tenorValue, tenorDisplay, expiry, strikePrecision);
        }

        public IOption visit(FX visitee)
        {
            return build(visitee);
        }

        public IOption visit(CFD visitee)
        {
            return build(visitee);
        }

        /// <summary>
        /// Options cannot be built on options; this overload is reached only when an option's
        /// accept is given this builder.
        /// </summary>
        public IOption visit<U>(Option<U> visitee) where U : Underlying
        {
            throw new NotSupportedException("An option cannot be the underlying of an option");
        }
    }
}
