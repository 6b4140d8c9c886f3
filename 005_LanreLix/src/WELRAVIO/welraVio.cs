/*
 * Drives an instrument through a four-byte packet protocol: three payload bytes followed by a
 * checksum equal to 0xFF minus their sum, which SendRaw expects echoed back and which every reply
 * must also satisfy. The device works in numbered command groups, so most methods first call
 * ConnectionVerify. ConnectionVerify leaves the current group through group 0 and enters the one
 * needed, and re-reads the group after five seconds without a call. GetCurrentGroupID also
 * refreshes status flags that several getters return without querying, and GetInstrumentType
 * caches capability bits. Serial number, firmware version and the user memory map stay cached
 * until Close clears them, and the train readers gather multi-packet replies into caller buffers.
 */
using System;
using System.Threading;
using WELRAVIO;
using kits;
using System.Timers;

namespace WELRAVIO 
{
    public partial class welraVio: kiDevice
    {
	    public static CEvents pEvents;
        public static Mutex mut1 = new Mutex();
        /// <summary>
        /// Static, so the open flag is shared by every welraVio instance; Opened refreshes it from
        /// opened() on each call and the finders set it once a matching instrument answers.
        /// </summary>
        protected static bool portOpened = false;
        protected static System.Timers.Timer aTimer;
        /// <summary>
        /// Time of the previous ConnectionVerify call; a gap of more than 5000 ms makes the next
        /// call re-read the group and status flags from the device.
        /// </summary>
        private DateTime m_OldTime;
        /// <summary>
        /// Zero means not read yet: GetLocalSerialNumber and GetFirmwareVersion query the device
        /// only while their field is 0, and Close resets both.
        /// </summary>
        private int m_SerialNumber = 0;
        private int m_FirmwareVersion = 0;
        private bool m_DisplayType = false;
        private bool m_SupportReturnLoss = false;
        /// <summary>
        /// Group the device is believed to be in; ConnectionVerify skips the exit and entry
        /// exchange when it already equals the requested group, and GetCurrentGroupID sets it to
        /// 0xFF while a query is pending so a failed query matches no request made here.
        /// </summary>
        private byte m_CurrentGroupID = 0;
        private bool m_RetLossMode = false;
        /// <summary>
        /// Status bits filled by GetCurrentGroupID from reply byte 1: 0x01 into m_AutoTest, 0x02
        /// into m_Tone, 0x04 into m_2WayAutoTest, 0x08 into m_2WayMaster and 0x30 into m_OnHold.
        /// </summary>
        private bool m_AutoTest = false;
        private bool m_2WayAutoTest = false;
        private bool m_2WayMaster = false;
        private bool m_OnHold = false;
        private bool m_Tone = false;
        /// <summary>
        /// Memory map cache set by MapUserMemory, with the cell count already incremented by one;
        /// m_MemMapped becomes true only after every read there succeeded.
        /// </summary>
        private bool m_MemMapped = false;
        private uint m_MemCellCount = 0;
        private byte m_MemCellSize = 0;
        private uint m_MemStartAddr = 0;



        /// <summary>
        /// Resets per-instance caches and stamps m_OldTime with the current time, so a
        /// ConnectionVerify within five seconds trusts a group of 0 instead of querying; portOpened
        /// is static, so constructing another instance clears the flag for all of them.
        /// </summary>
        protected welraVio() //Zero parameter constructor.
        {   
            m_CurrentGroupID = 0;
            m_SerialNumber = 0;
            m_FirmwareVersion = 0;
            m_MemMapped = false;
            DateTime timeC = System.DateTime.Now;
		    m_OldTime = timeC;
            portOpened = false;
        }


        /// <summary>
        /// Closes the link only if opened() reports it open, then clears the serial number,
        /// firmware version and memory map caches so the next device found re-reads them, and stops
        /// the shared timer.
        /// </summary>
        protected void Close()
        {
            if (Opened()) 
            {
                close();    
            }        
            m_SerialNumber = 0;
            m_FirmwareVersion = 0;
            m_MemMapped = false;
            portOpened = false;
            aTimer.Enabled = false;
        }


        /// <summary>
        /// Returns the live state from opened() and caches it in the static portOpened.
        /// </summary>
        protected bool Opened()
        {
            portOpened = opened();           
            return portOpened;
        }


        /// <summary>
        /// Probes all 16 port numbers, starting at try1stPort and wrapping modulo 16, and keeps the
        /// first one that opens, accepts a group exit and reports instrument type 1 or 4; every
        /// rejected candidate is closed before the next. Returns the port number, or 0 when none
        /// matched.
        /// </summary>
        protected byte FindRS232Meter(byte try1stPort, int Baud)
        {
            Close();    
	        for (int i = 0; i < 16; i++)
	        {
                // Example: try1stPort 14 gives the order 14, 15, 0, 1 ... 13; the mask also drops
                // any high bits of try1stPort.
                byte port = (byte)((byte)(i + try1stPort) & 0x0F); 

		        if (open(port, Baud) != 0)
		        {
			        // Sending group 0 first starts the type query from a known group; a port whose
			        // device doesn't acknowledge is rejected here.
			        if (ExitGroup())
			        {
				        byte iType = GetInstrumentType();   
				        if ((iType == 1) || (iType == 4))
				        {
					        portOpened = true;
					        return port;
				        }
			        }			
			        Close();
		        }
	        }
	        return 0;
        }


        /// <summary>
        /// Same acceptance test as the port scan, but the link comes from findTheHid and no
        /// explicit group exit is sent first; GetInstrumentType's own group switch does that.
        /// </summary>
        protected bool FindUSBMeter()
        {
            Close();    
            if (findTheHid())
            {
                byte iType = GetInstrumentType();				        
                if ((iType == 1) || (iType == 4))
                {
                    portOpened = true;
                    return true; 
                }

                Close();
            }

            return false;
        }


        /// <summary>
        /// Sends a group-select packet with the group number in byte 0 and zeros in bytes 1 and 2.
        /// m_CurrentGroupID changes only when Send succeeds, and entering group 10 waits 800 ms
        /// before returning, delaying whatever command follows.
        /// </summary>
        protected bool GroupEntry(short GroupNo)
        {
           
            byte[] buf = null;
            buf = new byte[(uint)4];

            buf[0] = (byte)GroupNo;
            buf[1] = 0;
            buf[2] = 0;

            if (!Send(buf))
            {
                return false;
            }

            m_CurrentGroupID = buf[0];

            if (m_CurrentGroupID == 10)
            {
                Thread.Sleep(800);
            }

            return true;        	
        }


        /// <summary>
        /// Returns the device to group 0; fails when the link is closed or the send fails.
        /// </summary>
        protected bool ExitGroup()
        {
            if (!Opened())
            {
                return false;
            }

            // The delay must be decided before GroupEntry(0), because that call overwrites
            // m_CurrentGroupID with 0; only leaving group 8 adds a 700 ms wait after the exit.
            int iDelay = (m_CurrentGroupID == 8) ? 1 : 0;
	        
            bool DelayNeeded = (iDelay!=0);

            if (!GroupEntry(0))
            {
                return false;
            }
	
	        if (DelayNeeded)
	        {
		        Thread.Sleep(700);
	        }

	        return true;
        }


        /// <summary>
        /// Switches to group 6 and reads the type from byte 2 of the command-6 reply, then issues
        /// command 5 to cache bit 0x10 of byte 1 in m_DisplayType and bit 0x08 of byte 2 in
        /// m_SupportReturnLoss. If that second query fails the flags keep their old values but the
        /// type is still returned; 0 means the link, group switch or first query failed.
        /// </summary>
        protected byte GetInstrumentType()
        {
            byte[] buf = null;
            byte[] rbuf = null;

            if (!ConnectionVerify(6))
            {
                return 0;
            }

            buf = new byte[4];
            buf[0] = 6; 
            buf[1] = 0; 
            buf[2] = 0; 
            buf[3] = 0;

            rbuf = new byte[4];
            if (!SendReceive(buf, rbuf))
            {
                return 0;
            }

            byte retv = rbuf[2];


	        // buf and rbuf are reused for the second query; retv has already been copied out of
	        // rbuf.
	        buf[0] = 5; 
	        buf[1] = 0; 
	        buf[2] = 0; 
	        buf[3] = 0;
	        if (SendReceive(buf, rbuf)) 
            {
                m_DisplayType = (((rbuf[1] & 0x10) > 0) ? true : false);
                m_SupportReturnLoss = (((rbuf[2] & 0x08) > 0) ? true : false);
            }
	

	        return retv;
        }


        /// <summary>
        /// Returns the cached value unless bReread is set or nothing is cached yet; otherwise
        /// queries command 10 in group 6.
        /// </summary>
        protected int GetLocalSerialNumber(bool bReread)
        {
            byte[] buf = null;
            
            if ((m_SerialNumber >0) && !bReread) {
                return m_SerialNumber;
            }

            if (!ConnectionVerify(6)) 
            {
                return 0;
            }

            buf = new byte[(uint)4];
	        
	        buf[0] = 10;  
	        buf[1] = 0;  
	        buf[2] = 0;  
	        buf[3] = 0;

            byte[] rbuf = null;

            rbuf = new byte[(uint)4];
            if (!SendReceive(buf, rbuf)) 
            {
                return 0;
            }
	
	        // Byte 1 is the high byte and byte 2 the low: a reply of 0x01, 0x2C gives 300. A reply
	        // of zero leaves the cache empty, so the next call queries again.
	        m_SerialNumber = (int)rbuf[2] | ((int)rbuf[1]<<8);

	        return m_SerialNumber;
        }


        /// <summary>
        /// Reads byte 2 of the command-5 reply in group 7; 0 on any failure.
        /// </summary>
        protected byte PM_GetNumberOfWavelengths()
        {
           if (!ConnectionVerify(7))
	        {
		        return 0;
	        }

	        byte[] OutBuf = null;
            OutBuf = new byte[(uint)4];
	
	        OutBuf[0] = 5;  
	        OutBuf[1] = 0;  
	        OutBuf[2] = 0;  
	        OutBuf[3] = 0;
    

            byte[] InBuf = null;
            InBuf = new byte[(uint)4];

            if (!SendReceive(OutBuf, InBuf))
            {
                return 0;
            }

           
            return InBuf[2];
           
        }


         /// <summary>
         /// Refreshes the group first; when the device already reports group 10 the query is sent
         /// there, otherwise group 7 is entered. The value comes from reply bytes 2 and 1 through
         /// Codebyte2Wavelength; 0.0 on any failure.
         /// </summary>
         protected double PM_GetWavelength(byte wavelengthId)
         {
            

	        if (!GetCurrentGroupID()) 
            {
                return 0.0;
            }

            if (m_CurrentGroupID != 10)
            {
                if (!ConnectionVerify(7))
                {
                    return 0.0;
                }
		        
            }

            byte[] OutBuf = null;
            OutBuf = new byte[(uint)4];
	
	        OutBuf[0] = 7; 
	        OutBuf[1] = 0; 
	        OutBuf[2] = wavelengthId; 
            OutBuf[3] = 0;
    

            byte[] InBuf = null;
            InBuf = new byte[(uint)4];

            if (!SendReceive(OutBuf, InBuf))
            {
                return 0.0;
            } 
	
	        return Codebyte2Wavelength(InBuf[2], InBuf[1]);
          
         }
	
	
         /// <summary>
         /// Compares against wavelength id 0 and sends command 6 only when the integer part of the
         /// difference exceeds 4 in magnitude: from 1310, a request of 1314.9 is skipped because
         /// (int)4.9 is 4, but 1315.2 is sent. No separate group check is made; the group left by
         /// PM_GetWavelength is used. A failed read gives 0.0, so any request of 5 or more is then
         /// sent.
         /// </summary>
         protected void PM_SetWavelength(double newWl)
         {
            byte[] OutBuf = null;

            double old_wl =PM_GetWavelength(0);
	        if (Math.Abs((int)(newWl-old_wl)) <= 4)
	        {
		        return;
	        }

	        OutBuf = new byte[(uint)4];
	        OutBuf[0] = 6; 
	        OutBuf[1] = 0; 
	        OutBuf[2] = 0; 
            OutBuf[3] = 0;
	        OutBuf[2] = Wavelength2Codebyte(newWl);

	        if (!Send(OutBuf))
	        {
		        return;
	        }

	        // Only a change made in group 10 waits 600 ms before returning.
	        if (m_CurrentGroupID == 10)
	        {
		        Thread.Sleep(600);
	        }
         }

	
         /// <summary>
         /// Uses group 10 while return-loss mode is on and group 7 otherwise; byte 2 is 1 for up
         /// and 0 for down. The Send result is not checked.
         /// </summary>
         protected void PM_SelectWavelengthUpDown(bool up)
        {
             byte[] OutBuf = null;
             

            if (!m_RetLossMode) 
            {
                if (!ConnectionVerify(7))
                {
                    return;
                }
            }
            else if (!ConnectionVerify(10)) 
            {
                return;
            }


            OutBuf = new byte[(uint)4];
	        OutBuf[0] = 8; 
	        OutBuf[1] = 0; 
	        OutBuf[2] = 0; 
            OutBuf[3] = 0;
	        if (up)
	        {
		        OutBuf[2] = 1;
	        }

	        Send(OutBuf);
	       
        }
	
	
         /// <summary>
         /// Command 16 in group 7; reply bytes 1 and 2 go through SpecialSigned2Double, the same
         /// decoding PM_GetReference and LT_GetReturnLossReading use.
         /// </summary>
         protected double PM_GetPowerReading()
         {
                     
	        if (!ConnectionVerify(7))
	        {
		        return 0.0;
	        }

            byte[] OutBuf = null;
            OutBuf = new byte[(uint)4];
	
	        OutBuf[0] = 16; 
	        OutBuf[1] = 0; 
	        OutBuf[2] = 0; 
            OutBuf[3] = 0;
    

            byte[] InBuf = null;
            InBuf = new byte[(uint)4];

            if (!SendReceive(OutBuf, InBuf))
            {
                return 0.0;
            } 
	
	        return SpecialSigned2Double(InBuf[1], InBuf[2]);
          
         }


         protected double PM_GetReference()
         {
             
            if (!ConnectionVerify(7))
            {
                return 0.0;
            }

            byte[] OutBuf = null;
            OutBuf = new byte[(uint)4];
	
	        OutBuf[0] = 12; 
	        OutBuf[1] = 0; 
	        OutBuf[2] = 0;
	        OutBuf[3] = 0;

            byte[] InBuf = null;
            InBuf = new byte[(uint)4];

            if (!SendReceive(OutBuf, InBuf))
            {
                return 0.0;
            } 
	
	        return SpecialSigned2Double(InBuf[1], InBuf[2]);
         }


         /// <summary>
         /// Encodes with Double2SpecialSigned and puts bits 8-15 of the result in byte 1 and bits
         /// 0-7 in byte 2, the byte order PM_GetReference reads back; higher bits are dropped.
         /// </summary>
         protected void PM_SetReference(double dbm)
         {
            if (!ConnectionVerify(7))
	        {
		        return;
	        }

	        byte[] OutBuf = null;
            OutBuf = new byte[(uint)4];
	        OutBuf[0] = 11; 
	        OutBuf[1] = 0; 
	        OutBuf[2] = 0; 
            OutBuf[3] = 0;

            uint rec = Double2SpecialSigned(dbm);
	
	        OutBuf[1] = (byte)((byte)((rec >> 8) & 0xFF));
	        OutBuf[2] = (byte)((byte)(rec & 0xFF));

	        Send(OutBuf);
         }


         /// <summary>
         /// Only bit 0 of reply byte 2 is tested.
         /// </summary>
         protected bool PM_GetRelMode()
         {
            if (!ConnectionVerify(7))
	        {
		        return false;
	        }

	        byte[] OutBuf = null;
            OutBuf = new byte[(uint)4];
	
	        OutBuf[0] = 10; 
	        OutBuf[1] = 0; 
	        OutBuf[2] = 0; 
            OutBuf[3] = 0;
    

            byte[] InBuf = null;
            InBuf = new byte[(uint)4];

            if (!SendReceive(OutBuf, InBuf))
            {
                return false;
            } 
	
	        return ((InBuf[2] & 0x01) != 0);
         }


         protected void PM_SetRelMode(bool on)
         {
            if (!ConnectionVerify(7))
            {
                return;
            }

            byte[] OutBuf = null;
            OutBuf = new byte[(uint)4];
	        OutBuf[0] = 9; 
	        OutBuf[1] = 0; 
	        OutBuf[2] = 0; 
            OutBuf[3] = 0;
	        if (on)
	        {
                OutBuf[2] = 1;
	        }

	        Send(OutBuf);
        }


         /// <summary>
         /// Returns the cached flag without contacting the device; PM_SetHold updates it after a
         /// successful send and every successful GetCurrentGroupID overwrites it.
         /// </summary>
         protected bool PM_GetHold()
         {
            return m_OnHold;
         }


         protected void PM_SetHold(bool on)
         {
            if (!ConnectionVerify(7))
            {
                return;
            }

            byte[] OutBuf = null;
            OutBuf = new byte[4];

            OutBuf[0] = 4;
            OutBuf[1] = 0;
            OutBuf[2] = 0;
            OutBuf[3] = 0;
            if (on)
            {
                OutBuf[2] = 1;
            }

            if (!Send(OutBuf))
            {
                return;
            }

            m_OnHold = on;
         }


         /// <summary>
         /// Returns 0.0 in return-loss mode, on a failed group switch or query, or when the last
         /// status refresh cleared the tone bit.
         /// </summary>
         protected double PM_GetTone()
         {
             byte[] OutBuf = null;
             OutBuf = new byte[4];

             byte[] rbuf = null;
             rbuf = new byte[4];

             uint iTone;

             // If in the Return Loss Mode, then the tone always returns 0kHz
             if (m_RetLossMode) 
             {
                 return 0.0;
             }


             if (!ConnectionVerify(7))
             {
                 return 0.0;
             }

             // we don't support the tone function
             if (!m_Tone)
             {
                 return 0.0;
             }

             OutBuf[0] = 15; 
             OutBuf[1] = 0; 
             OutBuf[2] = 0; 
             OutBuf[3] = 0;

             if (!SendReceive(OutBuf, rbuf)) 
             {
                 return 0.0;
             }

             // The two reply bytes hold four decimal digits, one per nibble, most significant
             // first: bytes 0x12, 0x34 decode to 1234. Nibbles above 9 are not rejected.
             iTone = (uint)((rbuf[1] >> 4) & 0x0f);
             iTone *= 10; iTone += (uint)(rbuf[1] & 0x0f);
             iTone *= 10; iTone += (uint)((rbuf[2] >> 4) & 0x0f);
             iTone *= 10; iTone += (uint)(rbuf[2] & 0x0f);

             return (double)iTone;
         }


         /// <summary>
         /// Reads four packets of command 17 in group 7 into buf, which needs at least 16 bytes;
         /// SendReceiveTrain sets the layout.
         /// </summary>
         public bool PM_GetAutoTestBuffer(byte[] buf)
         {

            if (!ConnectionVerify(7))
            {
                return false;
            }

            byte[] OutBuf = null;
            OutBuf = new byte[4];

            OutBuf[0] = 17; 
            OutBuf[1] = 0; 
            OutBuf[2] = 0; 
            OutBuf[3] = 0;

            if (!SendReceiveTrain(OutBuf, buf, 4))
            {
                return false;
            }

            return true;
         }


         /// <summary>
         /// Refreshes status flags first; if that fails the previous flag is returned and
         /// m_CurrentGroupID is left at 0xFF.
         /// </summary>
         protected bool PM_GetAutoTestMode()
         {
            GetCurrentGroupID();
            return m_AutoTest;
         }


         protected bool LT_GetAutoTest2WayMode()
         {
            GetCurrentGroupID();
            return m_2WayAutoTest;
         }
	
  
         protected bool LT_GetReturnLossMode()
         {
            return m_RetLossMode;
         }


         /// <summary>
         /// Turning on sets the mode only if group 10 was entered; turning off asks for group 7 but
         /// clears the mode whether or not that switch worked.
         /// </summary>
         protected void LT_SetReturnLossMode(bool onOff)
         {
            if (onOff)
            {
                m_RetLossMode = ConnectionVerify(10);
            }
            else
            {
                ConnectionVerify(7);
                m_RetLossMode = false;
            }
         }


        
         /// <summary>
         /// Needs the capability bit cached by GetInstrumentType; without it returns 0.0 without
         /// contacting the device.
         /// </summary>
         protected double LT_GetReturnLossReading()
         {
            if (!m_SupportReturnLoss)
            {
                return 0.0;
            }

            if (!ConnectionVerify(10))
            {
                return 0.0;
            }

            byte[] OutBuf = null;
            OutBuf = new byte[4];

            byte[] InBuf = null;
            InBuf= new byte[4];

            OutBuf[0] = 10; 
            OutBuf[1] = 0; 
            OutBuf[2] = 0;
            OutBuf[3] = 0;

            if (!SendReceive(OutBuf, InBuf))
            {
                return 0.0;
            } 
	
	        return SpecialSigned2Double(InBuf[1], InBuf[2]);
         }


         /// <summary>
         /// Command 18 in group 7. The result goes into m_SerialNumber, the field
         /// GetLocalSerialNumber caches, so a later GetLocalSerialNumber(false) returns this value.
         /// </summary>
         public uint LT_GetRemoteSerialNumber()
         {
            if (!ConnectionVerify(7))
            {
                return 0;
            }
		
	        byte[] buf = null;
            buf = new byte[4];

            buf[0] = 18; 
            buf[1] = 0; 
            buf[2] = 0; 
            buf[3] = 0;

            byte[] rbuf = null;
            rbuf = new byte[4];

            if (!SendReceive(buf, rbuf))
            {
                return 0;
            }
	
	        m_SerialNumber = (int)rbuf[2] | ((int)rbuf[1] << 8);

	        return (uint)m_SerialNumber;          
         }


         public bool LT_SupportReturnLoss()
        {
            return m_SupportReturnLoss;
        }


         /// <summary>
         /// buf needs at least 20 bytes for five packets. Command 21 is tried first; if any packet
         /// fails, command 19 is sent instead and byte 1 is then forced to 0. In both cases byte 0
         /// is replaced by the master flag from the last status refresh.
         /// </summary>
         public bool LT_GetAutoTest2WayInfoBuffer(byte[] buf, int wavelengthId)
        {
          
	        if (!ConnectionVerify(7))
            {
                return false;
            }

            byte[] OutBuf = null;
            OutBuf = new byte[4];

            OutBuf[0] = 21; 
            OutBuf[1] = 0; 
            OutBuf[2] = (byte)wavelengthId; 
            OutBuf[3] = 0;

	        if (SendReceiveTrain(OutBuf, buf, 5))
            {
                // this is master
                buf[0] = m_2WayMaster ? (byte)1 : (byte)0;
                return true;
            }

            // Only the command byte changes; the wavelength id in byte 2 is kept, and the fallback
            // reply overwrites what the failed attempt left in buf.
            OutBuf[0] = 19;
            
            if (!SendReceiveTrain(OutBuf, buf, 5))
            {
                return false;
            }

            // this is master
            buf[0] = m_2WayMaster ? (byte)1 : (byte)0;

            // this is not 2 way
            buf[1] = 0;

	        return true;
          
        }



         /// <summary>
         /// Four packets of command 20 into buf, which needs at least 16 bytes; byte 0 is then
         /// replaced by the master flag.
         /// </summary>
         public bool LT_GetAutoTest2WayDataBuffer(byte[] buf, int wavelengthId)
         {
          

	        if (!ConnectionVerify(7)) 
            {
                  return false;	
            }

            byte[] OutBuf = null;
            OutBuf = new byte[4];

            OutBuf[0] = 20; 
            OutBuf[1] = 0; 
            OutBuf[2] = (byte)wavelengthId; 
            OutBuf[3] = 0;

	        if (!SendReceiveTrain(OutBuf, buf, 4))
            {
                  return false;			
            }
	
	        buf[0] = m_2WayMaster ? (byte)1 : (byte)0;

	        return true;

         }


         /// <summary>
         /// Group 8; unlike most queries here, the count is taken from reply byte 1 rather than
         /// byte 2.
         /// </summary>
         protected byte LS_GetNumberOfDevices()
         {
            if (!ConnectionVerify(8))
            {
                return 0;
            }

            byte[] OutBuf = null;
            OutBuf = new byte[4];
	
	        OutBuf[0] = 6; 
	        OutBuf[1] = 0;  
	        OutBuf[2] = 0; 
            OutBuf[3] = 0;
    
            byte[] InBuf = null;
            InBuf = new byte[4];

            if (!SendReceive(OutBuf, InBuf))
            {
                return 0;
            }  
	
	        return InBuf[1];   
         }


         /// <summary>
         /// Group 8 command 7 with the device id in byte 2; the reply is decoded like
         /// PM_GetWavelength's.
         /// </summary>
         protected double LS_GetDeviceWavelength(byte deviceId)
         {
           
            if (!ConnectionVerify(8))
            {
                return 0.0;
            }

            byte[] OutBuf = null;
            OutBuf = new byte[4];
	
	        OutBuf[0] = 7; 
	        OutBuf[1] = 0; 
	        OutBuf[2] = deviceId; 
            OutBuf[3] = 0;
    

            byte[] InBuf = null;
            InBuf = new byte[4];

            if (!SendReceive(OutBuf, InBuf))
            {
                return 0.0;
            }

	        return Codebyte2Wavelength(InBuf[2], InBuf[1]);
         }


         protected byte LS_GetCurrentDevice()
         {
             if (!ConnectionVerify(8)) 
	        {
		        return 0;
	        }

            byte[] buf = null;
            buf = new byte[4];
	
	        buf[0] = 13; 
	        buf[1] = 0; 
	        buf[2] = 0; 
            buf[3] = 0;

             byte[] rbuf = null;
            rbuf = new byte[4];

	        if (!SendReceive(buf, rbuf))
            {
		        return 0;
	        }
	
	        return rbuf[2];	
         }


         /// <summary>
         /// Command 12 in group 8 with the selection in byte 2; LS_GetCurrentDevice reads it back
         /// with command 13. The send result is not checked.
         /// </summary>
         protected void LS_SetCurrentDevice(byte n)
         {
            if (!ConnectionVerify(8)) 
	        {
		        return;
	        }

            byte[] buf = null;
            buf = new byte[4];
	        
	        buf[0] = 12; 
	        buf[1] = 0; 
	        buf[2] = n; 
            buf[3] = 0;

	        Send(buf);           
         }


        /// <summary>
        /// Maps memory on first use; a failed map leaves the count at 0.
        /// </summary>
        protected uint GetMemCount()
        {
            if (!m_MemMapped)
            {
                MapUserMemory();
            }
            return m_MemCellCount;
        }


        /// <summary>
        /// Returns null when the map can't be built or index is at or past the cell count;
        /// otherwise fills a new netMemCell from the cell's address.
        /// </summary>
        protected netMemCell GetMemoryCell(uint index)
        {
            netMemCell pMemCell = null;
            if (!m_MemMapped && !MapUserMemory())
            {
                return null;
            }

            if (index >= m_MemCellCount)
            {
                return null;
            }

            pMemCell = new netMemCell();
            if (pMemCell == null)
            {
                return pMemCell;
            }

            pMemCell.Init(this);

            // Cells lie back to back: start 0x1000, size 32 and index 3 give address 0x1060.
            if (!pMemCell.TransferMemCell(m_MemStartAddr+index*m_MemCellSize))
            {
                 pMemCell.ew();
                 return null;
            }

            return pMemCell;
        }


        /// <summary>
        /// With m_DisplayType set every index shows as mem index+1. Otherwise indexes 0-198 map to
        /// mem 1-199, 199-378 to mem 200, 210 ... 1990 in steps of 10, 379-577 to ID 1-199, 578-757
        /// to ID 200 ... 1990, and 758-846 to mem/ID 1-89; anything from 847 up is reported as
        /// invalid.
        /// </summary>
        protected string TranslateMemIndex(uint index)
        {
            string unit = null;
	        if (m_DisplayType)
	        {
                unit = string.Format("mem {0}", index+1);		        		
	        }
	        else
	        {
                if (index < 199)
                {
                    unit = string.Format("mem {0}", index + 1);
                }
                else if (index < 379)
                {
                    // Example: index 201 gives (201 - 199) * 10 + 200 = 220.
                    unit = string.Format("mem {0}", (index - 199) * 10 + 200);
                }
                else if (index < 578)
                {
                    unit = string.Format("ID {0}", index - 379 + 1);
                }
                else if (index < 758)
                {
                    unit = string.Format("ID {0}", (index - 578) * 10 + 200);
                }
                else if (index < 847)
                {
                    unit = string.Format("mem/ID {0}", index - 758 + 1);
                }
                else
                {
                    unit = "Invalid memory no";
                }             		
	        }

	        return unit;
        }


        /// <summary>
        /// Cached once nonzero; otherwise command 12 in group 6, high byte from reply byte 1 and
        /// low from byte 2.
        /// </summary>
        public int GetFirmwareVersion()
        {
            byte[] rbuf = null;
            if (m_FirmwareVersion > 0)
            {
                return m_FirmwareVersion;
            }

            if (!ConnectionVerify(6))
            {
                return 0;
            }

            byte[] buf = null;
            buf = new byte[4];

            buf[0] = 12; 
            buf[1] = 0; 
            buf[2] = 0; 
            buf[3] = 0;

      
            rbuf = new byte[4];
            if (!SendReceive(buf, rbuf)) 
            {
                return 0;
            }
	
	        // A zero high byte with a low byte above 0x90 is read as high byte 1: 0x00, 0x95
	        // becomes 0x0195.
	        if ((rbuf[1] == 0) && (rbuf[2] > 0x90))       
	        {
		        rbuf[1] = 1;
	        }
	
	        m_FirmwareVersion = (int)rbuf[2] | ((int)rbuf[1] << 8);
	
            return m_FirmwareVersion;
           
        }


        /// <summary>
        /// Only the low 16 bits of Addr are sent, high byte in byte 1 and low in byte 2: 0x0113
        /// becomes 0x01, 0x13. A failure also returns 0.
        /// </summary>
        public byte ReadEEPromByte(uint Addr)
        {
            if (!ConnectionVerify(6))
            {
                return 0;
            }

            byte[] buf = null;
            buf = new byte[4];

            buf[0] = 9;
            buf[1] = (byte)((Addr >> 8) & 0xFF);
            buf[2] = (byte)(Addr & 0xFF); 
            buf[3] = 0;

            byte[] rbuf = null;
            rbuf = new byte[4];

            if (!SendReceive(buf, rbuf))
            {
                return 0;
            }

            return rbuf[2]; 
        }


        /// <summary>
        /// Needs firmware version 0x0203 or later. packetCount goes in byte 1 of command 13, and
        /// the reply is gathered three data bytes per packet, so buf needs at least 3 * packetCount
        /// bytes and never fewer than four.
        /// </summary>
        public bool ReadEEPromData(byte[] buf, byte packetCount)
        {
            if (GetFirmwareVersion() < 0x0203)
            {
                return false;
            }

            if (!ConnectionVerify(6))
            {
                return false;
            }

            byte[] buf1 = null;
            buf1 = new byte[4];

           

            buf1[0] = 13; 
            buf1[1] = packetCount; 
            buf1[2] = 0; 
            buf1[3] = 0;

            if (!SendReceiveEEMemTrain(buf1, buf, packetCount))
            {
                return false;
            }

            return true;

        }


        /// <summary>
        /// Reads the memory start address from EEPROM bytes 19 (high) and 20 (low), then switches
        /// to group 9 for the cell size (command 7) and cell count (command 10). The flag and count
        /// are cleared first, so any failure leaves memory unmapped with a count of 0.
        /// </summary>
        private bool MapUserMemory()
        {
            byte[] buf = null;
            byte[] rbuf = null;

            byte nLowAddr;
            byte nHighAddr;

            buf = null;

            rbuf = new byte[4];

            m_MemMapped = false;
            m_MemCellCount = 0;

            nHighAddr = ReadEEPromByte(19);
            nLowAddr = ReadEEPromByte(20);
            m_MemStartAddr = ((uint)nHighAddr << 8) | ((uint)nLowAddr);

            // The EEPROM reads run in group 6, so group 9 is entered only after them.
            if (!ConnectionVerify(9))
            {
                return false;
            }
	
	        // Read Flash cell size
	        buf = new byte[4];
	        
	        buf[0] = 7; 
	        buf[1] = 0; 
	        buf[2] = 0; 
            buf[3] = 0;

            if (!SendReceive(buf, rbuf))
            {
		        return false;
	        }
	
            m_MemCellSize = rbuf[2];	
	
	        // Read Flash cells count
	        buf[0] = 10; 
	        buf[1] = 0; 
	        buf[2] = 0; 
            buf[3] = 0;

            if (!SendReceive(buf, rbuf)) 
            {
		        return false;
	        }
	
	         m_MemCellCount = (uint)rbuf[2] | (((uint)rbuf[1]) << 8);
             // The stored count is the reply plus one: a reply of 0x00, 0xC7 (199) gives 200
             // cells.
             m_MemCellCount += 1;

	        m_MemMapped = true;
	
	        return true;

        }


        /// <summary>
        /// Writes one four-byte packet and expects a single acknowledge byte equal to its checksum;
        /// input is purged first so a stale byte isn't read as that acknowledge. n[3] is
        /// overwritten in the caller's array.
        /// </summary>
        private bool SendRaw(byte[] n)
        {
            byte[] rbuf = null;
            bool retV = false;
            rbuf = new byte[1];

            purgeComm();

            // 0xFF minus the sum of the first three bytes, wrapped to a byte: 6, 0, 0 gives 0xF9,
            // and 200, 100, 0 gives 255 - 300 = -45, stored as 211.
            n[3] = (byte)((byte)0xff - (n[0] + n[1] + n[2]));

            // Send packet is sometimes failed on some machine, so send again.
            for (int rc = 0; rc < 5; rc++)
            {
                if (!write(n, 4))
                {
                    retV = false;
                    continue;
                }

                if (!read(rbuf, 1))
                {
                    retV = false;
                    continue;
                }

                // A reply that arrives but doesn't match ends the loop with false; only write or
                // read failures are retried, up to five attempts.
                retV = (rbuf[0] == n[3])? true: false;

                break;
            }
            
            return retV;
        }


        /// <summary>
        /// rx needs at least four bytes; the reply passes only if byte 3 equals 0xFF minus the
        /// wrapped sum of bytes 0-2, the rule SendRaw applies.
        /// </summary>
        private bool SendReceive(byte[] tx, byte[] rx)
        {
             if (!Send(tx))
             {
                  return false;
             }

	        if (!read(rx, 4))
            {
                return false;
            }

	        return (rx[3] == (byte)(0xff - (rx[0] + rx[1] + rx[2])))?true:false;
        }


        /// <summary>
        /// The first reply lands in Back[0..3] through SendReceive; each of the remaining nPackets
        /// - 1 packets is checksum-checked and its three data bytes go to Back[i*4 .. i*4+2], so
        /// Back needs 4 * nPackets bytes and slots i*4+3 for i of 1 or more are never written. The
        /// first bad packet returns false with Back partly filled.
        /// </summary>
        private bool SendReceiveTrain(byte[] To, byte[] Back, int nPackets)
        {
            byte[] Buf = null;

            int i = 1;

            if (!SendReceive(To, Back))
            {
                return false;
            }

            Buf = new byte[4];

            while (i < nPackets)
            {
                if (!read(Buf, 4))
                {
                    return false;
                }

                if (Buf[3] != (byte)(0xff - (Buf[0] + Buf[1] + Buf[2])))
                { 
                    return false;
                }

                for (int j = 0; j < 3; j++)
                {
                    Back[i*4+j] = Buf[j];
                }
		        i++;
            }

	        return true;
        }


        /// <summary>
        /// Same as SendReceiveTrain but packs three bytes per packet: packet i goes to Back[i*3 ..
        /// i*3+2], so packet 1 overwrites the first reply's checksum at Back[3] and the data ends
        /// up contiguous.
        /// </summary>
        private bool SendReceiveEEMemTrain(byte[] To, byte[] Back, int nPackets)
        {

            byte[] Buf = null;

            int i = 1;

            if (!SendReceive(To, Back))
            {
                return false;
            }

            Buf = new byte[4];

            while (i < nPackets)
            {
                if (!read(Buf, 4))
                {
                    return false;
                }

                if (Buf[3] != (byte)(0xff - (Buf[0] + Buf[1] + Buf[2])))
                {
                    return false;
                }

                for (int j = 0; j < 3; j++)
                {
                    Back[i * 3 + j] = Buf[j];
                }
                i++;
            }

            return true;
        }


        /// <summary>
        /// Gate used before most commands: fails if the link is closed, re-reads the group when
        /// more than 5000 ms passed since the previous call, and returns true at once when the
        /// device is already in GroupNo. Otherwise it exits to group 0 and enters GroupNo, with any
        /// delays those two calls add.
        /// </summary>
        bool ConnectionVerify(byte GroupNo)
        {           
            if (!Opened())  //// Serial port is not opened yet
            {
                return false;	
            }

            DateTime timeNow = System.DateTime.Now;
		    


            TimeSpan ellapsedTime = timeNow - m_OldTime;
            if (ellapsedTime.TotalMilliseconds > 5000)
            {
                // Result ignored; a failed refresh leaves m_CurrentGroupID at 0xFF, which matches
                // none of the groups requested here, so the exit and re-entry below run.
                GetCurrentGroupID(); 
            }

            // Stamped on every call, so the timeout measures the gap between calls rather than the
            // time since the last refresh.
            m_OldTime = timeNow;

             
	        if (GroupNo == m_CurrentGroupID) 
            {
                return true;
            }

	        // Current group is not the requested group, quit current group first
            if (!ExitGroup())
            {
                return false;
            }

	        return GroupEntry(GroupNo);
        }


        /// <summary>
        /// Byte 2 set to 1 with group byte 0 distinguishes this status query from GroupEntry(0),
        /// which sends byte 2 as 0. On success the group comes from reply byte 2 and the status
        /// flags from byte 1.
        /// </summary>
        bool GetCurrentGroupID()
        {
            byte[] buf = null;
            buf = new byte[4];

            buf[0] = 0;
            buf[1] = 0; 
            buf[2] = 1; 
            buf[3] = 0;

            byte[] rbuf = null;
            rbuf= new byte[4];
            rbuf[0] = 0; 
            rbuf[1] = 0;  
            rbuf[2] = 0; 
            rbuf[3] = 0;

            m_CurrentGroupID = 0xFF;
            if (!SendReceive(buf, rbuf)) 
            {
                return false;
            }
	
	        m_CurrentGroupID = rbuf[2];
	        m_AutoTest = (((rbuf[1] & 0x01)!=0)? true: false);
	        m_Tone     = (((rbuf[1] & 0x02)!=0)? true: false);
	        m_2WayAutoTest = (((rbuf[1] & 0x04)!=0)? true: false);
	        m_2WayMaster = (((rbuf[1] & 0x08)!=0)? true: false);
	        // Either bit of 0x30 counts as hold.
	        m_OnHold = (((rbuf[1] & 0x30)!=0)? true: false);
	           
	        return true; 

        }


        /// <summary>
        /// Tells the runtime not to run this object's finalizer.
        /// </summary>
        protected void ev()
        {
            GC.SuppressFinalize(this);
        }
    }

}
