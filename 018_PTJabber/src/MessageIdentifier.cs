using System;

namespace PTJabber
{
    /// <summary>
    /// Structure to identify a slice of text into a ChatLines object by
    /// working out where the line should belong in the line array and
    /// an element to say whether we should look at the client or
    /// host line
    /// </summary>
    public struct MessageIdentifier
    {
        /// <summary>
        /// Fields are only assigned in the constructor, so an identifier never changes once made. A
        /// default instance reads as line 0, host side.
        /// </summary>
        private int lineIndex;
        private bool isClient;

        /// <summary>
        /// Create a message identifier
        /// </summary>
        /// <param name="lineIndex">Index to line in line collection</param>
        /// <param name="isClient">True if we refer to text sent to or from the client</param>
        public MessageIdentifier(int lineIndex, bool isClient)
        {
            // The index is stored unchecked; negative or out-of-range values are kept as given.
            this.lineIndex = lineIndex;
            // False selects the host side of the line.
            this.isClient = isClient;
        }

        /// <summary>
        /// Line index number
        /// </summary>
        public int LineIndex
        {
            get { return lineIndex; }
        }

        /// <summary>
        /// True if we're talking to the client, false if to the host
        /// </summary>
        public bool IsClient
        {
            get { return isClient; }
        }
    }
}
