/*
 * Declares tag-based marking, a text report of per-tag statistics, creation of a section for a
 * tag, and clearing.
 */
using System;
 

namespace EvtaTro.ProTrader.Model.Interfaces
{
    public interface IBenchmarker
    {
        void Mark(string tag);
        string AllTagStats(bool extraStatistics = false);

        IBenchmarkingSection CreateBenchmarkingSection(String tag);

        void Clear();
    }
}
