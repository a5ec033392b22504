/*
 * Declares no members of its own; implementers only need IDisposable's Dispose.
 */
using System;

namespace EvtaTro.ProTrader.Model.Interfaces
{
    public interface IBenchmarkingSection : IDisposable
    {
    }
}
