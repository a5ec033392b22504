/*
 * A non-reentrant lock held in one integer: Enter atomically swaps it from 0 to 1 and sleeps
 * m_SpinWait milliseconds between failed tries, and Exit puts it back to 0.
 */
using System.Threading;

namespace EvtaTro.Tools.Common.UI.Helpers
{
    public class SpinLock
    {
        private int m_Lock;
        private readonly int m_SpinWait;

        public SpinLock(int spinWait)
        {
            m_SpinWait = spinWait;
        }

        public void Enter()
        {
            while (0 != Interlocked.CompareExchange(ref m_Lock, 1, 0))
            {
                Thread.Sleep(m_SpinWait);
            }
        }

        public void Exit()
        {
            Interlocked.Exchange(ref m_Lock, 0);
        }
    }
}
