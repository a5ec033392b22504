/*
 * Wraps the ElsymLogger benchmarker behind IBenchmarker. It adds a disposable section that marks
 * its tag once on creation and once on disposal, so a using block brackets the timed code under
 * one tag.
 */
using System;
using EvtaTro.ProTrader.Model.Interfaces;
using EB = ElsymLogger.Benchmarker;

namespace Models.Benchmarker
{
    public class Benchmarker : IBenchmarker
    {
        private readonly EB m_elsymBenchmarker;

        internal Benchmarker()
        {
            m_elsymBenchmarker = new EB();
        }

        public IBenchmarkingSection CreateBenchmarkingSection(string tag)
        {
            return new BenchmarkingSection(this, tag);
        }

        /// <summary>
        /// Mark and Clear are explicit interface members. Callers reach them only through an
        /// IBenchmarker reference, which is what BenchmarkingSection holds.
        /// </summary>
        void IBenchmarker.Mark(string tag)
        {
            m_elsymBenchmarker.Mark(tag);
        }

        public string AllTagStats(bool extraStatistics = false)
        {
            return m_elsymBenchmarker.AllTagStats(extraStatistics);
        }

        void IBenchmarker.Clear()
        {
            m_elsymBenchmarker.Clear();
        }
    }

    public class BenchmarkingSection : IBenchmarkingSection
    {
        private readonly IBenchmarker m_benchmarker;
        private readonly string m_tag;
        private bool m_isDisposed;

        internal BenchmarkingSection(IBenchmarker benchmarker, string tag)
        {
            m_benchmarker = benchmarker ?? throw new ArgumentNullException("benchmarker");
            m_tag = tag;
            // This first mark opens the section, and Dispose adds the matching second mark under
            // the same tag.
            benchmarker.Mark(tag);
        }

        protected virtual void Dispose(bool disposing)
        {
            // The flag makes any later Dispose call add no further mark.
            if (!m_isDisposed)
            {
                if (disposing)
                {
                    m_benchmarker.Mark(m_tag);
                }
                m_isDisposed = true;
            }
        }

        public void Dispose()
        {
            Dispose(true);
        }
    }
}
