namespace Models
{
    /// <summary>
    /// Gives the lot size of an instrument; the host supplies it per instrument kind.
    /// </summary>
    public abstract class LotSizer : InstrumentVisitor<uint>
    {
        public abstract uint visit(FX visitee);
        public abstract uint visit(CFD visitee);
        public abstract uint visit<U>(Option<U> visitee) where U : Underlying;
    }
}
