using System;
using System.Threading;
using Microsoft.VisualStudio.TestTools.UnitTesting;

namespace TestProject
{
    [TestClass]
    public class UnitTest1
    {
        public UnitTest1()
        {
        }

        Timer timer = null;

        private TestContext testContextInstance;
        /// <summary>
        ///Gets or sets the test context which provides
        ///information about and functionality for the current test run.
        ///</summary>
        public TestContext TestContext
            {
            get
                {
                return testContextInstance;
                }
            set
                {
                testContextInstance = value;
                }
            }

        [TestMethod]
        public void DisposeTest1()
            {
            var thing = new SomeThing();

            thing.Dispose();
            string b = thing.bigString.Replace(" ", "!");
            }

        [TestMethod]
        public void DisposeTest2()
            {
            var thing = new SomeThing();

            thing.Dispose();
            // Dispose frees no memory; the local still references thing, so these collections cannot
            // reclaim its string and the read below still succeeds.
            System.GC.Collect();
            System.GC.WaitForPendingFinalizers();
            System.GC.Collect();
            Thread.Sleep(1000);
            System.GC.Collect();
            System.GC.WaitForPendingFinalizers();
            System.GC.Collect();
            Thread.Sleep(1000);
            System.GC.Collect();
            System.GC.WaitForPendingFinalizers();
            System.GC.Collect();

            string b = thing.bigString.Replace(" ", "!");
            }

        void callback(object state)
            {
            string b = ((SomeThing)state).bigString.Replace(" ", "!");

            // Uses the shared field, so a later test that reassigns timer would make this dispose
            // the wrong one.
            timer.Dispose();
            }

        [TestMethod]
        public void DisposeTest3()
            {
            var thing = new SomeThing();

            // Due time 35000 ms with an infinite period fires the callback once; the SomeThing
            // passed as state stays reachable through the timer until then.
            timer = new System.Threading.Timer(
                callback,
                thing, 35000, Timeout.Infinite);

            thing.Dispose();

            System.GC.Collect();
            System.GC.WaitForPendingFinalizers();
            System.GC.Collect();
            Thread.Sleep(1000);
            System.GC.Collect();
            System.GC.WaitForPendingFinalizers();
            System.GC.Collect();
            Thread.Sleep(1000);
            System.GC.Collect();
            System.GC.WaitForPendingFinalizers();
            System.GC.Collect();

            // Blocks the test thread with no timeout, so this test never finishes by itself; the
            // timer callback runs on a pool thread and cannot end it.
            Thread.Sleep(Timeout.Infinite);
            }

        [TestMethod]
        public void DisposeTest4()
            {
            SomeThing thing = null;
            // The using block calls Dispose on exit but leaves thing assigned, so bigString is still
            // readable afterwards.
            using (thing = new SomeThing())
                {
                }
            string b = thing.bigString.Replace(" ", "!");
            }

        public class SomeThing : IDisposable
            {
            string some;

            public string bigString
                {
                get
                    {
                    return some;
                    }
                set
                    {
                    some = value;
                    }
                }

            public SomeThing()
                {
                // 1048576 chars make a 2 MB string, large enough to land on the large object heap.
                bigString = new string(' ', 1048576);
                }

            public void Dispose()
                {
                // Don't have any unmanaged things to dispose.
                }
            }
        }
    }
