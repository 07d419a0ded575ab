using System.Threading;

namespace IXRARIX.BaseDesigner.EntityManager
{
    public class IDManager
    {
        private int seedID;

        public IDManager(int seed)
        {
            seedID = seed;
        }

        /// <summary>
        /// This adds highestID to the current seed rather than replacing it.
        /// </summary>
        private void SetIDSeed(int highestID)
        {
            Interlocked.Add(ref seedID, highestID );
        }

        // All acquired ID's must be globally unique. Entities either inherit or are assigned ID's from a single IDManager
        public int GetNewID()
        {
            // The increment is atomic, so IDs stay unique across threads. The first ID returned is
            // seed + 1.
            return Interlocked.Increment(ref seedID);
        }
    }
}
