/*
 * Contract for a position store that can be loaded, cleared and read, with Ready reporting
 * availability.
 */
using EvtaTro.Tools.Common.Data;

namespace EvtaTro.Tools.Common.Services.EvtaTroTrader
{
    using Position = EvtaTro.Tools.Common.Data.Position;

    public interface IPositionsProvider
    {
        bool Ready { get; }

        void Load(Position[] positions);

        void Clear();

        Position[] Get();
    }
}
