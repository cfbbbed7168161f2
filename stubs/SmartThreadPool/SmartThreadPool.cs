// Stands in for Amib.Threading's SmartThreadPool, which no registry serves: a pool of up to 25 .NET threads
// whose work item groups each run at most their concurrency of items at once.
using System;
using System.Collections.Generic;
using System.Threading;

namespace Amib.Threading
{
    public delegate object WorkItemCallback(object state);

    public interface IWorkItemResult
    {
        /// <summary>True once the callback has returned or thrown.</summary>
        bool IsCompleted { get; }
    }

    public interface IWorkItemsGroup
    {
        IWorkItemResult QueueWorkItem(WorkItemCallback callback, object state);
    }

    /// <summary>The error a work item's callback threw.</summary>
    public class WorkItemResultException : Exception
    {
    }

    public class SmartThreadPool
    {
        private const int MaxThreads = 25;
        private const int IdleTimeout = 60000;
        private readonly Queue<ThreadStart> queue = new Queue<ThreadStart>();
        private int threads;
        private int idle;
        private bool shutdown;

        public IWorkItemsGroup CreateWorkItemsGroup(int concurrency)
        {
            return new WorkItemsGroup(this, concurrency);
        }

        /// <summary>Drops the waiting work; the threads end when their running work does.</summary>
        public void Shutdown()
        {
            lock (queue)
            {
                shutdown = true;
                queue.Clear();
                Monitor.PulseAll(queue);
            }
        }

        internal void Enqueue(ThreadStart work)
        {
            lock (queue)
            {
                if (shutdown) { return; }
                queue.Enqueue(work);
                if (queue.Count > idle && threads < MaxThreads)
                {
                    threads++;
                    Thread thread = new Thread(Work);
                    thread.IsBackground = true;
                    thread.Start();
                }
                Monitor.Pulse(queue);
            }
        }

        private void Work()
        {
            while (true)
            {
                ThreadStart work;
                lock (queue)
                {
                    while (queue.Count == 0)
                    {
                        idle++;
                        bool woken = shutdown || Monitor.Wait(queue, IdleTimeout);
                        idle--;
                        if (queue.Count == 0 && (shutdown || !woken)) { threads--; return; }
                    }
                    work = queue.Dequeue();
                }
                work();
            }
        }

        private class WorkItemsGroup : IWorkItemsGroup
        {
            private readonly SmartThreadPool pool;
            private readonly int concurrency;
            private readonly Queue<WorkItem> items = new Queue<WorkItem>();
            private int running;

            public WorkItemsGroup(SmartThreadPool pool, int concurrency)
            {
                this.pool = pool;
                this.concurrency = concurrency;
            }

            public IWorkItemResult QueueWorkItem(WorkItemCallback callback, object state)
            {
                WorkItem item = new WorkItem(callback, state);
                lock (items)
                {
                    items.Enqueue(item);
                    if (running >= concurrency) { return item; }
                    running++;
                }
                pool.Enqueue(Run);
                return item;
            }

            /// <summary>One of the group's at most concurrency runners: it works the group's queue empty.</summary>
            private void Run()
            {
                while (true)
                {
                    WorkItem item;
                    lock (items)
                    {
                        if (items.Count == 0) { running--; return; }
                        item = items.Dequeue();
                    }
                    item.Execute();
                }
            }
        }

        private class WorkItem : IWorkItemResult
        {
            private readonly WorkItemCallback callback;
            private readonly object state;
            private volatile bool completed;

            public WorkItem(WorkItemCallback callback, object state)
            {
                this.callback = callback;
                this.state = state;
            }

            public bool IsCompleted { get { return completed; } }

            public void Execute()
            {
                // A callback's exception is dropped here. Amib.Threading keeps it and rethrows it,
                // wrapped in WorkItemResultException, when the result is asked for.
                try { callback(state); }
                catch (Exception) { }
                finally { completed = true; }
            }
        }
    }
}
