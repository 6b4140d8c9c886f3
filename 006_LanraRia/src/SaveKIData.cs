/*
 * Asks the user for a target path, writes the meter's memory table to it as CSV, then reopens the
 * same file through SecureData to append a check line. SaveDataLog owns the FileStream and closes
 * it before SecureData reads the file by name, so the check covers the finished CSV. DoSaveToFile
 * picks one of two header and column layouts by series, and WriteToStream emits each string byte
 * by byte. Write errors are shown at each layer and rethrown upward.
 */
using System;
using System.IO;  			 // for file streams
using System.Windows.Forms;  // for MessageBox(), open/save dialog

public class SaveKIData
{
    public void SaveDataLog(int iSeries, int iMeterNo, int MemCnt, string[,] MemData)
    {
        SecureData sd = new SecureData();
        FileStream fout;
        SaveFileDialog sdlg = new SaveFileDialog();
        string filename;

        sdlg.Filter = "Comma separated Values (*.csv)|*.csv";
        sdlg.FilterIndex = 1;
        sdlg.Title = "Save Memory Data to a File";

        // Cancelling or closing the dialog ends the save with no file created.
        if (sdlg.ShowDialog() != DialogResult.OK)
            return; // cancelled save

        filename = sdlg.FileName;
        try
        {
            fout = new FileStream(filename, FileMode.Create);
        }
        catch(IOException e)
        {
            // A failure to create the file is written to the console only, with no message box.
            Console.WriteLine("Error Opening Output File.\n" + e.Message);
            return;
        }
        try
        {
            // fout is closed even if a write throws, and then SaveAuthenticFile is not run.
            using (fout)
                DoSaveToFile(fout,iSeries,iMeterNo,MemCnt,MemData);
        }
        catch (IOException e)
        {
            MessageBox.Show("Error: Could not write memory data to the file.\n" + e.Message);
            return;
        }
        try
        {
            // SecureData works on the file by name, reading and rewriting it whole, so it must run
            // after the using block above has closed fout.
            sd.SaveAuthenticFile(filename);
        }
        catch (IOException e)
        {
            MessageBox.Show("Error: Could not set secure protection for the file.\n" + e.Message);
        }
    }

    /// <summary>
    /// Writes a title line with the serial number, a blank line and a column header, then one line
    /// per memory location from rows 0 to MemCnt-1 of MemData. Null cells join as empty strings, so
    /// unfilled readings show up as empty fields.
    /// </summary>
    private void DoSaveToFile(FileStream fout, int iSeries, int iMeterNo, int MemCnt, string[,] MemData)
    {
        int row_i;
        String str="";
        string rowstring="";

        try
        {
            // Series 2000 uses the 22-column layout in the else branch; any other value uses 34
            // columns: six fixed fields, then seven per wavelength.
            if (iSeries != 2000)
            {
                str = "Save csv output from KI Meter. SN: " + Convert.ToString(iMeterNo) + "     Time in 24h format.  Wavelengths in nm.  Optical Power values in dBm.\r\n\r\n";
                WriteToStream(fout, str);
                str = "Mem, Date, Time, ID_Tag, RemSN, Length, Wl1, Pwr1, Ref1, Orl1, RemPwr1, RemRef1, RemOrl1, Wl2, Pwr2, Ref2, Orl2, RemPwr2, RemRef2, RemOrl2, Wl3, Pwr3, Ref3, Orl3, RemPwr3, RemRef3, RemOrl3, Wl4, Pwr4, Ref4, Orl4, RemPwr4, RemRef4, RemOrl4\r\n";
                WriteToStream(fout, str);


                for (row_i = 0; row_i < MemCnt; row_i++)
                {
                    // rowstring holds the 0-based index of the row being written, one less than
                    // the Mem value the _2 fill methods store; it stays empty while the headers
                    // are written.
                    rowstring = Convert.ToString(row_i);
                    str = MemData[row_i, 0] + "," + MemData[row_i, 1] + "," + MemData[row_i, 2] + "," + MemData[row_i, 3]+ "," + MemData[row_i, 4]+ "," + 
                    MemData[row_i, 5] + "," + MemData[row_i, 6] + "," + MemData[row_i, 7] + "," + MemData[row_i, 8] + "," + 
                    MemData[row_i, 9] + "," + MemData[row_i, 10] + "," + MemData[row_i, 11] + "," + MemData[row_i, 12] + "," + MemData[row_i, 13] + "," + 
                    MemData[row_i, 14] + "," + MemData[row_i, 15] + "," + MemData[row_i, 16] + "," + MemData[row_i, 17] + "," + MemData[row_i, 18] + "," + 
                    MemData[row_i, 19] + "," + MemData[row_i, 20] + "," + MemData[row_i, 21] + "," + MemData[row_i, 22] + "," + MemData[row_i, 23] + "," + 
                    MemData[row_i, 24] + "," + MemData[row_i, 25] + "," + MemData[row_i, 26] + "," + MemData[row_i, 27] + "," + MemData[row_i, 28] + "," + 
                    MemData[row_i, 29] + "," + MemData[row_i, 30] + "," + MemData[row_i, 31] + "," + MemData[row_i, 32] + "," + MemData[row_i, 33] + "\r\n";
                    WriteToStream(fout, str);
                }
            }
            else
            {
                str = "Save csv output from KI2X00. SN: " + Convert.ToString(iMeterNo) + "     Time in 24h format.  Wavelengths in nm.  Optical Power values in dBm.\r\n\r\n";
                WriteToStream(fout, str);
                str = "Mem, Date, Time, Type, ID_Tag, RemSN, Wl1, Pwr1, Ref1, Nom1, Wl2, Pwr2, Ref2, Nom2, Wl3, Pwr3, Ref3, Nom3, Wl4, Pwr4, Ref4, Nom4\r\n";
                WriteToStream(fout, str);

                for (row_i = 0; row_i < MemCnt; row_i++)
                {
                    rowstring = Convert.ToString(row_i);
                    // Columns 0 to 21 match the 22 header names; the trailing ",," gives each data
                    // line two extra empty fields.
                    str = MemData[row_i, 0] + "," + MemData[row_i, 1] + "," + MemData[row_i, 2] + "," + MemData[row_i, 3]+ "," + MemData[row_i, 4]+ "," + 
                    MemData[row_i, 5] + "," + MemData[row_i, 6] + "," + MemData[row_i, 7] + "," + MemData[row_i, 8] + "," + 
                    MemData[row_i, 9] + "," + MemData[row_i, 10] + "," + MemData[row_i, 11] + "," + MemData[row_i, 12] + "," + MemData[row_i, 13] + "," + 
                    MemData[row_i, 14] + "," + MemData[row_i, 15] + "," + MemData[row_i, 16] + "," + MemData[row_i, 17] + "," + MemData[row_i, 18] + "," + 
                    MemData[row_i, 19] + "," + MemData[row_i, 20] + "," + MemData[row_i, 21] + ",,\r\n";
                    WriteToStream(fout, str);
                }
            }
        }
        catch (IOException e)
        {
            // WriteToStream has already shown its own message before rethrowing, so one failed
            // write brings up that box, this one, and then SaveDataLog's.
            MessageBox.Show("Error: Failed to write memory data row " + rowstring + " to the file.\n" + e.Message);
            throw (e);
        }
    }

    /// <summary>
    /// Casts each char straight to a byte, so characters above 255 keep only their low eight bits;
    /// the stream is flushed once per call, after the whole string.
    /// </summary>
    public static void WriteToStream(System.IO.Stream strm, String text)
    {
        try
        {
            foreach (var token in text)
            {
                strm.WriteByte((byte)token);
            }
            strm.Flush();
        }
        catch (IOException e)
        {
            MessageBox.Show("Error: WriteToStream Failed.\n" + e.Message);
            throw;
        }
    }
}
