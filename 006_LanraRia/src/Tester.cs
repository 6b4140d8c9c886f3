/*
 * Wraps the meter driver object and copies a meter's memory locations into a string table for CSV
 * export. Callers link with FindMeter, query series, serial number and memory count, and then
 * fetch; all calls share the one netmeter field. The _2 fetch methods write one row per location,
 * with each reading in its own block of columns. The older FetchMemData writes one row per reading
 * and returns the next free row. The fill methods show their own error and rethrow, and the fetch
 * methods turn that into -1.
 */
using System;
using System.Windows.Forms;						// for MessageBox()
using System.IO;                                 // for file streams
using LanreLix;
using LanreLix.kits;
using kits = LanreLix.kits;

/// <summary>
/// Wraps the LanreLix meter object; every public call catches driver exceptions, shows them, and
/// returns -1 so callers only need to test for -1.
/// </summary>
public class Tester
{
    /// <summary>
    /// Created in the constructor and replaced in FindMeter only when null; every query and fill
    /// method reads it.
    /// </summary>
    netMeter netmeter;

    public Tester()
    {
        netmeter = new kits.netMeter();
    }

    public short FindMeter()
    {
        try
        {
            netmeter.Unlink();  // so it will establish a new link
            if(netmeter == null)
                netmeter = new kits.netMeter();
            // Main treats a positive return as found and 0 as not found; -1 comes from the catch
            // below.
            return netmeter.FindMeter();
        }
        catch (Exception ex)
        {
            MessageBox.Show("LanreLix exception in FindMeter.\n\n" + ex);
            return -1;
        }
    }

    public int KISeries()
    {
        try
        {
            return netmeter.KISeries();
        }
        catch (Exception ex)
        {
            MessageBox.Show("LanreLix exception in KISeries.\n\n" + ex);
            return -1;
        }
    }
	
	 public int MemCount()
    {
        try
        {
            // The count goes through Convert.ToInt16, so a value that does not fit a short throws
            // and is reported as -1.
            return Convert.ToInt16(netmeter.MemCount());
        }
        catch (Exception ex)
        {
            MessageBox.Show("LanreLix exception in MemCount.\n\n" + ex);
            return -1;
        }
    }

    public double LocalSerialNo(bool b)
    {
        try
        {
            // Returned as a double; Main casts it to int and stops on -1.
            return netmeter.LocalSerialNo(b);
        }
        catch (Exception ex)
        {
            MessageBox.Show("LanreLix exception in LocalSerialNo.\n\n" + ex);
            return -1;
        }
    }

    /// <summary>
    /// Fills one row per reading, not per location. k is the next free row, and each FillCell
    /// writes nEntries rows from k and returns k + nEntries, so the result is the total row count.
    /// Locations are numbered from 1 here, and FillCell asks the meter for m - 1.
    /// </summary>
    public int FetchMemData(int iSeries, int nCount, string[,] MemData)
    {
        int m;
        int k=0;
        try
        {
            if (iSeries != 2000)
            {
                for (m = 1; m <= nCount; m++) 
                    k = FillCell(k, m, MemData);
            }
            else 
            {
                for (m = 1; m <= nCount; m++) 
                    k = FillCell2000(k, m, MemData);
            }
            return k;
        }
        catch (Exception ex)
        {
            MessageBox.Show("LanreLix exception in FetchMemData.\n\n" + ex);
            return -1;
        }
    }
	
		/// <summary>
		/// Fills row m for location m, for m from 0 to nCount-1, and returns 0 on success. An
		/// exception from a fill, whose message has already been shown, is shown again and becomes
		/// -1. The row index equals the location index, so rows follow the meter's memory order.
		/// </summary>
		public int FetchMemData_2(int iSeries, int nCount, string[,] MemData)
	{
        try
        {
            int m;
            if (iSeries != 2000)
            {
                for (m = 0; m <= nCount-1; m++)
                {
                    if (FillCell_2(m, MemData) == -1)
                        return -1;
                }
            }
            else
            {
                for (m = 0; m <= nCount-1; m++)
                {
                    if(FillCell2000_2(m, MemData) == -1)
						return -1;
                }
            }
        }
        catch (Exception ex)
        {
            MessageBox.Show("LanreLix exception in FetchMemData.\n\n" + ex);
            return -1;
        }
	return 0;
    }
	
    /// <summary>
    /// Writes nEntries rows starting at row k, one per reading, each tagged in column 0 with the
    /// 1-based location m. A null location adds no rows and returns k unchanged. For example, k = 5
    /// and a location with 3 readings fill rows 5 to 7 and return 8.
    /// </summary>
    private int FillCell(int k, int m, string[,] MemData)
    {
        netMemCell memcell=null;
        byte k1;
        byte nEntries = 0;
        int mt = 0;
        string output = "";

        try
        {
            output = "MemLoc(m - 1)\n";
            memcell = netmeter.MemLoc(m - 1); // memcell is fetched first since GetType and GetCount rely on it.
            if (memcell == null)
                return k;
            output = "GetType\n";
            mt = memcell.GetMemType();
            // A type-0 location is treated as one entry, and only its wavelength is stored.
            if (mt == 0) nEntries = 1;
            else
            {
                output = "GetCount\n";
                nEntries = memcell.GetCount();
            }

            // If GetCount returns 0, nEntries - 1 is -1 and Convert.ToByte throws
            // OverflowException, which the catch below reports.
            for (k1 = 0; k1 <= Convert.ToByte(nEntries - 1); k1++)    // loop through each reading
            {
                output = "Getmemory reading at row " + Convert.ToString(k1) + ", mt = " + Convert.ToString(mt) + "\n";
                MemData[k + k1, 0] = Convert.ToString(m);
                MemData[k + k1, 1] = Convert.ToString(memcell.GetWavelength(k1));
                // Type 6 fills columns 2 to 8, type 3 only column 4, and any other nonzero type
                // columns 2 and 3.
                if (mt == 6)
                {
                    MemData[k + k1, 2] = Convert.ToString(memcell.GetLocalPowerReading(k1));
                    MemData[k + k1, 3] = Convert.ToString(memcell.GetLocalReference(k1));
                    MemData[k + k1, 4] = Convert.ToString(memcell.GetLocalReturnLoss(k1));
                    MemData[k + k1, 5] = Convert.ToString(memcell.GetRemotePowerReading(k1));
                    MemData[k + k1, 6] = Convert.ToString(memcell.GetRemoteReference(k1));
                    MemData[k + k1, 7] = Convert.ToString(memcell.GetRemoteReturnLoss(k1));
                    MemData[k + k1, 8] = Convert.ToString(memcell.GetRemoteSerialNo());
                }
                else if (mt == 3)
                    MemData[k + k1, 4] = Convert.ToString(memcell.GetLocalReturnLoss(k1));
                else if (mt != 0)
                {
                    MemData[k + k1, 2] = Convert.ToString(memcell.GetLocalPowerReading(k1));
                    MemData[k + k1, 3] = Convert.ToString(memcell.GetLocalReference(k1));
                }
            }
        }
        catch (Exception ex)
        {
            MessageBox.Show("Error in FillCell(" + Convert.ToString(k) + ", " + Convert.ToString(m) + ") - " + output + "\n\n" + ex);
            throw ex;
        }
        return k + nEntries;
    }

	 /// <summary>
	 /// Puts location m in row m, with Mem set to m + 1; a null location leaves the row unset, and
	 /// type 0 writes only the Mem column. Each reading k1 gets seven columns from 6 + 7*k1,
	 /// matching Wl, Pwr, Ref, Orl, RemPwr, RemRef and RemOrl in the 34-column header; for example,
	 /// k1 = 2 fills 20 to 26. A fifth reading would start at column 34 and throw. Columns 1 to 3
	 /// and 5 are never set, so they export empty.
	 /// </summary>
	 private int FillCell_2(int m, string[,] MemData) 
	{
		netMemCell memcell=null;
        byte k1;
        byte nEntries = 0;
        int mt = 0;
		double localSerialNo;
		double wl;
		string output="";
		
        try
        {
			output = "MemLoc(m)\n";
			memcell = netmeter.MemLoc(m); // memcell is fetched first since GetType and GetCount rely on it.
            if (memcell == null)
                return 0;
            output = "GetType\n";
            mt = memcell.GetMemType();
            if (mt == 0) 
                nEntries = 1;
            else
            {
                output = "GetCount\n";
                nEntries = memcell.GetCount();
            }

            for (k1 = 0; k1 <= Convert.ToByte(nEntries - 1); k1++)    // loop through each reading
            {
                // The per-location fields are written once, on the first reading; a remote serial
                // of 0 leaves column 4 empty.
                if (k1 == 0)
				{
				output= "Getmemory reading at row "+Convert.ToString(m+1)+", mt = "+Convert.ToString(mt)+"\n";
                MemData[m, 0] = Convert.ToString(m + 1);
				if(mt == 0)
					return 0;
					localSerialNo = memcell.GetRemoteSerialNo();
					if (localSerialNo != 0)
						MemData[m, 4] = Convert.ToString(localSerialNo);
				}
				wl = memcell.GetWavelength(k1);
				// A zero wavelength leaves that reading's whole block empty.
				if(wl != 0)
				{
                MemData[m, 6 + k1*7] = Convert.ToString(wl);
				if(mt == 6)
				{
                    MemData[m, 7 + k1*7] = Convert.ToString(memcell.GetLocalPowerReading(k1));
                    MemData[m, 8 + k1 * 7] = Convert.ToString(memcell.GetLocalReference(k1));
                    MemData[m, 9 + k1 * 7] = Convert.ToString(memcell.GetLocalReturnLoss(k1));
                    MemData[m, 10 + k1 * 7] = Convert.ToString(memcell.GetRemotePowerReading(k1));
                    MemData[m, 11 + k1 * 7] = Convert.ToString(memcell.GetRemoteReference(k1));
                    MemData[m, 12 + k1 * 7] = Convert.ToString(memcell.GetRemoteReturnLoss(k1));
                }
				else
                {
				  // Type 3 stores only the Orl column of the block; other types store Pwr and Ref.
				  if(mt == 3)
                    MemData[m, 9 + k1 * 7] = Convert.ToString(memcell.GetLocalReturnLoss(k1));
                  else
				  {
                    MemData[m, 7 + k1 * 7] = Convert.ToString(memcell.GetLocalPowerReading(k1));
                    MemData[m, 8 + k1 * 7] = Convert.ToString(memcell.GetLocalReference(k1));
				  }
				}
				}
            }
        }
        catch (Exception ex)
        {
            MessageBox.Show("Error in FillCell_2 - " + output + "\n\n" + ex);
            throw ex;
        }
        return 0;
	}
	
    /// <summary>
    /// Older one-row-per-reading fill for series 2000. Each reading's row repeats the location's
    /// date, time, type name, tag and remote serial, and holds its wavelength, power, reference and
    /// remote source power in columns 6 to 9. Returns k + nEntries like FillCell.
    /// </summary>
    private int FillCell2000(int k, int m, string[,] MemData)
    {
        netMemCell memcell=null;
        byte k1, series;
        byte nEntries = 0;
        int mt = 0;
        double wl;
        string output = "";

        try
        {
            output = "MemLoc(m - 1)\n";
            memcell = netmeter.MemLoc(m - 1); // memcell is fetched first since GetType and GetCount rely on it.
            if (memcell == null)
                return k;
            output = "GetType\n";
            mt = memcell.GetMemType();
            if (mt == 0)
                nEntries = 1;
            else
            {
                output = "GetCount\n";
                nEntries = memcell.GetCount();
            }

            for (k1 = 0; k1 <= Convert.ToByte(nEntries - 1); k1++)    // loop through each reading
            {
                output = "Getmemory reading at row " + Convert.ToString(k1) + ", mt = " + Convert.ToString(mt) + "\n";
                MemData[k + k1, 0] = Convert.ToString(m);
                MemData[k + k1, 1] = Convert.ToString(memcell.GetDate());
                MemData[k + k1, 2] = Convert.ToString(memcell.GetTime());
                series = memcell.GetMemType();
                // series is the memory type read again; type 2 is named Meter, type 5 is named by
                // its reading count 1 to 4, and any other type leaves column 3 empty.
                if (series == 2) //ki2000
                {
                    MemData[k + k1, 3] = "Meter";
                }
                else if (series == 5) //ki3000
                {
                    switch (memcell.GetCount())
                    {
                        case 1:
                          MemData[k + k1, 3] = "Meter";
                          break;
                        case 2:
                          MemData[k + k1, 3] = "2WlAuto";
                          break;
                        case 3:
                          MemData[k + k1, 3] = "3WlAuto";
                          break;
                        case 4:
                          MemData[k + k1, 3] = "4WlAuto";
                          break;
                    }
                }
                MemData[k + k1, 4] = Convert.ToString(memcell.GetTag());
                MemData[k + k1, 5] = Convert.ToString(memcell.GetRemoteSerialNo());
			// Type 0 rows, and readings with a zero wavelength, keep columns 6 to 9 empty.
			if(mt != 0)
			{
                // Each row of the location holds its own reading k1.
                wl = memcell.GetWavelength(k1);
			if(wl != 0)
			{
                MemData[k + k1, 6] = Convert.ToString(wl);
                MemData[k + k1, 7] = Convert.ToString(memcell.GetLocalPowerReading(k1));
                MemData[k + k1, 8] = Convert.ToString(memcell.GetLocalReference(k1));
                MemData[k + k1, 9] = Convert.ToString(memcell.GetRemoteSourcePower(k1));
            }
			}
            }
        }
        catch (Exception ex)
        {
            MessageBox.Show("Error in FillCell2000(" + Convert.ToString(k) + ", " + Convert.ToString(m) + ") - " + output + "\n\n" + ex);
            throw ex;
        }
        return k + nEntries;
    }

    /// <summary>
    /// Puts location m in row m in the 22-column layout: Mem, date, time, type name, tag and remote
    /// serial once, then four columns per reading from 6 + 4*k1. For example, k1 = 3 fills 18 to
    /// 21, the last columns DoSaveToFile writes. Type 0 stops after the Mem column.
    /// </summary>
    private int FillCell2000_2(int m, string[,] MemData)
    {
        netMemCell memcell=null;
        byte k1;
        byte nEntries = 0;
        int mt = 0;
        double wl;
        string output = "";

        try
        {
            output = "MemLoc(m)\n";
            memcell = netmeter.MemLoc(m); // memcell is fetched first since GetType and GetCount rely on it.
            if (memcell == null)
                return 0;
            output = "GetType\n";
            mt = memcell.GetMemType();
            if (mt == 0)
                nEntries = 1;
            else
            {
                output = "GetCount\n";
                nEntries = memcell.GetCount();
            }

            for (k1 = 0; k1 <= Convert.ToByte(nEntries - 1); k1++)    // loop through each reading
            {
                if (k1 == 0)
				{
                output = "Getmemory reading at row " + Convert.ToString(m + 1) + ", mt = " + Convert.ToString(mt) + "\n";
                MemData[m, 0] = Convert.ToString(m + 1);
				if(mt == 0)
					return 0;
                MemData[m, 1] = Convert.ToString(memcell.GetDate());
                MemData[m, 2] = Convert.ToString(memcell.GetTime());
                if (mt == 2) //ki2000
                {
                    MemData[m, 3] = "Meter";
                }
                else if (mt == 5) //ki3000
                {
                    // Type 5 is named from the reading count; a count outside 1 to 4 leaves Type
                    // empty, as does any type other than 2 or 5.
                    switch (nEntries)
                    {
                        case 1:
                          MemData[m, 3] = "Meter";
                          break;
                        case 2:
                          MemData[m, 3] = "2WlAuto";
                          break;
                        case 3:
                          MemData[m, 3] = "3WlAuto";
                          break;
                        case 4:
                          MemData[m, 3] = "4WlAuto";
                          break;
                    }
                }
                MemData[m, 4] = Convert.ToString(memcell.GetTag());
                MemData[m, 5] = Convert.ToString(memcell.GetRemoteSerialNo());
				}
                // each reading of the location gets its own set of columns; ki3000 might have up to 4 elements in a row.
                wl = memcell.GetWavelength(k1);
                // A reading with wavelength 0 leaves its four columns empty.
                if (wl != 0)
                {
                    MemData[m, 6 + k1 * 4] = Convert.ToString(wl);
                    MemData[m, 7 + k1 * 4] = Convert.ToString(memcell.GetLocalPowerReading(k1));
                    MemData[m, 8 + k1 * 4] = Convert.ToString(memcell.GetLocalReference(k1));
                    MemData[m, 9 + k1 * 4] = Convert.ToString(memcell.GetRemoteSourcePower(k1));
                }
            }
        }
        catch (Exception ex)
        {
            MessageBox.Show("Error in FillCell2000_2 - " + output + "\n\n" + ex);
            throw ex;
        }
        return 0;
    }
}
