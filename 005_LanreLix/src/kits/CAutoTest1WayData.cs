/*
 * Holds one auto-test result block read from a welraVio device and decodes fields from it. After
 * Init, TransferATData fills a 16-byte buffer from PM_GetAutoTestBuffer and marks it ready only
 * when byte 1 is 4; each getter returns false until then and otherwise decodes fixed offsets with
 * kiDevice converters.
 */
using WELRAVIO;

namespace kits
{
    public class CAutoTest1WayData
    {
       
        private welraVio m_pWelraVio = null;
        /// <summary>
        /// Four packets laid out by SendReceiveTrain, so bytes 7, 11 and 15 are never filled; every
        /// offset read below is a data byte.
        /// </summary>
        private byte[] Spaces;
        private bool m_DataReady = false;

        public CAutoTest1WayData()
        {
            m_pWelraVio = null;
            m_DataReady = false;
            Spaces = new byte[16];
        }

        /// <summary>
        /// Unlike the other getters, leaves *Lambda unchanged when no data is ready.
        /// </summary>
        public unsafe bool GetWavelength(double* Lambda)
        {
            if (!m_DataReady)
            {
                return false;
            }

            *Lambda = kiDevice.Codebyte2Wavelength(Spaces[4], Spaces[2]);

            return true;
        }
        
        public unsafe bool GetSourcePower(double* Power)
        {
            *Power = 0.0;
            if (!m_DataReady)
            {
                return false;
            }

            *Power = kiDevice.ConvertModFix(Spaces[8],Spaces[9]);
            return true;
        }

        public unsafe bool GetReference(double* Ref)
        {
            *Ref = 0.0;
            if (!m_DataReady)
            {
                return false;
            }

            *Ref = kiDevice.SpecialSigned2Double(Spaces[13], Spaces[14]);

            return true;
        }

        /// <summary>
        /// The two bytes come from different packets: offset 10 is the last data byte of the third
        /// and 12 the first of the fourth.
        /// </summary>
        public unsafe bool GetPowerReading(double* Reading)
        {
           
            *Reading = 0.0;
            if (!m_DataReady)
            {
                return false;
            }
            
            *Reading = kiDevice.SpecialSigned2Double(Spaces[10], Spaces[12]);

            return true;
        }
        
        /// <summary>
        /// Byte 5 is the high byte and byte 6 the low: 0x01, 0x2C gives 300.
        /// </summary>
        public unsafe bool GetRemoteSerialNo(double* r_sn)
        {
            *r_sn = 0;
            if (!m_DataReady)
            {
                return false;
            }

            *r_sn = (uint)(Spaces[6] | (Spaces[5] << 8));

            return true;
        }

        /// <summary>
        /// Clears the ready flag first, so a failed transfer also hides data from an earlier one.
        /// </summary>
        public bool TransferATData()
        {
            m_DataReady = false;

            if (m_pWelraVio == null)
            {
                return false;
            }

            if (!m_pWelraVio.PM_GetAutoTestBuffer(Spaces))
            {
                return false;
            }

            if (Spaces[1] != 4)
            {
                return false;
            }

            m_DataReady = true;

            return true;
        }

        public void Init(welraVio pWelraVio)
        {
            m_pWelraVio = pWelraVio;
        }
    }
}
