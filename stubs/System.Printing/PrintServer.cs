// Stand-in for Windows' System.Printing (the print queues of WPF's printing stack), which Mono
// does not have. It holds only what EZWeb.GodexPrinter.getjobcount calls, handed on to CUPS: the
// print queues are the CUPS destinations, and a queue's jobs are its jobs not yet finished.
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace System.Printing
{
    public abstract class PrintSystemObject : IDisposable
    {
        public void Dispose() { }
    }

    public abstract class PrintSystemObjects : IDisposable
    {
        public void Dispose() { }
    }

    public class PrintServer : PrintSystemObject
    {
        [StructLayout(LayoutKind.Sequential)]
        struct cups_dest_t
        {
            public IntPtr name, instance;
            public int is_default, num_options;
            public IntPtr options;
        }

        [DllImport("libcups")]
        static extern int cupsGetDests(out IntPtr dests);

        [DllImport("libcups")]
        static extern void cupsFreeDests(int num_dests, IntPtr dests);

        public PrintQueueCollection GetPrintQueues()
        {
            var queues = new List<PrintQueue>();
            int count = cupsGetDests(out IntPtr dests);
            for (int i = 0; i < count; i++)
            {
                var dest = Marshal.PtrToStructure<cups_dest_t>(dests + i * Marshal.SizeOf<cups_dest_t>());
                // Instances (lpoptions' NAME/INSTANCE) are option sets of the same queue.
                if (dest.instance == IntPtr.Zero)
                    queues.Add(new PrintQueue(Marshal.PtrToStringAnsi(dest.name)));
            }
            cupsFreeDests(count, dests);
            return new PrintQueueCollection(queues);
        }
    }

    public class PrintQueueCollection : PrintSystemObjects
    {
        readonly List<PrintQueue> queues;

        internal PrintQueueCollection(List<PrintQueue> queues)
        {
            this.queues = queues;
        }

        public IEnumerator<PrintQueue> GetEnumerator()
        {
            return queues.GetEnumerator();
        }
    }

    public class PrintQueue : PrintSystemObject
    {
        const int CUPS_WHICHJOBS_ACTIVE = 0;

        [DllImport("libcups")]
        static extern int cupsGetJobs(out IntPtr jobs, string name, int myjobs, int whichjobs);

        [DllImport("libcups")]
        static extern void cupsFreeJobs(int num_jobs, IntPtr jobs);

        internal PrintQueue(string fullName)
        {
            FullName = fullName;
        }

        public string FullName { get; }

        public int NumberOfJobs
        {
            get
            {
                int count = cupsGetJobs(out IntPtr jobs, FullName, 0, CUPS_WHICHJOBS_ACTIVE);
                if (count <= 0)
                    return 0;
                cupsFreeJobs(count, jobs);
                return count;
            }
        }
    }
}
