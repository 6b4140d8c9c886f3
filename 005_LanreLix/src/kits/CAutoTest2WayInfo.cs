/*
 * Decodes a 20-byte two-way auto-test info record: the wavelength, source power, reference and
 * return-loss offset for each end, plus the remote serial number. Init supplies the instrument
 * object, and TransferATData fetches the serial number once and then refills the buffer for the
 * stored wavelength number. The getters read the buffer only after a successful transfer. Byte 0
 * decides whether this unit is master; the master's own values sit in bytes 4 to 10 and the other
 * end's in bytes 12 to 18, so local and remote getters pick opposite groups.
 */
using System;

namespace kits
{
    // An instance of CAutoTest2WayInfo is a wrapper for AT2_AT2INFO struct in SET.H
    public class CAutoTest2WayInfo
    {
        WELRAVIO.welraVio m_pWelraVio;

        /// <summary>
        /// Byte 0 is the role, byte 1 the record type, bytes 1 and 2 the wavelength code, then the
        /// two groups of value pairs.
        /// </summary>
        byte[] Spaces;

        /// <summary>
        /// -1 means not fetched yet; once fetched it is kept, even if later transfers fail.
        /// </summary>
        int m_RemoteSerialNumber;
        bool m_TwoWayMaster;
        bool m_DataReady;

        int m_WavelengthNumber;

        public CAutoTest2WayInfo()
        {
            m_pWelraVio = null;
            m_DataReady = false;
            m_RemoteSerialNumber = -1;
            m_WavelengthNumber = 0;
            Spaces=new byte[20];

        }

        /// <summary>
        /// Unlike the other getters, this one leaves Lambda untouched when no data is ready. It
        /// reads the same bytes for either role.
        /// </summary>
        public unsafe bool GetWavelength(Double* Lambda)
        {
            if (!m_DataReady)
                return false;
            *Lambda = Module1.Codebyte2Wavelength((Byte)Spaces[2],(Byte)Spaces[1]);
            return true;
        }

        public unsafe bool GetLocalSourcePower(Double* Power)
        {
            *Power = 0.0;
            if (!m_DataReady)
                return false;
            // Master local pairs are 4/5, 6/8 and 9/10; slave local pairs are 12/13, 14/16 and
            // 17/18. Each remote getter takes the opposite set.
            if (m_TwoWayMaster)
            {
                *Power = Module1.SpecialSigned2Double((Byte)Spaces[4], (Byte)Spaces[5]);
            }
            else
            {
                *Power = Module1.SpecialSigned2Double((Byte)Spaces[12], (Byte)Spaces[13]);
            }
            return true;
        }

        public unsafe bool GetLocalReference(Double* Ref)
        {
            *Ref = 0.0;
            if (!m_DataReady)
                return false;
            if (m_TwoWayMaster)
            {
                *Ref = Module1.SpecialSigned2Double((Byte)Spaces[6], (Byte)Spaces[8]);
            }
            else
            {
                *Ref = Module1.SpecialSigned2Double((Byte)Spaces[14], (Byte)Spaces[16]);
            }
            return true;
        }

        public unsafe bool GetLocalReturnLossOffset(Double* Reading)
        {
            *Reading = 0.0;
            if (!m_DataReady)
                return false;
            if (m_TwoWayMaster)
                *Reading = Module1.SpecialSigned2Double((Byte)Spaces[9], (Byte)Spaces[10]);
            else
                *Reading = Module1.SpecialSigned2Double((Byte)Spaces[17], (Byte)Spaces[18]);
            return true;
        }

        public unsafe bool GetRemoteSourcePower(Double* Power)
        {
            *Power = 0.0;
            if (!m_DataReady)
                return false;
            if (!m_TwoWayMaster)
            {
                *Power = Module1.SpecialSigned2Double((Byte)Spaces[4], (Byte)Spaces[5]);
            }
            else
            {
                *Power = Module1.SpecialSigned2Double((Byte)Spaces[12], (Byte)Spaces[13]);
            }
            return true;
        }

        public unsafe bool GetRemoteReference(Double* Ref)
        {
            *Ref = 0.0;
            if (!m_DataReady)
                return false;
            if (!m_TwoWayMaster)
            {
                *Ref = Module1.SpecialSigned2Double((Byte)Spaces[6], (Byte)Spaces[8]);
            }
            else
            {
                *Ref = Module1.SpecialSigned2Double((Byte)Spaces[14], (Byte)Spaces[16]);
            }
            return true;
        }

        public unsafe bool GetRemoteReturnLossOffset(Double* Reading)
        {
            *Reading = 0.0;
            if (!m_DataReady)
                return false;
            if (!m_TwoWayMaster)
                *Reading = Module1.SpecialSigned2Double((Byte)Spaces[9], (Byte)Spaces[10]);
            else
                *Reading = Module1.SpecialSigned2Double((Byte)Spaces[17], (Byte)Spaces[18]);
            return true;
        }

        public unsafe bool GetRemoteSerialNo(Double* r_sn)
        {
            *r_sn = -1.0;
            if (!m_DataReady)
                return false;
            *r_sn = (Double)m_RemoteSerialNumber;
            return true;
        }

        public bool TransferATData(int wavelengthNumber)
        {
            m_DataReady = false;
            if (m_pWelraVio == null)
                return false;
            // This happens before the buffer read, so a failed buffer read still leaves the serial
            // number cached. A negative result is fetched again on the next call.
            if (m_RemoteSerialNumber < 0) // Transfer it only once
            {
                m_RemoteSerialNumber = (int)m_pWelraVio.LT_GetRemoteSerialNumber();
            }
            if (wavelengthNumber > 0)
            {
                m_WavelengthNumber = wavelengthNumber;
            }

            if (!m_pWelraVio.LT_GetAutoTest2WayInfoBuffer(Spaces, m_WavelengthNumber))
                return false;
            // The comparison is numeric, so every type value at or below AT2_AT2INFO passes.
            if (Spaces[1] > (Byte)Module1.tag_at2mtype.AT2_AT2INFO)  // Must be AT2_AT2INFO type or AT2_DATA
                return false;
            // Each call reads the buffer once, with no wait for a new sequence number.
            m_TwoWayMaster = (Spaces[0] == (Byte)Module1.tag_atmtype.LOCAL_MASTER) ? true : false;

            m_DataReady = true;
            return true;
        }

        public void Init(WELRAVIO.welraVio pWelraVio)
        {
            m_pWelraVio = pWelraVio;
        }

    }
}
