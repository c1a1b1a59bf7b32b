/*
 * Loads an assembly by name and runs its entry point in this process, feeding it the given text as
 * standard input and capturing what it prints. The console streams and the current directory
 * belong to the whole process. They are therefore swapped only while ConsoleLock is held, and the
 * finally block restores them even when the entry point throws.
 */
using System;
using System.IO;
using System.Reflection;

namespace Enterprise.Tests
{
    /// <summary>Runs a console part's own entry point in a folder of its own and returns what it printed.</summary>
    static class Program
    {
        internal static readonly object ConsoleLock = new object();

        public static string Run(string assemblyName, string input = "", string workDir = null, params string[] args)
        {
            Assembly part = Assembly.Load(assemblyName);
            MethodInfo main = part.EntryPoint;
            lock (ConsoleLock)
            {
                TextWriter oldOut = Console.Out;
                TextReader oldIn = Console.In;
                string oldDir = Environment.CurrentDirectory;
                var output = new StringWriter();
                try
                {
                    Console.SetOut(output);
                    Console.SetIn(new StringReader(input));
                    if (workDir != null) Environment.CurrentDirectory = workDir;
                    // A parameterless Main gets null. Otherwise args is wrapped as the single
                    // argument, because passing it bare would make Invoke spread the array into
                    // separate arguments.
                    main.Invoke(null, main.GetParameters().Length == 0 ? null : new object[] { args });
                }
                finally
                {
                    Console.SetOut(oldOut);
                    Console.SetIn(oldIn);
                    Environment.CurrentDirectory = oldDir;
                }
                return output.ToString();
            }
        }
    }
}
