/*
 * Gives callers one interface over whichever auto-test source has been attached: a one-way data
 * object, a two-way info object or a two-way data object. Each Init overload fills only its own
 * slot, so several sources can be attached at once. GetCurrent refreshes the first attached source
 * in that order. The value accessors then read from the first attached source that has that value,
 * and return 0 when none does. While m_RefreshInhibit is set, GetCurrent skips the transfer, so
 * the accessors keep returning the values of the last transfer.
 */
using System;

namespace LanreLix.kits
{
    public class netATData
    {
        /// <summary>
        /// GetCurrent reports success without transferring anything while this is true.
        /// </summary>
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

        /// <summary>
        /// Each overload replaces only its own slot, so attaching one kind of source does not
        /// detach another.
        /// </summary>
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
        /// Only the two-way data source supplies this value; with any other source it is 0.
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

        public bool GetCurrent(bool withORL = false)
        {
            // A refresh that is held back still counts as success.
            if (m_RefreshInhibit)
                return true;
            // The one-way source wins whenever it is attached, even if two-way sources are
            // attached too.
            if (m_pAutoTest1Way != null)
            {
                return m_pAutoTest1Way.TransferATData();
            }
            else if (m_pAutoTest2WayInfo != null)
            {
                // Passing 0 keeps the info source's stored wavelength number.
                return m_pAutoTest2WayInfo.TransferATData(0);
            }
            else if (m_pAutoTest2WayData != null)
            {
                // Passing 0 keeps the current wavelength, and true waits for a fresh sequence
                // number, which can block for up to about 12 s; withORL waits one cycle more.
                return m_pAutoTest2WayData.TransferATData(0, true, withORL);
            }
            else
                return false;
        }
        // The values of the last transfer, from whichever source was attached; 0 when that
        // source holds no such value.
        public double Wavelength()
        {
            // v starts at 0, and the getters' bool results are ignored, so a missing source or a
            // failed read gives 0.
            double v = 0;
            if (m_pAutoTest1Way != null) m_pAutoTest1Way.GetWavelength(ref v);
            else if (m_pAutoTest2WayInfo != null) m_pAutoTest2WayInfo.GetWavelength(ref v);
            return v;
        }

        public double PowerReading()
        {
            double v = 0;
            // The two-way branch uses the data source's local reading, not the info source.
            if (m_pAutoTest1Way != null) m_pAutoTest1Way.GetPowerReading(ref v);
            else if (m_pAutoTest2WayData != null) m_pAutoTest2WayData.GetLocalPowerReading(ref v);
            return v;
        }

        public double SourcePower()
        {
            double v = 0;
            // SourcePower and Reference report the local end when the two-way info source is used.
            if (m_pAutoTest1Way != null) m_pAutoTest1Way.GetSourcePower(ref v);
            else if (m_pAutoTest2WayInfo != null) m_pAutoTest2WayInfo.GetLocalSourcePower(ref v);
            return v;
        }

        public double Reference()
        {
            double v = 0;
            if (m_pAutoTest1Way != null) m_pAutoTest1Way.GetReference(ref v);
            else if (m_pAutoTest2WayInfo != null) m_pAutoTest2WayInfo.GetLocalReference(ref v);
            return v;
        }

        public double RemoteSerialNo()
        {
            double v = 0;
            if (m_pAutoTest1Way != null) m_pAutoTest1Way.GetRemoteSerialNo(ref v);
            else if (m_pAutoTest2WayInfo != null) m_pAutoTest2WayInfo.GetRemoteSerialNo(ref v);
            return v;
        }

        public double RemoteReference()
        {
            double v = 0;
            // Only the two-way info source has a remote reference; the one-way source is not
            // consulted.
            if (m_pAutoTest2WayInfo != null) m_pAutoTest2WayInfo.GetRemoteReference(ref v);
            return v;
        }

        public double LocalReturnLoss()
        {
            double v = 0;
            // Return loss and remote power come only from the two-way data source.
            if (m_pAutoTest2WayData != null) m_pAutoTest2WayData.GetLocalReturnLossReading(ref v);
            return v;
        }

        public double RemotePowerReading()
        {
            double v = 0;
            if (m_pAutoTest2WayData != null) m_pAutoTest2WayData.GetRemotePowerReading(ref v);
            return v;
        }

        public double RemoteReturnLoss()
        {
            double v = 0;
            if (m_pAutoTest2WayData != null) m_pAutoTest2WayData.GetRemoteReturnLossReading(ref v);
            return v;
        }

        /// <summary>
        /// Only finalization is suppressed; the attached sources stay attached.
        /// </summary>
        public void Release()
        {
            GC.SuppressFinalize(this);
        }
   }
}
