/*
 * Builds a plain-text device report line by line in a StringBuilder: first basic environment
 * values, then installed RAM read through WMI, then any extra caller text after a blank line. Each
 * group sits in its own try, so a failure adds an error line and the rest still runs. The builder
 * is never cleared, so calling AddLogEntries twice on one instance repeats every line;
 * ApplicationState uses a fresh instance for each session start.
 */
using System;
using IXRARIX.CloudServices.VisualServices;
using System.Text;
using System.Management;
using Microsoft.Win32;

namespace IXRARIX.CloudServices
{
    public class DeviceInfoLog
    {
        #region Private Properties

        private StringBuilder logStringBuilder = new StringBuilder();

        #endregion

        #region Public Methods

        public string AddLogEntries(string otherLogentries)
        {

            try
            {
                AddDeviceInfoLog("OS", Environment.OSVersion.ToString());
                AddDeviceInfoLog(".NET", Environment.Version.ToString()); //clr version 
                // A missing variable yields null, which still picks the string overload and writes
                // a bare "Procsessor : " line.
                AddDeviceInfoLog("Procsessor", Environment.GetEnvironmentVariable("PROCESSOR_IDENTIFIER"));
                AddDeviceInfoLog("64 Bit", Environment.Is64BitOperatingSystem.ToString());
                AddDeviceInfoLog("Processor Core Count", Environment.ProcessorCount.ToString());
                AddDeviceInfoLog("System Page Size (MB)", Environment.SystemPageSize.ToString());
            }
            catch (Exception ex)
            {
                AddDeviceInfoLog("Error getting basic Info", ex.Message);
            }
            try
            {
                ManagementObjectSearcher Search = new ManagementObjectSearcher("SELECT TotalPhysicalMemory FROM Win32_ComputerSystem");
                foreach (ManagementObject computerSystem in Search.Get())
                {
                    // TotalPhysicalMemory is read as bytes and converted to kilobytes. For example, 16777216 KB gives 16384 MB
                    // and 16 GB, with integer division dropping remainders. One line is written
                    // per computer system returned.
                    UInt64 sizeInKilobytes = Convert.ToUInt64(computerSystem.Properties["TotalPhysicalMemory"].Value) / 1024;
                    UInt64 sizeInMB = sizeInKilobytes / 1024;
                    UInt64 sizeInGB = sizeInMB/1024;
                    // Writes all three sizes to the console, but only the MB figure goes into the
                    // log.
                    Console.WriteLine(
                        "Size in KB: {0}, Size in MB: {1}, Size in GB: {2}",
                        sizeInKilobytes, sizeInMB, sizeInGB);

                    AddDeviceInfoLog("Installed RAM (MB)", sizeInMB.ToString());
                }
            }
            catch (Exception ex)
            {
                AddDeviceInfoLog("Error getting RAM Info", ex.Message);
            }

            if (!String.IsNullOrEmpty(otherLogentries))
            {
                AddDeviceInfoLineBreak();
                // Appended as is, with no line ending after it.
                logStringBuilder.Append(otherLogentries);
                
            }
          return logStringBuilder.ToString();
        }
        

        public void AddDeviceInfoLog(string value)
        {
            logStringBuilder.AppendLine(value);
        }

        public void AddDeviceInfoLog(string name, string value )
        {
            // Writes "name : value", e.g. "64 Bit : True"; a null value still produces the line,
            // with nothing after the colon.
            string newLine = String.Format("{0} : {1}", name, value);
            logStringBuilder.AppendLine(newLine);
        }

        public void AddDeviceInfoLog(string name, Object value)
        {
            // Unlike the string overload, a null value adds no line at all.
            if (value != null)
            {
                string newLine = String.Format("{0} : {1}", name, value.ToString());
                logStringBuilder.AppendLine(newLine);
            }
        }

        public void AddDeviceInfoLineBreak()
        {
            logStringBuilder.AppendLine("");
        }

        #endregion

    }
}
