/*
 * Runs external commands with redirected output and reports the process's memory use. Execute and
 * ExecuteAsync start the command without the shell, read standard error asynchronously while
 * reading standard output to the end, and then wait for exit. Any exception is recorded in a
 * ProcessHelperResult instead of being thrown. Memory is taken as the current process's private
 * bytes, divided by a factor from the table.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Threading.Tasks;

namespace braraVio.Common.Diagnostics
{
    public static class ProcessHelper
    {
        #region Fields

        private static readonly log4net.ILog _logger = LoggerExtensions.Logger(typeof(ProcessHelper));

        /// <summary>
        /// These are the divisors per unit: binary units are powers of 2 (KiB 1024) and decimal
        /// units are powers of 10 (KB 1000). The dictionary is public and mutable, and a factor
        /// missing from it makes GetCurrentMemorySize64 throw KeyNotFoundException.
        /// </summary>
        public static IDictionary<MemorySizeFactor, double> DimensionFactors = new Dictionary<MemorySizeFactor, double>
        {
            { MemorySizeFactor.B, 1.0 },
            { MemorySizeFactor.Byte, 1.0 },
            { MemorySizeFactor.KiB, Math.Pow(2, 10) },
            { MemorySizeFactor.KB, 1E+3 },
            { MemorySizeFactor.MiB, Math.Pow(2, 20) },
            { MemorySizeFactor.MB, 1E+6 },
            { MemorySizeFactor.GiB, Math.Pow(2, 30) },
            { MemorySizeFactor.GB, 1E+9 },
            { MemorySizeFactor.TiB, Math.Pow(2, 40) },
            { MemorySizeFactor.TB, 1E+12 },
            { MemorySizeFactor.PiB, Math.Pow(2, 50) },
            { MemorySizeFactor.PB, 1E+15 },
            { MemorySizeFactor.EiB, Math.Pow(2, 60) },
            { MemorySizeFactor.EB, 1E+18 },
            { MemorySizeFactor.ZiB, Math.Pow(2, 70) },
            { MemorySizeFactor.YiB, Math.Pow(2, 80) }
        };

        #endregion

        #region Properties

        public static long CurrentMemorySize64
        {
            get
            {
                // Each read takes and disposes a fresh Process snapshot, so the value is current
                // at the time of the call.
                using var current = Process.GetCurrentProcess();
                return current.PrivateMemorySize64;
            }
        }

        #endregion

        #region Methods

        /// <summary>
        /// waitTimeout is in milliseconds, and zero or a negative value waits without limit. The
        /// out result is always assigned, even when Start throws, for example for an executable
        /// that can't be found.
        /// </summary>
        public static void Execute(string command, string args, out ProcessHelperResult result, int waitTimeout = 0)
        {
            result = new ProcessHelperResult();
            try
            {
                var process = new Process
                {
                    StartInfo =
                        {
                            FileName = command, Arguments = args,
                            UseShellExecute = false,
                            RedirectStandardOutput = true,
                            RedirectStandardError = true
                        }
                };

                process.Start();
                // Draining stderr concurrently stops a child that fills its error pipe from
                // blocking while stdout is being read to the end.
                var errorTask = process.StandardError.ReadToEndAsync();
                result.StandardOutput = process.StandardOutput.ReadToEnd();
                result.ErrorOutput = errorTask.GetAwaiter().GetResult();
                // The timeout covers only the wait after both streams ended, because ReadToEnd
                // already blocks until the child closes stdout. A timeout marks the result
                // faulted, leaves ExceptionMessage null, and doesn't stop the child.
                if (waitTimeout > 0)
                {
                    result.IsFaulted = !process.WaitForExit(waitTimeout);
                }
                else
                {
                    process.WaitForExit();
                }
            }
            catch (Exception e)
            {
                _logger.Error(e, "FAILED executing a system command '{0}'!", command);
                result.ExceptionMessage = e.Message;
                result.ExceptionTypename = e.GetType().AssemblyQualifiedName;
                result.IsFaulted = true;
            }
        }

        /// <summary>
        /// This follows the same steps as Execute with no timeout, run on a thread-pool thread.
        /// Failures come back inside the result rather than faulting the task.
        /// </summary>
        public static async Task<ProcessHelperResult> ExecuteAsync(string command, string args)
        {
            var res = new ProcessHelperResult();

            return await Task.Run(() =>
            {
                try
                {
                    var process = new Process
                    {
                        StartInfo =
                        {
                            FileName = command, Arguments = args,
                            UseShellExecute = false,
                            RedirectStandardOutput = true,
                            RedirectStandardError = true
                        }
                    };

                    process.Start();
                    var errorTask = process.StandardError.ReadToEndAsync();
                    res.StandardOutput = process.StandardOutput.ReadToEnd();
                    res.ErrorOutput = errorTask.GetAwaiter().GetResult();
                    process.WaitForExit();
                }
                catch (Exception e)
                {
                    _logger.Error(e, "FAILED executing a system command '{0}'!", command);
                    res.ExceptionMessage = e.Message;
                    res.ExceptionTypename = e.GetType().AssemblyQualifiedName;
                    res.IsFaulted = true;
                }

                return res;
            });
        }

        public static double GetCurrentMemorySize64(MemorySizeFactor factor)
        {
            // The result is rounded to two decimals. For example, 3,145,728 private bytes give 3
            // for MiB and 3.15 for MB.
            return Math.Round(CurrentMemorySize64 / DimensionFactors[factor], 2);
        }

        #endregion
    }

    public sealed class ProcessHelperResult
    {
        #region Properties

        public string ErrorOutput { get; set; }

        public string StandardOutput { get; set; }

        public string ExceptionMessage { get; set; }

        public string ExceptionTypename { get; set; }

        /// <summary>
        /// True when an exception was caught, or when Execute's timed wait ran out.
        /// </summary>
        public bool IsFaulted { get; set; }

        #endregion
    }
}
