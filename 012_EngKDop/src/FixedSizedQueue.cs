/*
 * Keeps only the newest Limit items: Enqueue adds to a concurrent queue, then under a lock drops
 * the oldest items while the count exceeds Limit.
 */
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;

namespace Eng_KDop
{
    public class FixedSizedQueue<T>
    {
        ConcurrentQueue<T> q = new ConcurrentQueue<T>();
        private object lockObject = new object();

        public int Limit { get; set; }
        /// <summary>
        /// Limit starts at 0, so until it is set, each Enqueue leaves the queue empty.
        /// </summary>
        public void Enqueue(T obj)
        {
            q.Enqueue(obj);
            lock (lockObject)
            {
                T overflow;
                while (q.Count > Limit && q.TryDequeue(out overflow)) ;
            }
        }
        public List<T> ToList()
        {
            return q.ToList();
            
        }

        public int Count()
        {
            return q.Count;
        }
    }
}
