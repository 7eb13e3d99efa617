/*
 * Disposable class whose instances each carry a large string of spaces.
 */
using System;

namespace TestProject
{
    public class SomeThing: IDisposable
    {
        /// <summary>
        /// Holds 1,048,576 characters, about 2 MB as UTF-16.
        /// </summary>
        public string bigString = new string(' ', 1 * 1024 * 1024);
        public void Dispose()
        {
        }
    }
}
