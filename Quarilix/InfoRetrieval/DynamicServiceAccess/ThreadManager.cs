/*
 * Keeps an ordered list of threads built from delegates, starts them in the order they were added,
 * and lets callers join or poll one by its list position, or join them all. Threads are only
 * started by StartAllThreads.
 */
using System;
using System.Threading;
using System.Collections;

namespace Quarilix.InfoRetrieval.DynamicServiceAccess
{
/// <summary>
/// ThreadManager manages a number of threads for the DynamicServiceAccess classes.
/// </summary>
public class ThreadManager
{
    ArrayList m_list;

    public ThreadManager() {m_list = new ArrayList();}

    public bool AddThread(ThreadStart startWith)
    {
        Thread thread = new Thread(startWith);
        // ArrayList.Add returns the new element's index, which is never negative, so this returns
        // true.
        if(m_list.Add(thread) >= 0) return true;
        else return false;
    }

    public void StartAllThreads()
    {
        foreach(Thread thread in m_list)
        {
            thread.Start();
            // Each start is followed by a 5 ms pause, so starting four threads takes at least 20
            // ms.
            Thread.Sleep(5);
        }
    }

    public void WaitForThread(int index)
    {
        // index + 1 > Count means index >= Count, so an out-of-range index returns at once without
        // waiting.
        if(index < 0 || index + 1 > m_list.Count) return;
        Thread t = (Thread)m_list[index];
        t.Join();
    }

    public void WaitForAllThreads()
    {
        foreach(Thread thread in m_list)
            thread.Join();
    }

    public bool IsThreadRunning(int index)
    {
        if(index < 0 || index + 1 > m_list.Count) return false;
        Thread t = (Thread)m_list[index];
        return t.IsAlive;
    }
}

}
