/*
 * Exposes a connected meter's readings and settings through public methods that mostly wrap one
 * base-class call each, holding mut1 around it so calls from different threads run one at a time.
 * Finding a meter tries USB first and falls back to a serial search. Unlink stops the timer before
 * leaving the group and closing the link. A static timer, enabled only while the link is open,
 * raises DataReady events with a running sequence number. Auto-test methods fill base-class data
 * objects from the meter and wrap them in netATData.
 */
using System;
using static LanreLix.WELRAVIO;
using System.Runtime.InteropServices;
using System.Timers;
using System.Threading; // Mutex

namespace LanreLix.kits
{
public class  netMeter : welraVio
{

// local

		static int  sequenceNo;
		/// <summary>
		/// Static, so all instances share one timer and one tick count, and each new instance
		/// replaces the timer created by the one before.
		/// </summary>
		static System.Timers.Timer aTimer;
		//////////////////////////////////////////////////////////////////////
		//
		//
		//
		// public method
		//
		//
		//
		//////////////////////////////////////////////////////////////////////
		public netMeter()
		{
			// R1 becomes true only after every setup step succeeds, so if one throws, the finally
			// block suppresses finalization for the half-built object.
			bool R1 = false;

			try
			{

				// OnTimedEvent is static and fires through pEvents, so the events object set here
				// is the one that receives every later tick.
				pEvents = new CEvents();
				aTimer = new System.Timers.Timer();
				aTimer.Elapsed+=new ElapsedEventHandler(OnTimedEvent);
				R1=true;
			}
			finally
			{
				if (!R1)
				{
					ev();
				}
			}
		}
		public short FindMeter(byte try1stPort, int Baud)
		{
			short Result;
			int x;
			mut1.WaitOne();
			x=FindRS232Meter(try1stPort, 9600);
			mut1.ReleaseMutex();
			// The port result from FindRS232Meter is narrowed to short for the caller.
			Result = (short)x;
			return Result;
		}
		public short FindMeter()
		{

			short Result;
			mut1.WaitOne();
			// A USB meter reports 100; otherwise the serial search starts at port 1. The lock is
			// released first, because the serial overload takes it again itself.
			if (FindUSBMeter())
			{
				mut1.ReleaseMutex();
				Result = 100;
			}
			else
			{
				mut1.ReleaseMutex();
				Result = FindMeter(1, 9600);
			}


			return Result;
		}
		public void Unlink()
		{

			mut1.WaitOne();
			// Stopping the timer before closing keeps DataReady ticks from reaching listeners
			// after the link is gone.
			TimerOn(false);
			ExitGroup();
			close();
			mut1.ReleaseMutex();
		}
		[return: MarshalAs(UnmanagedType.U1)]
		public bool LinkState()
		{

			bool Result;
			mut1.WaitOne();
			Result = opened();
			mut1.ReleaseMutex();
			return Result;
		}
		public double LocalSerialNo([MarshalAs(UnmanagedType.U1)] bool bReread)
		{

			double Result=0.0;
			mut1.WaitOne();
			Result = GetLocalSerialNumber(bReread);
			mut1.ReleaseMutex();
			return Result;
		}
		public byte NumberOfWavelengths()
		{
			byte Result;
			mut1.WaitOne();
			Result = PM_GetNumberOfWavelengths();
			mut1.ReleaseMutex();
			return Result;
		}
		public double Wavelength()
		{
			double Result;
			// Reads wavelength id 0 through the overload, which takes the lock itself.
			Result = Wavelength((byte)0);
			return Result;
		}
		public void Wavelength(double newVal)
		{
			mut1.WaitOne();
			PM_SetWavelength(newVal);
			mut1.ReleaseMutex();
		}
		public double Wavelength(byte wavelengthId)
		{
			double Result;

			mut1.WaitOne();
			Result = PM_GetWavelength(wavelengthId);
			mut1.ReleaseMutex();
			return Result;
		}
		public void WavelengthDown()
		{

			mut1.WaitOne();
			PM_SelectWavelengthUpDown(false);
			mut1.ReleaseMutex();
		}
		public void WavelengthUp()
		{

			mut1.WaitOne();
			PM_SelectWavelengthUpDown(true);
			mut1.ReleaseMutex();
		}
		public double Power()
		{

			double Result;
			mut1.WaitOne();
			Result = PM_GetPowerReading();
			mut1.ReleaseMutex();
			return Result;
		}
		public void Reference(double newVal)
		{

			mut1.WaitOne();
			PM_SetReference(newVal);
			mut1.ReleaseMutex();
		}
		public double Reference()
		{

			double  Result;
			mut1.WaitOne();
			Result = PM_GetReference();
			mut1.ReleaseMutex();
			return Result;
		}
		public void RelativeMode([MarshalAs(UnmanagedType.U1)] bool newVal)
		{

			mut1.WaitOne();
			PM_SetRelMode(newVal);
			mut1.ReleaseMutex();
		}
		[return: MarshalAs(UnmanagedType.U1)]
		public bool RelativeMode()
		{

			bool Result;
			mut1.WaitOne();
			Result = PM_GetRelMode();
			mut1.ReleaseMutex();
			return Result;
		}
		[return: MarshalAs(UnmanagedType.U1)]
		public bool Hold()
		{

			bool Result;
			mut1.WaitOne();
			Result = PM_GetHold();
			mut1.ReleaseMutex();
			return Result;
		}
		public void Hold([MarshalAs(UnmanagedType.U1)] bool newVal)
		{

			mut1.WaitOne();
			PM_SetHold(newVal);
			mut1.ReleaseMutex();
		}
		public double ToneDetect()
		{

			double Result;
			mut1.WaitOne();
			Result = PM_GetTone();
			mut1.ReleaseMutex();
			return Result;
		}
		[return: MarshalAs(UnmanagedType.U1)]
		public bool AutoTestMode()
		{

			bool Result;

			mut1.WaitOne();
			Result = PM_GetAutoTestMode();
			mut1.ReleaseMutex();
			return Result;
		}
		[return: MarshalAs(UnmanagedType.U1)]
		public bool AutoTestTwoWayMode()
		{

			bool Result;

			mut1.WaitOne();
			Result = LT_GetAutoTest2WayMode();
			mut1.ReleaseMutex();
			return Result;
		}
		public netATData AutoTestData()
		{
			CAutoTest1WayData ATd = null;
            netATData _netATData = null;

			mut1.WaitOne();
			ATd = new CAutoTest1WayData();
			// The object is bound to this meter, filled by TransferATData, then wrapped. All three
			// steps run under the lock so no other call lands in the middle of the transfer.
			ATd.Init((WELRAVIO.welraVio)this);
			ATd.TransferATData();
			_netATData = new netATData();
			_netATData.Init(ATd);
			mut1.ReleaseMutex();
			return _netATData;
		}
		public netATData AutoTest2WayInfo(int WavelengthId)
		{
			CAutoTest2WayInfo p2info = null;
            netATData _netATData = null;

			mut1.WaitOne();
			p2info = new CAutoTest2WayInfo();
			p2info.Init((WELRAVIO.welraVio)this);
			p2info.TransferATData(WavelengthId);
			_netATData = new netATData();
			_netATData.Init(p2info);
			mut1.ReleaseMutex();
			return _netATData;
		}
		public netATData AutoTest2WayData(int WavelengthId)
		{
			CAutoTest2WayData d2data = null;
            netATData _netATData = null;

			mut1.WaitOne();
			d2data = new CAutoTest2WayData();
			d2data.Init((WELRAVIO.welraVio)this);
			d2data.TransferATData(WavelengthId, false);
			_netATData = new netATData();
			_netATData.Init(d2data);
			mut1.ReleaseMutex();
			return _netATData;
		}
		public double MemCount()
		{

			double Result;

			mut1.WaitOne();
			Result = UM_GetMemCount();
			mut1.ReleaseMutex();
			return Result;
		}
		public netMemCell MemLoc(double Index)
		{
			netMemCell cell = null;

			mut1.WaitOne();
			// The double index is cast to uint, dropping any fraction, so 3.7 reads cell 3.
			cell = UM_GetMemoryCell((uint)Index);
			mut1.ReleaseMutex();
			return cell;
		}
		public string MemTranslateToNumber(double index)
		{
			string Result;

			// Takes no lock, unlike its neighbours.
			Result = TranslateMemIndex((uint)index);

			return Result;
		}
		[return: MarshalAs(UnmanagedType.U1)]
		public bool SupportReturnLoss()
		{
			bool Result;

			mut1.WaitOne();
			Result = LT_SupportReturnLoss();
			mut1.ReleaseMutex();
			return Result;
		}
		[return: MarshalAs(UnmanagedType.U1)]
		public bool ReturnLossMode()
		{

			bool Result;
			mut1.WaitOne();
			Result = LT_GetReturnLossMode();
			mut1.ReleaseMutex();
			return Result;
		}
		public void ReturnLossMode([MarshalAs(UnmanagedType.U1)] bool onOff)
		{

			mut1.WaitOne();
			LT_SetReturnLossMode(onOff);
			mut1.ReleaseMutex();
		}
		public double ReturnLoss()
		{

			double Result;
			mut1.WaitOne();
			Result = LT_GetReturnLossReading();
			mut1.ReleaseMutex();
			return Result;
		}
		public byte CurrentDevice()
		{

			byte Result;
			mut1.WaitOne();
			Result = LS_GetCurrentDevice();
			mut1.ReleaseMutex();
			return Result;
		}
		public void CurrentDevice(byte newVal)
		{

			mut1.WaitOne();
			LS_SetCurrentDevice(newVal);
			mut1.ReleaseMutex();
		}
		public double DeviceWavelength()
		{
			double Result;
			byte devindex;
			mut1.WaitOne();
			// The current device is counted from 1, with 0 meaning none, and that case returns 0.
			// Device 2 maps to wavelength id 1. The nested overload takes mut1 again while it is
			// already held, so the lock must allow the same thread to re-enter.
			devindex = LS_GetCurrentDevice();
			Result = 0;
			if (devindex > 0)
			{
				Result = DeviceWavelength((byte)(devindex - 1));
			}
			mut1.ReleaseMutex();

			return Result;
		}
		public double DeviceWavelength(byte wavelengthId)
		{
			double Result;

			mut1.WaitOne();
			// Firmware below 420 counts ids from 1, so the id is raised by one: device 2 gives id
			// 1, which becomes 2. Id 255 would wrap to 0 in the byte.
			if (GetFirmwareVersion() < 420)
			{
				wavelengthId += 1;
			}
			Result = LS_GetDeviceWavelength(wavelengthId);
			mut1.ReleaseMutex();
			return Result;
		}
		public byte DeviceCount()
		{
			byte Result = 0;
			mut1.WaitOne();
			Result = LS_GetNumberOfDevices();
			mut1.ReleaseMutex();
			return Result;
		}

		// Timer

		public void TimerInterval(double newVal)
		{
			// Sets the interval in milliseconds without taking the lock. System.Timers.Timer
			// rejects values of zero or less.
			aTimer.Interval = newVal;
		}
		public void TimerOn([MarshalAs(UnmanagedType.U1)] bool newVal)
		{
			mut1.WaitOne();
			// With the link closed the timer is always disabled, whatever the caller asked for.
			// LinkState takes mut1 again while it is held here.
			if (!LinkState())
			{
				newVal = false;
			}
			aTimer.Enabled = newVal;
			mut1.ReleaseMutex();
		}
		[return: MarshalAs(UnmanagedType.U1)]
		public bool TimerOn()
		{
			bool Result;
			// Reads the shared timer's state without taking the lock.
			Result = aTimer.Enabled;
			return Result;
		}
		/// <summary>
		/// Each tick of the timer tells the listeners that new data can be read, with a running
		/// count of the ticks.
		/// </summary>
		private static void OnTimedEvent(object source, ElapsedEventArgs e)
		{
			// The static count starts at 0, so the first tick sends 1.
			pEvents.Fire_DataReadyEvent(++sequenceNo);
		}
		/// <summary>
		/// Called from the constructor's finally block only when setup failed.
		/// </summary>
		void ev()
		{
			System.GC.SuppressFinalize(this);
		}
		/// <summary>
		/// Public counterpart to ev that also suppresses finalization for this instance.
		/// </summary>
		public void ey()
		{
			System.GC.SuppressFinalize(this);
		}
	}
}
