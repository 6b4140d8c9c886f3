/*
 * Reads every memory location from a connected meter and lets the user save it as a CSV file.
 * Tester talks to the meter, and each step stops the run once a call returns -1, which Tester
 * gives after it has already shown the error. FetchMemData_2 fills MemData, and SaveKIData then
 * writes it.
 */
using System;
using System.Windows.Forms;  // for MessageBox(), open/save dialog

namespace LanraRia
{
    class SaveCsvMain
    {
        [STAThread]
        static void Main(string[] args)
        {
            // on clicking  Save Csv File option to save data, on every 2000 or 3000 Meter 
            int iSeries;
            int MemCnt = -1;
            int  localSerialNo = 0;
            int mt;
            short result = -1;
            Tester tester = new Tester();
            SaveKIData saveKIData = new SaveKIData();
            String[,] MemData=null;

            // Only a positive result goes on; 0 gets the not-found message below, and -1 ends the
            // run with no further message.
            result = tester.FindMeter();
            if (result > 0)
            {
            iSeries = tester.KISeries();
            if (iSeries == -1)
            {
                return;
            }
            localSerialNo = (int)tester.LocalSerialNo(true);

            if (localSerialNo == -1)
            {
                return;
            }

                    MemCnt = tester.MemCount();
                    if ( MemCnt > 0)
                    {
                        // FetchMemData_2 and DoSaveToFile use only rows 0 to MemCnt-1, one per
                        // location; 34 columns is the width of the non-2000 CSV layout.
                        MemData = new string[MemCnt * 4, 34];
                        mt = tester.FetchMemData_2(iSeries, MemCnt, MemData);
                        if (mt == -1)
                            return;
                        saveKIData.SaveDataLog(iSeries, localSerialNo, MemCnt, MemData);
                    }
                    else
                    {
                        if (MemCnt == 0)
                            MessageBox.Show("No memory data in the connected meter.");
                    }
            }
            else
            {
            if (result == 0)
                MessageBox.Show("Save Csv cannot find connected meter.");
            }
        }
    }
}    
