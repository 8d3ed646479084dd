/*
 * Runs the command-line utility: it sets up one logger shared by three logger managers, turns the
 * arguments into a processor, starts it and closes the logger. A failure while setting up or
 * closing the logger is printed to the console and the run goes on. Exceptions from parsing or
 * processing are logged and not rethrown.
 */
using System;
using FenviNor.Log;

namespace CaptureAndConvertUtility
{
    class Driver
    {
        static void Main(string[] args)
        {
            // Registered before anything else, so exceptions that nothing below catches, such as
            // ones on other threads, still reach the console.
            AppDomain.CurrentDomain.UnhandledException += 
                new UnhandledExceptionEventHandler(CurrentDomain_UnhandledException);
            CvCommandAnalyzer ca = null;

                     
            try
            {
                try
                {
                    new CvLog();
                    new ElvaRia.Upload.Components.CvLog();
                    new FenviNor.CvLog();

                    LoggerManager<CvLogger>.InitializeLogger();
                    // The other two managers get the instance that InitializeLogger just created,
                    // so all three write to one log.
                    LoggerManager<ElvaRia.Upload.Components.CvLogger>.Logger = LoggerManager<CvLogger>.Logger;
                    LoggerManager<FenviNor.CvLogger>.Logger = LoggerManager<CvLogger>.Logger;
                }
                catch (Exception x2)
                {
                    Console.WriteLine(x2.ToString());
                }

                ca = new CvCommandAnalyzer(args);

                // The using block disposes the processor after Start returns, and a null processor
                // is simply skipped.
                using (ElvaRia.Upload.Components.Controller.IProcedureController pc = ca.GetProcessor())
                {
                    if (pc != null)
                    {
                        pc.Start(null);
                    }
                }

                try
                {
                    // The logger is closed only on the normal path, so the catch below can still
                    // log through it.
                    LoggerManager<CvLogger>.CloseLogger();
                }
                catch (Exception x2)
                {
                    Console.WriteLine(x2.ToString());
                }
            }
            catch (Exception x)
            {                
                LoggerManager<CvLogger>.RecordMessage(x, null, "{77F4383B-A4F0-4ce5-A2A1-80A94B539D17}");
                
            }            
        }

        /// <summary>
        /// The empty catch keeps a failure while printing, such as in ToString, from raising a
        /// second exception out of the handler.
        /// </summary>
        static void CurrentDomain_UnhandledException(object sender, UnhandledExceptionEventArgs e)
        {
            try
            {
                Console.WriteLine(e.ExceptionObject.ToString());
            }
            catch
            {
            }
        }
    }
}
