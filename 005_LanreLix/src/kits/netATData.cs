using System;

namespace LanreLix.kits
{
    /// <summary>
    /// Front end that refreshes whichever auto-test source was attached with Init, preferring
    /// one-way, then two-way info, then two-way data.
    /// </summary>
    public class netATData
    {
        public bool m_RefreshInhibit;
        CAutoTest1WayData m_pAutoTest1Way;
        CAutoTest2WayInfo m_pAutoTest2WayInfo;
        CAutoTest2WayData m_pAutoTest2WayData;

        public netATData()
        {
            m_pAutoTest1Way = null;
            m_pAutoTest2WayInfo = null;
            m_pAutoTest2WayData = null;
            m_RefreshInhibit = false;
        }

        public void Init(CAutoTest2WayData at2d)
        {
            m_pAutoTest2WayData = at2d;
        }

        public void Init(CAutoTest2WayInfo at2i)
        {
            m_pAutoTest2WayInfo = at2i;
        }

        public void Init(CAutoTest1WayData at)
        {
            m_pAutoTest1Way = at;
        }
        /// <summary>
        /// Returns 0 when no two-way data source is attached.
        /// </summary>
        public int WavelengthNumber()
        {
            int k = 0;
            if (m_pAutoTest2WayData != null)
            {
                k = m_pAutoTest2WayData.GetWavelengthNumber();
            }
            return (k);
        }

        public bool GetCurrent()
        {
            // While inhibited, reports success without refreshing, so callers keep the last
            // transferred values.
            if (m_RefreshInhibit)
                return true;
            if (m_pAutoTest1Way != null)
            {
                return m_pAutoTest1Way.TransferATData();
            }
            else if (m_pAutoTest2WayInfo != null)
            {
                return m_pAutoTest2WayInfo.TransferATData(0);
            }
            else if (m_pAutoTest2WayData != null)
            {
                // Passing 0 keeps the current wavelength, and true waits for a fresh sequence
                // number, which can block for up to about 12 s.
                return m_pAutoTest2WayData.TransferATData(0, true);
            }
            else
                return false;
        }
        public void Release()
        {
            GC.SuppressFinalize(this);
        }
   }
}
