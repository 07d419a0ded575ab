/*
 * Counts the running desktop instances of the application, which the license client uses to decide
 * whether it is alone. It scans every process that has a main window and matches on process name
 * and executable path.
 */
using System;
using System.Diagnostics;
using System.Xml.Serialization;
using LT_Cloud_Base;

namespace LT_Cloud_Client29
{
    class VisualInstances
    {
        //query the system to find # of Visual instances currently running and return that value
        public int GetInstanceCount()
        {
            int iCount = 0;
            try
            {
                Process[] processes;
                processes = Process.GetProcesses();
                foreach (Process p in processes)
                {
                    // Skips processes without a main window, such as services and background
                    // helpers.
                    if (p.MainWindowHandle.ToInt32() != 0)
                    {
                        if (p.ProcessName == "VisualMain")
                        {
                            if (p.MainModule.FileName.Contains("Visual 201"))
                            {
                                iCount++;
                            }
                        }
                    }

                }
            }
            catch (Exception)
            {
                // Any failure, such as being denied access to another process's module, counts as
                // one instance.
                return 1;
            }

            return iCount;
        }
    }
}
