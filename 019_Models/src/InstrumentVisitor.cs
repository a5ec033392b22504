/*
 * Visitor over FX, CFD and option instruments; each visit returns a result of type R.
 */
namespace Models
{
    public interface InstrumentVisitor<R>
    {
        R visit(FX visitee);
        R visit(CFD visitee);
        R visit<U>(Option<U> visitee)
            where U : Underlying;
    }
}
