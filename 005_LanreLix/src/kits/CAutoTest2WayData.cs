/*
 * Decodes power and return-loss readings from a 16-byte two-way auto-test record that
 * TransferATData copies from the instrument object given to Init. The getters return false and
 * leave 0.0 until a transfer has fully succeeded, and each transfer clears that state before it
 * starts. Byte 0 of the record says whether this unit is master, and that role swaps which byte
 * pairs count as local and which as remote. When a new reading is requested, the transfer polls
 * until the record's sequence byte differs from the last accepted one.
 */
using System;
using System.Threading;
    
// An instance of CAutoTest2WayData is a wrapper for AT2_DATA struct in SET.H

namespace kits
{
    public class CAutoTest2WayData
    {
        WELRAVIO.welraVio m_pWelraVio;

        /// <summary>
        /// Byte 0 is the role, byte 1 the record type and byte 2 the sequence number; the getters
        /// decode pairs from bytes 4 to 13.
        /// </summary>
        byte[] Spaces;

        bool m_TwoWayMaster;
        bool m_DataReady;

        /// <summary>
        /// Starts at 0, so on the first new-reading transfer a record whose sequence byte is 0
        /// makes the transfer wait.
        /// </summary>
        byte m_SequenceNumber;

        /// <summary>
        /// Holds the last positive wavelength number passed in, so passing 0 or less reads the same
        /// wavelength again.
        /// </summary>
        int m_WavelengthNumber;

        public CAutoTest2WayData()
        {
            m_pWelraVio = null;
            m_DataReady = false;
            m_WavelengthNumber = 0;
            Spaces = new byte[16];
        }

        public int GetWavelengthNumber()
        {
            return (m_WavelengthNumber);
        }

        public unsafe bool GetLocalPowerReading(Double* Reading)
        {
            *Reading = 0.0;
            if (!m_DataReady)
                return false;
            // Master reads pair 6/8 and slave reads pair 4/5; the remote getter uses the opposite
            // pair, so local and remote swap when the role changes.
            if(m_TwoWayMaster)
                *Reading = Module1.SpecialSigned2Double((Byte)Spaces[6],(Byte)Spaces[8]);
            else
                *Reading = Module1.SpecialSigned2Double((Byte)Spaces[4],(Byte)Spaces[5]);
            return true;
        }

        public unsafe bool GetRemotePowerReading(Double* Reading)
        {
            *Reading = 0.0;
            if (!m_DataReady)
                return false;
            if (!m_TwoWayMaster)
                *Reading = Module1.SpecialSigned2Double((Byte)Spaces[6], (Byte)Spaces[8]);
            else
                *Reading = Module1.SpecialSigned2Double((Byte)Spaces[4], (Byte)Spaces[5]);
            return true;
        }

        // Return Loss
        public unsafe bool GetLocalReturnLossReading(Double* Reading)
        {
            *Reading = 0.0;
            // Only the local return loss getter checks instrument support; it also dereferences
            // m_pWelraVio, so Init must come first.
            if (!m_pWelraVio.LT_SupportReturnLoss())
                return false;
            if (!m_DataReady)
                return false;
            // Return loss uses pairs 9/10 and 12/13, swapped by role in the same way as power.
            if(m_TwoWayMaster)
                *Reading = Module1.SpecialSigned2Double((Byte)Spaces[9],(Byte)Spaces[10]);
            else
                *Reading = Module1.SpecialSigned2Double((Byte)Spaces[12],(Byte)Spaces[13]);
            return true;
        }

        public unsafe bool GetRemoteReturnLossReading(Double* Reading)
        {
            *Reading = 0.0;
            if (!m_DataReady)
                return false;
            if (!m_TwoWayMaster)
                *Reading = Module1.SpecialSigned2Double((Byte)Spaces[9], (Byte)Spaces[10]);
            else
                *Reading = Module1.SpecialSigned2Double((Byte)Spaces[12], (Byte)Spaces[13]);
            return true;
        }

        public bool TransferATData(int wavelengthNumber, bool bNewReading)
        {
            m_DataReady = false;
            if (m_pWelraVio == null)
                return false;
            if (wavelengthNumber > 0)
            {
                m_WavelengthNumber = wavelengthNumber;
            }

            if (!m_pWelraVio.LT_GetAutoTest2WayDataBuffer(Spaces, m_WavelengthNumber))
                return false;
            if (Spaces[1] != (Byte)Module1.tag_at2mtype.AT2_DATA)
                return false;
            if (bNewReading)
            {
                int waitCounter = 0;
                while (Spaces[2] == m_SequenceNumber)
                {
                    // The value is compared before it is incremented, so up to 61 polls 200 ms
                    // apart, about 12 s, run before the transfer gives up with no data ready.
                    if (waitCounter++ > 60)
                        return false;
                    Thread.Sleep(200);
                    if (!m_pWelraVio.LT_GetAutoTest2WayDataBuffer(Spaces, m_WavelengthNumber))
                        return false;
                }
                // After the sequence changes, one more pause and re-read are taken, so the stored
                // record is the later read.
                Thread.Sleep(200);
                if (!m_pWelraVio.LT_GetAutoTest2WayDataBuffer(Spaces, m_WavelengthNumber))
                    return false;
            }
            // Role and sequence come from the final buffer; the type byte is checked only on the
            // first read, not on the later ones.
            m_TwoWayMaster = Spaces[0] == (Byte)Module1.tag_atmtype.LOCAL_MASTER ? true : false;
            m_SequenceNumber = Spaces[2];
            m_DataReady = true;
            return true;
        }

        public void Init(WELRAVIO.welraVio pWelraVio)
        {
            m_pWelraVio = pWelraVio;
        }
    }
}
