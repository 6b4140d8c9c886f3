/*
 * Exports the memory cells stored on a connected meter to a CSV file the user picks. Main tries to
 * register the "Kits" event-log source, ignoring any failure, and then runs DataDump. DataDump
 * finds the meter, shows a save dialog, writes a header row and hands each memory location to
 * FillCell, which writes one row per stored wavelength. Exceptions in DataDump pass through
 * Filter, which sends a fault report before the empty catch swallows them. frm_MeterScan, hooked
 * to a dialog's MeterScan event through frmDlg, reads each device's wavelength.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using LanreLix;
using kits = LanreLix.kits;
using LorraTra = WelsaNix;

namespace NorreRia
{
    public class NorreRia
    {
        [DllImport("dbghelp.dll", EntryPoint = "GetExceptionInformation")]
        public static extern IntPtr GetExceptionInformation();

        /// <summary>
        /// Filter calls this with the current exception pointers and mode 0.
        /// </summary>
        [DllImport("faultrep.dll", EntryPoint = "ReportFault")]
        public static extern int ReportFault(IntPtr lpPep, int dwMode = 0);

        private static LorraTra.frmDlgNew _frmDlg;

        /// <summary>
        /// The setter detaches the handler from the old form before attaching it to the new one, so
        /// assigning the same form twice still leaves exactly one subscription; Synchronized on a
        /// static accessor locks on the type.
        /// </summary>
        private static LorraTra.frmDlgNew frmDlg
        {
            get
            {
                return _frmDlg;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                if (_frmDlg != null)
                {
                    _frmDlg.MeterScan -= frm_MeterScan;
                }
                _frmDlg = value;
                if (_frmDlg != null)
                {
                    _frmDlg.MeterScan += frm_MeterScan;
                }
            }
        }

        /// <summary>
        /// This runs as an exception filter, before the stack unwinds, so GetExceptionPointers
        /// still refers to the live exception; returning true lets the catch block always take it.
        /// </summary>
        private static bool Filter()
        {
            ReportFault(Marshal.GetExceptionPointers(), 0);

            return true;
        }

        [STAThread]
        public static void Main()
        {
            InvalidProgramException memFail;
            // Checking or creating an event source can throw without sufficient rights; every
            // exception is swallowed so the export still runs.
            try
            {
                if (!System.Diagnostics.EventLog.SourceExists("Kits"))
                {
                    System.Diagnostics.EventLog.CreateEventSource("Kits", "Application");
                }
            }
            catch (System.Security.SecurityException)
            {
            }
            catch (Exception)
            {
            }

            memFail = new InvalidProgramException();
            DataDump(memFail.Message + " Microsoft Excel");
        }

        private static void frm_MeterScan()
        {
            kits.netMeter localMeter = null;
            if (localMeter == null)
            {
                localMeter = new kits.netMeter();
            }
            // A positive result means a meter was found; otherwise the system text for Win32 error
            // 1167 is shown in an OK-only box.
            int iRet = localMeter.FindMeter();
            int[] wv;

            if (iRet > 0)
            {
                // One slot per device. Math.Round rounds halves to even, so a wavelength of 1550.5
                // is stored as 1550.
                wv = (int[])Array.CreateInstance(typeof(int), localMeter.DeviceCount());
                for (int i = 0; i <= localMeter.DeviceCount() - 1; i++)
                {
                    wv[i] = (int)Math.Round(localMeter.DeviceWavelength((byte)i));
                }
            }
            else
            {
                Win32Exception ew = new Win32Exception(1167);
                Interaction.MsgBox(ew.Message, MsgBoxStyle.OkOnly);
            }

            // Unlink runs on both the found and not-found paths.
            localMeter.Unlink();
        }

        private static void DataDump(string sMsg)
        {
            SaveFileDialog exportFiles;
            StreamWriter fs;
            int m;
            int k;
            kits.netMeter localMeter = null;

            try
            {
                if (localMeter == null)
                {
                    localMeter = new kits.netMeter();
                }

                netMemCell mem;
                int rawMemSize;

                int iRet = localMeter.FindMeter();
                if (iRet > 0)
                {
                    exportFiles = new SaveFileDialog();
                    exportFiles.Filter = "Comma Separated Values (*.csv)|*.csv";

                    if (exportFiles.ShowDialog() == DialogResult.OK)
                    {
                        fs = File.CreateText(exportFiles.FileName);
                        fs.WriteLine("Fiber, Lambda, Reading, Ref, ORL, Remote Reading, Remote Ref, Remote ORL, Remote S/N");
                        // MemCount is converted to float and rounded to int; a count of 0 skips
                        // the loop and writes only the header.
                        rawMemSize = (int)Math.Round(Convert.ToSingle(localMeter.MemCount()));
                        k = 1;
                        // m is one-based because it becomes the Fiber column, while MemLoc takes a
                        // zero-based index, hence m - 1.
                        for (m = 1; m <= rawMemSize; m++)
                        {
                            mem = localMeter.MemLoc(m - 1);
                            // k adds up the rows written: starting at 1, cells with 2 and 3
                            // wavelengths make it 1 + 2 + 3 = 6.
                            k = FillCell(k, m, mem, fs);
                        }

                        exportFiles.Dispose();
                        fs.Close();
                    }
                }
                else
                {
                    Win32Exception ew = new Win32Exception(1167);
                    Interaction.MsgBox(ew.Message, MsgBoxStyle.OkOnly);
                }

                localMeter.Unlink();
            }
            catch (Exception) when (Filter())
            {
            }
        }

        /// <summary>
        /// Writes count rows for one cell, each with nine fields matching the header, and returns k
        /// + count.
        /// </summary>
        private static int FillCell(int k, int m, netMemCell mem, StreamWriter fs)
        {
            int length;

            int type = 0;
            int count = 0;

            type = mem.GetMemType();
            count = mem.GetCount();

            for (length = 1; length <= count; length++)
            {
                fs.Write(m + ",");
                // Wavelength index length - 1 is zero-based; the value is written with an "nm"
                // suffix in the Lambda column.
                double wavelength = mem.GetWavelength((byte)(length - 1));
                fs.Write(Conversions.ToString(wavelength) + "nm,");

                // Type code 6 fills all seven value columns; the remote serial number is converted
                // to double before writing.
                if (type == 6)
                {
                    double rValue;
                    rValue = mem.GetLocalPowerReading((byte)(length - 1));
                    fs.Write(Conversions.ToString(rValue) + ",");
                    rValue = mem.GetLocalReference((byte)(length - 1));
                    fs.Write(Conversions.ToString(rValue) + ",");
                    rValue = mem.GetLocalReturnLoss((byte)(length - 1));
                    fs.Write(Conversions.ToString(rValue) + ",");
                    rValue = mem.GetRemotePowerReading((byte)(length - 1));
                    fs.Write(Conversions.ToString(rValue) + ",");
                    rValue = mem.GetRemoteReference((byte)(length - 1));
                    fs.Write(Conversions.ToString(rValue) + ",");
                    rValue = mem.GetRemoteReturnLoss((byte)(length - 1));
                    fs.Write(Conversions.ToString(rValue) + ",");
                    rValue = Convert.ToDouble(mem.GetRemoteSerialNo());
                    fs.WriteLine(Conversions.ToString(rValue));
                }
                else if (type == 3)
                {
                    double rValue;
                    rValue = mem.GetLocalReturnLoss((byte)(length - 1));
                    // The two leading commas leave Reading and Ref empty so the value lands under
                    // ORL; four more commas blank the remote columns.
                    fs.WriteLine(",," + Conversions.ToString(rValue) + ",,,,");
                }
                else
                {
                    double rValue;
                    rValue = mem.GetLocalPowerReading((byte)(length - 1));
                    fs.Write(Conversions.ToString(rValue) + ",");
                    rValue = mem.GetLocalReference((byte)(length - 1));
                    // Five trailing commas leave ORL and all four remote columns empty.
                    fs.WriteLine(Conversions.ToString(rValue) + ",,,,,");
                }
            }

            return k + count;
        }
    }
}
