/*
 * Drives a controller through the native ftMscLib library over a COM port. It opens the device,
 * reads inputs and counters, sets lamp and motor outputs, and offers blocking wait helpers for
 * simple control programs. OpenController must run first: it clears the per-device tables and
 * starts a background thread that polls every 99 ms. That thread switches off a motor once its
 * counter reaches the target that StartMotor or StartTwins wrote into zielListe, or once its
 * watched end switch closes. The public calls and the thread share zielListe, endListe and the
 * FOpen and FNotHalt flags. A halt request, the Escape key or a cleared FOpen ends the thread,
 * which then stops every motor and leaves FNotHalt true so that Finish, Pause and the wait loops
 * return.
 */
using System;
using System.Text;
using System.Threading;
using System.Runtime.InteropServices;

namespace FishFaceTX {

/// <summary>
/// FishFace raises its own errors as this type, with a message of the form Prefix.Method. KeinOpen
/// means the controller is not open. ControllerProblem means a library call did not return txOK.
/// InterfaceProblem is used when Finish or WaitForInput replaces a failed input read.
/// </summary>
public class FishFaceException : System.ApplicationException {

	public FishFaceException() {}
	public FishFaceException(string message) : base(message) {}
	public FishFaceException(string message, Exception inner) : base(message, inner) {}
}

public enum Inp {
	/// <summary>
	/// I0 is -1 and means "no input": Finish and WaitForCount skip the input check for negative
	/// values. I1..I8 map to 0..7 and C1..C4 to 8..11, so subtracting C1 from a C value gives the
	/// counter index 0..3.
	/// </summary>
	I0 = -1, I1, I2, I3, I4, I5, I6, I7, I8, C1, C2, C3, C4
}

/// <summary>
/// Main..Ext8 are 0..8. This is the row index into the 9-row tables firstTime, zielListe,
/// startListe and endListe, and the device id passed to the library.
/// </summary>
public enum Dev {
	Main, Ext1, Ext2, Ext3, Ext4, Ext5, Ext6, Ext7, Ext8
}

/// <summary>
/// M1..M4 are 0..3. The same number selects the motor, the counter that StartMotor resets and the
/// counter thread reads for it, and, in StartRobMotor, input I1..I4 as the end switch.
/// </summary>
public enum Mot {
	M1, M2, M3, M4
}

public enum Cnt {
	C1, C2, C3, C4
}

/// <summary>
/// O1..O8 are 0..7 and go to SetOutPwmValues as the output index.
/// </summary>
public enum Out {
	O1, O2, O3, O4, O5, O6, O7, O8
}

public enum Dir {
	/// <summary>
	/// On is the same value as Left, so Left also switches a lamp on and On drives a motor Left.
	/// </summary>
	Off, Left, Right, On = Left
}

/// <summary>
/// Holds one controller connection. OpenController must succeed before the input, counter, output
/// and wait calls, which throw a KeinOpen error while FOpen is false.
/// </summary>
public class FishFace {

/// <summary>
/// Virtual key code of the Escape key, polled by the counter thread through GetAsyncKeyState.
/// </summary>
protected const uint ESCAPE = 27;

const uint		txOK = 0;			// Returncode for succesfull transfer
/// <summary>
/// Milliseconds slept per pass in Pause, WaitForCount and WaitForInput.
/// </summary>
const uint      txPollInterval = 10;
/// <summary>
/// Milliseconds. This is the counter thread's poll period and the pause after configuring an input,
/// resetting a counter or stopping twins.
/// </summary>
const int       txWarten = 99;

const int 		modeVolt = 0;		// Voltage measurement
const int 		modeOhm = 1;		// Ohm measurement
const int 		modeDist = 3;		// Ultra sound distance measurement

/// <summary>
/// Background thread running CounterLoop, created anew by each OpenController. As a background
/// thread it does not keep the process alive.
/// </summary>
Thread			counterThread;

/// <summary>
/// ftHandle is returned by ftxOpenComDevice and passed to every later library call. errCode
/// receives the open error, which OpenController checks instead of the handle.
/// </summary>
uint 			ftHandle, errCode;
/// <summary>
/// FOpen is true between a successful OpenController and CloseController, and most failed library
/// calls clear it. FNotHalt is the halt flag shared with the counter thread: true ends its loop,
/// and the thread sets it true again when the loop exits.
/// </summary>
bool			FOpen, FNotHalt;

//*********************************************************************
//* private members of TX mscLib
//*********************************************************************
[DllImport("ftMscLib.dll")]
private static extern uint ftxGetLibVersionStr(StringBuilder sb, uint len);

[DllImport("ftMscLib.dll")]
private static extern uint GetAvailableComPorts(int selectMode);

[DllImport("ftMscLib.dll")]
private static extern uint EnumComPorts(uint idx, StringBuilder comStr, uint maxlen);

[DllImport("ftMscLib.dll")]
private static extern uint ftxInitLib();

[DllImport("ftMscLib.dll")]
private static extern uint ftxCloseLib();

[DllImport("ftMscLib.dll")]
private static extern uint ftxOpenComDevice(String ComName, uint Baud, ref uint err);

[DllImport("ftMscLib.dll")]
private static extern uint ftxCloseDevice(uint ftHandle);

[DllImport("ftMscLib.dll")]
private static extern uint ftxStartTransferArea(uint ftHandle);

[DllImport("ftMscLib.dll")]
private static extern uint ftxStopTransferArea(uint ftHandle);

[DllImport("ftMscLib.dll")]
private static extern uint SetOutPwmValues(uint ftHandle, int devId, int outId, int duty);

[DllImport("ftMscLib.dll")]
private static extern uint SetFtMotorConfig(uint ftHandle, int devId, int MotorId, bool status);

[DllImport("ftMscLib.dll")]
private static extern uint SetOutMotorValues(uint ftHandle, int devId, int MotorId, int duty_p, int duty_m, bool brake);

[DllImport("ftMscLib.dll")]
private static extern uint SetMotorExConfig(uint ftHandle, int devId, int MotorId, int duty_p, int direction,
                                    int SlaveId, int pulsCount);

[DllImport("ftMscLib.dll")]
private static extern uint StopMotorExConfig(uint ftHandle, int devId, int MotorId, bool status);

[DllImport("ftMscLib.dll")]
private static extern uint StopMotorExConfig(uint ftHandle, int devId);

[DllImport("ftMscLib.dll")]
private static extern uint SetFtUniConfig(uint ftHandle, int devId, int ioId, int mode, bool digital);

[DllImport("ftMscLib.dll")]
private static extern uint SetFtCntConfig(uint ftHandle, int devId, int cntId, int mode);

[DllImport("ftMscLib.dll")]
private static extern uint GetInIOValue(uint ftHandle, int devId, int ioId, ref short Value, ref bool overrun);

[DllImport("ftMscLib.dll")]
private static extern uint GetInCounterValue(uint ftHandle, int devId, int cntId, ref short count, ref bool state);

[DllImport("ftMscLib.dll")]
private static extern uint SetOutCounterReset(uint ftHandle, int devId, int cntId);



//*********************************************************************
//* private members of the windows kernel
//*********************************************************************
[DllImport("kernel32")]
protected static extern void Sleep(uint mSek);

[DllImport("kernel32")]
protected static extern uint GetTickCount();

[DllImport("user32")]
protected static extern uint GetAsyncKeyState(uint vKey);



//*********************************************************************
//*    Private 
//*********************************************************************

bool[,]		firstTime = new bool[9,12];
/// <summary>
/// Per device and motor, the counter target the counter thread enforces; 0 means the motor is not
/// watched. StartMotor and StartTwins set it. The thread clears it on reaching the target, and
/// StopTwins and each new StartMotor clear it too.
/// </summary>
int[,]		zielListe = new int[9,4];
/// <summary>
/// Per device and motor, the target of the last counted start, kept for WaitForMotor until it has
/// been collected; the counter thread does not clear it.
/// </summary>
int[,]		startListe = new int[9,4];
/// <summary>
/// Set by StartRobMotor for a motor driving Left: the counter thread also stops it when its end
/// switch (input Ik for motor Mk) closes. The watch ends with the target.
/// </summary>
bool[,]		endListe = new bool[9,4];

/// <summary>
/// When true, the polling and I/O methods call Application.DoEvents so a Windows Forms program
/// keeps handling messages. It stays false until OpenController.
/// </summary>
bool		FDoEvents = true;


//*********************************************************************
//*    constructor
//*********************************************************************
public FishFace()
{
	// The object starts closed and not halted, with message pumping off, and does not talk to the
	// controller until OpenController.
	FOpen = false;
	FNotHalt = false;
	FDoEvents = false;
}


//*********************************************************************
//*    Properties
//*********************************************************************
public bool NotHalt
{
	// Setting true stops the counter thread, which then switches off all motors. It also makes
	// Finish return true and makes Pause and the wait loops return early. OpenController sets it
	// back to false.
	get { return FNotHalt;}
	set { FNotHalt = value;}
}

public static string Version
{
	get { return "5.0.0.0"; }
}

public static string LibVersion
{
	get
	{
		uint rc;
		StringBuilder sb = new StringBuilder(26);
	
		// The buffer holds 26 characters and the library is told 25, leaving room for a
		// terminator. Any code other than txOK yields null.
		rc = ftxGetLibVersionStr(sb, 25);
		if(rc != FishFace.txOK) return null;
		else return sb.ToString();
	}
}


//*********************************************************************
//*    Communication with the TX Controller
//*********************************************************************
public void OpenController(String ComName)
{
uint rc;
 
	// Each of the three steps throws on failure without touching FOpen, so a failed open leaves
	// FOpen as it was.
	rc = ftxInitLib();
	if (rc != FishFace.txOK) 
		throw new FishFaceException("ControllerProblem.Open");
	
	// The COM port is opened at 38400 baud. Success is judged from errCode, not from the returned
	// handle.
	ftHandle = ftxOpenComDevice(ComName, 38400, ref errCode);
	if (errCode != 0) 
		throw new FishFaceException("ControllerProblem.Open");
	

	rc = ftxStartTransferArea(ftHandle);
	if (rc != FishFace.txOK) 
		throw new FishFaceException("ControllerProblem.Open");

    // The tables are cleared so that inputs are configured again and no stale motor targets are
    // watched or collected after a reopen.
    for (int i = 0; i < 9; i++) 
        {
        for (int j = 0; j < 12; j++) firstTime[i, j] = false;
        for (int j = 0; j < 4; j++) { zielListe[i, j] = 0; startListe[i, j] = 0; }
        }

	// Clearing the halt flag here lets the controller be reopened after a halt or a close, since
	// both leave FNotHalt true.
	FNotHalt = false;
	FOpen = true;
	FDoEvents = true;
	Thread.Sleep(495);

	counterThread = new Thread(CounterLoop);
	counterThread.IsBackground = true;
	counterThread.Start();

}


/// <summary>
/// Runs on counterThread. Every 99 ms it scans all 9 devices and 4 motors. For each positive target
/// it reads the motor's counter and, when an end watch is set, input Ik. Reaching the target or a
/// nonzero input switches the motor off and clears its target and watch. startListe is left for
/// WaitForMotor.
/// </summary>
private void CounterLoop()
{
int trgVal;
short cValue = 0, iValue;
bool overrun = false;

	// The loop runs while the controller is open and not halted. Any nonzero GetAsyncKeyState
	// result for Escape ends it too.
	while (FOpen && !FNotHalt && GetAsyncKeyState(FishFace.ESCAPE) == 0)
	    {
	    for (int dev = 0; dev < 9; dev++) 
	        {
	        for (int m = 0; m < 4; m++) 
	            {
	            trgVal = zielListe[dev, m];
	    	    if (trgVal > 0) 
	    		    {
                	// iValue is reset to 0 for each motor, so a motor without an end watch is
                	// stopped only by its count.
                	GetInCounterValue(ftHandle, dev, m, ref cValue, ref overrun);
                	iValue = 0;
                	if (endListe[dev, m]) GetInIOValue(ftHandle, dev, m, ref iValue, ref overrun);
                    // Because the comparison is >=, overshooting between polls still stops the
                    // motor. A closed end switch stops a watched motor too.
                    if (cValue >= trgVal || iValue != 0) 
                    	{
                    	SetOutMotorValues(ftHandle, dev, m, 0, 0, false);
                    	zielListe[dev, m] = 0;
                    	endListe[dev, m] = false;
                    	}
    		        }
                }
            }
        Thread.Sleep(FishFace.txWarten);
        }

	// On leaving the loop, whatever the cause, all 36 motor outputs on the 9 devices are set to
	// zero duty without brake.
	for (int dev = 0; dev < 9; dev++) 
	    {
	    for (int m = 0; m < 4; m++) 
	        {
                SetOutMotorValues(ftHandle, dev, m, 0, 0, false);
            }
        }
	// Setting the halt flag makes pending Pause, Finish and wait loops return. This also covers a
	// loop that ended by Escape or a cleared FOpen.
	FNotHalt = true;
}

public void CloseController()
{
uint rc;

	// Calling this when not open does nothing. FOpen is cleared only after all three library steps
	// succeed, so a throw leaves the object marked open with the halt flag set.
	if (FOpen) 
	    {
        // This makes the counter thread leave its loop and switch the motors off. The sleep that
        // follows covers one of its poll periods before the device is closed.
        FNotHalt = true;
        Thread.Sleep(FishFace.txWarten);

		rc = ftxStopTransferArea(ftHandle);
		if (rc != FishFace.txOK) 
			throw new FishFaceException("ControllerProblem.Close");
		
		rc = ftxCloseDevice(ftHandle);
		if (rc != FishFace.txOK) 
			throw new FishFaceException("ControllerProblem.Close");

		rc = ftxCloseLib();
		if (rc != FishFace.txOK) 
            throw new FishFaceException("ControllerProblem.Close");

		FOpen = false;
	    }
}


/// <summary>
/// Passes Type to GetAvailableComPorts and returns its result unchanged. NextConnection then reads
/// one port name per index.
/// </summary>
public uint Connections(int Type) 
{
	return GetAvailableComPorts(Type);
}

public string NextConnection(uint Nr) 
{
	// EnumComPorts fills a 112-character buffer for index Nr. Its return code is discarded and the
	// buffer's content is returned.
	StringBuilder sb = new StringBuilder(112);
	EnumComPorts(Nr, sb, 112);
	return sb.ToString();
}

//*********************************************************************
//*    Program control functions
//*********************************************************************
public bool Finish()
{
	return Finish(Inp.I0);
}

public bool Finish(Inp InputNr)
{
    return Finish(Dev.Main, InputNr);
}

/// <summary>
/// Meant to be polled in a program's main loop. It returns true once halted, true if the given
/// input is on, and false otherwise. With I0 it returns false unless halted.
/// </summary>
public bool Finish(Dev devId, Inp InputNr)
{
bool rc;

	if (FDoEvents) System.Windows.Forms.Application.DoEvents();
	if (!FOpen) throw new FishFaceException("KeinOpen.Finish");
	if (FNotHalt) return true;

	try 
 		{
		// The >= 0 test short-circuits for I0 (-1), so GetInput is never called with a negative
		// index here.
		if(InputNr >= 0 && GetInput(devId, InputNr)) rc = true; else rc = false;
		} 
	catch (FishFaceException) 
		{
		// A failed read marks the controller closed and is rethrown as InterfaceProblem, without
		// the inner exception.
		FOpen = false;
		throw new FishFaceException("InterfaceProblem.Finish");
		}
	return rc;
}


/// <summary>
/// Waits mSek milliseconds in 10 ms slices, pumping messages, and returns early on halt. The
/// elapsed time is a uint difference, which stays correct across a GetTickCount wrap in C#'s
/// default unchecked arithmetic: t0 = 4294967290 and a later tick of 4 give 10. The body runs at
/// least once, so an mSek of 0 or below still sleeps one slice.
/// </summary>
public void Pause(int mSek)
{
uint t0;
    
	t0 = GetTickCount();
	do 
 		{
 		if (FDoEvents) System.Windows.Forms.Application.DoEvents();
 		if (FNotHalt) return;
		Sleep(FishFace.txPollInterval);
 		} 
 	while ((GetTickCount() - t0) < mSek);
}



//*********************************************************************
//*    Input functions
//*********************************************************************

public int GetAnalog(Inp InputNr)
{
    return GetAnalog(Dev.Main, InputNr);
}

/// <summary>
/// Reads an input as a raw analog value with the input configured once in Ohm mode.
/// </summary>
public int GetAnalog(Dev devId, Inp InputNr)
{
uint rc;
short cValue = 0;
bool overrun = false;

	if (FDoEvents) System.Windows.Forms.Application.DoEvents();
	if (!FOpen) throw new FishFaceException("KeinOpen.GetAnalog");

	// firstTime[dev, input] is shared by all input readers. The mode set by whichever method first
	// reads an input stays until OpenController clears the table. Each new configuration is
	// followed by a 99 ms sleep.
	if (!firstTime[(int)devId, (int)InputNr]) 
		{
		rc = SetFtUniConfig(ftHandle, (int)devId, (int)InputNr, FishFace.modeOhm, false);	// Analog Input
		if (rc != FishFace.txOK) 
			{
			FOpen = false;
			throw new FishFaceException("ControllerProblem.GetAnalog");
			}
		Sleep(FishFace.txWarten);
		firstTime[(int)devId, (int)InputNr] = true;
		}
	
	rc = GetInIOValue(ftHandle, (int)devId, (int)InputNr, ref cValue, ref overrun);
	if (rc != FishFace.txOK) 
		{
		FOpen = false;
		throw new FishFaceException("ControllerProblem.GetAnalog");
		}
	
	return cValue;
}


public int GetDistance(Inp InputNr)
{
    return GetDistance(Dev.Main, InputNr);
}

/// <summary>
/// Follows the same pattern as GetAnalog, with the input configured in distance mode. The reading
/// is returned as the library gives it.
/// </summary>
public int GetDistance(Dev devId, Inp InputNr)
{
uint rc;
short cValue = 0;
bool overrun = false;

	if (FDoEvents) System.Windows.Forms.Application.DoEvents();
	if (!FOpen) throw new FishFaceException("KeinOpen.GetDistance");

	if (!firstTime[(int)devId, (int)InputNr]) 
		{
		rc = SetFtUniConfig(ftHandle, (int)devId, (int)InputNr, FishFace.modeDist, false);	// Distance
		if (rc != FishFace.txOK) 
			{
			FOpen = false;
			throw new FishFaceException("ControllerProblem.GetDistance");
			}
		Sleep(FishFace.txWarten);
		firstTime[(int)devId, (int)InputNr] = true;
		}
	
	rc = GetInIOValue(ftHandle, (int)devId, (int)InputNr, ref cValue, ref overrun);
	if (rc != FishFace.txOK) 
		{
		FOpen = false;
		throw new FishFaceException("ControllerProblem.GetDistance");
		}
	
	return cValue;
}


public bool GetInput(Inp InputNr) 
{
    return GetInput(Dev.Main, InputNr);
}

/// <summary>
/// Returns a digital input's state, or, for C1..C4, a counter's state flag.
/// </summary>
public bool GetInput(Dev devId, Inp InputNr) 
{
uint rc;
short cValue = 0;
bool overrun = false;

	if (FDoEvents) System.Windows.Forms.Application.DoEvents();
	if (!FOpen) throw new FishFaceException("KeinOpen.GetInput");

	// I1..I8 are read as digital universal inputs. C1..C4 are read from the counter with index
	// InputNr - C1.
	if (InputNr < Inp.C1) 
		{
		if (!firstTime[(int)devId, (int)InputNr]) 
			{
			rc = SetFtUniConfig(ftHandle, (int)devId, (int)InputNr, FishFace.modeOhm, true);// Digital Input
			if (rc != FishFace.txOK) 
				{
				FOpen = false;
				throw new FishFaceException("ControllerProblem.GetInput");
				}
			Sleep(FishFace.txWarten);
			firstTime[(int)devId, (int)InputNr] = true;
			}
		
		rc = GetInIOValue(ftHandle, (int)devId, (int)InputNr, ref cValue, ref overrun);
		if (rc != FishFace.txOK) 
			{
			FOpen = false;
			throw new FishFaceException("ControllerProblem.GetInput");
			}
		return (cValue != 0);
		}
	else 
		{
		if (!firstTime[(int)devId, (int)InputNr]) 
			{
			// Counter mode 1 is sent on first use. The firstTime columns 8..11 track C1..C4.
			rc = SetFtCntConfig(ftHandle, (int)devId, InputNr - Inp.C1, 1);
			if (rc != FishFace.txOK) throw new FishFaceException("ControllerProblem.GetInput");
			Sleep(FishFace.txWarten);
			firstTime[(int)devId, (int)InputNr] = true;
			}
		
		rc = GetInCounterValue(ftHandle, (int)devId, InputNr - Inp.C1, ref cValue, ref overrun);
		if (rc != FishFace.txOK) 
			{
			FOpen = false;
			throw new FishFaceException("ControllerProblem.GetInput");
			}
		
		// For counters, the bool filled by GetInCounterValue is returned; the library declares it
		// as the counter state. The count itself is discarded.
		return overrun;
		}
}




public bool GetTrack(Inp InputNr) 
{
    return GetTrack(Dev.Main, InputNr);
}

/// <summary>
/// Configures the input once as digital in voltage mode. It returns true when the reading is 0 or
/// below, the inverse of GetInput's nonzero test.
/// </summary>
public bool GetTrack(Dev devId, Inp InputNr) 
{
uint rc;
short cValue = 0;
bool overrun = false;

	if (FDoEvents) System.Windows.Forms.Application.DoEvents();
	if (!FOpen) throw new FishFaceException("KeinOpen.GetTrack");

	if (!firstTime[(int)devId, (int)InputNr]) 
		{
		rc = SetFtUniConfig(ftHandle, (int)devId, (int)InputNr, FishFace.modeVolt, true);
		if (rc != FishFace.txOK) 
			{
			FOpen = false;
			throw new FishFaceException("ControllerProblem.GetTrack");
			}
		Sleep(FishFace.txWarten);
		firstTime[(int)devId, (int)InputNr] = true;
		}
    
	rc = GetInIOValue(ftHandle, (int)devId, (int)InputNr, ref cValue, ref overrun);
	if (rc != FishFace.txOK) 
		{
		FOpen = false;
		throw new FishFaceException("ControllerProblem.GetTrack");
		}
	
	return (cValue <= 0);
}


public int GetVoltage(Inp InputNr)
{
    return GetVoltage(Dev.Main, InputNr);
}

/// <summary>
/// Configures the input once as analog in voltage mode and returns the raw reading.
/// </summary>
public int GetVoltage(Dev devId, Inp InputNr)
{
uint rc;
short cValue = 0;
bool overrun = false;

	if (FDoEvents) System.Windows.Forms.Application.DoEvents();
	if (!FOpen) throw new FishFaceException("KeinOpen.GetVoltage");

	if (!firstTime[(int)devId, (int)InputNr]) 
		{
		rc = SetFtUniConfig(ftHandle, (int)devId, (int)InputNr, FishFace.modeVolt, false);	// Analog Input
		if (rc != FishFace.txOK) 
			{
			FOpen = false;
			throw new FishFaceException("ControllerProblem.GetVoltage");
			}
		Sleep(FishFace.txWarten);
		firstTime[(int)devId, (int)InputNr] = true;
		}
	
	rc = GetInIOValue(ftHandle, (int)devId, (int)InputNr, ref cValue, ref overrun);
	if (rc != FishFace.txOK) 
		{
		FOpen = false;
		throw new FishFaceException("ControllerProblem.GetVoltage");
		}
	
	return cValue;
}




//*********************************************************************
//*    Counter functions
//*********************************************************************

public int GetCounter(Cnt Counter)
{
    return GetCounter(Dev.Main, Counter);
}

/// <summary>
/// Reads counter Ck of a device without pumping messages or configuring the counter. The short
/// count is widened to int.
/// </summary>
public int GetCounter(Dev devId, Cnt Counter)
{
uint rc;
short cValue = 0;
bool overrun = false;

	if (!FOpen) throw new FishFaceException("KeinOpen.GetCounter");

	rc = GetInCounterValue(ftHandle, (int)devId, (int)Counter, ref cValue, ref overrun);
	if (rc != FishFace.txOK) 
		{
		FOpen = false;
		throw new FishFaceException("ControllerProblem.GetCounter");
		}
	
	return cValue;
}


public void ClearCounter(Cnt Counter)
{
    ClearCounter(Dev.Main, Counter);
}

public void ClearCounter(Dev devId, Cnt Counter)
{
uint rc;
	
	if (!FOpen) throw new FishFaceException("KeinOpen.ClearCounter");

	// Resets counter Ck. A failed reset marks the controller closed.
	rc = SetOutCounterReset(ftHandle, (int)devId, (int)Counter);
	if (rc != FishFace.txOK) 
		{
		FOpen = false;
		throw new FishFaceException("ControllerProblem.ClearCounter");
		}
}



//*********************************************************************
//*    Output functions
//*********************************************************************

public void SetLamp(Out LampNr, Dir OnOff)
{
	// On uses 512 and every other direction uses 0.
	SetLamp(Dev.Main, LampNr, OnOff, (OnOff == Dir.On ? 512 : 0));
}

public void SetLamp(Dev devId, Out LampNr, Dir OnOff)
{
	SetLamp(devId, LampNr, OnOff, (OnOff == Dir.On ? 512 : 0));
}

public void SetLamp(Out LampNr, int Power)
{
	// Any positive power switches the lamp on; zero or negative power turns it off.
	SetLamp(Dev.Main, LampNr, (Power > 0 ? Dir.On : Dir.Off), Power);
}

public void SetLamp(Dev devId, Out LampNr, int Power)
{
	SetLamp(devId, LampNr, (Power > 0 ? Dir.On : Dir.Off), Power);
}

/// <summary>
/// Power is passed unchanged as the PWM duty. The Dir overloads use 512 for on.
/// </summary>
public void SetLamp(Dev devId, Out LampNr, Dir OnOff, int Power)
{
uint rc;

	if (FDoEvents) System.Windows.Forms.Application.DoEvents();
	if (!FOpen) throw new FishFaceException("KeinOpen.SetLamp");

	// Only On (= Left) passes the power; every other direction writes 0.
	rc = SetOutPwmValues(ftHandle, (int)devId,  (int)LampNr, (OnOff == Dir.On ? Power : 0));
	if (rc != FishFace.txOK) 
		{
		FOpen = false;
		throw new FishFaceException("ControllerProblem.SetLamp");
		}
}

public void SetMotor(Mot MotNr, Dir Direction)
{
	// Any direction other than Off gets speed 512; Dir.On counts as Left.
	SetMotor(Dev.Main, MotNr, Direction, (Direction == Dir.Off ? 0 : 512));
}

public void SetMotor(Dev devId, Mot MotNr, Dir Direction)
{
	SetMotor(devId, MotNr, Direction, (Direction == Dir.Off ? 0 : 512));
}

public void SetMotor(Mot MotNr, Dir Direction, int Speed)
{
	SetMotor(Dev.Main, MotNr, Direction, Speed);
}

/// <summary>
/// SetMotor is StartMotor with ICount 0, so it also cancels any counter target and end watch on
/// that motor.
/// </summary>
public void SetMotor(Dev devId, Mot MotNr, Dir Direction, int Speed)
{
	StartMotor(devId, MotNr, Direction, Speed, 0);
}

public void StartMotor(Mot MotNr, Dir Direction, int Speed, int ICount)
{
	StartMotor(Dev.Main, MotNr, Direction, Speed, ICount);
}

/// <summary>
/// Drives one motor. For ICount &gt; 0 it also arms the counter thread to stop the motor after
/// ICount counts of counter Ck.
/// </summary>
public void StartMotor(Dev devId, Mot MotNr, Dir Direction, int Speed, int ICount)
{
int dutyP, dutyM;
uint rc;

	if (FDoEvents) System.Windows.Forms.Application.DoEvents();
	if (!FOpen) throw new FishFaceException("KeinOpen.SetMotor");
	// Clearing the target and end watch first means the counter thread no longer acts on an
	// earlier start while this one is set up.
	endListe[(int)devId, (int)MotNr] = false;
	zielListe[(int)devId, (int)MotNr] = 0;

	// Left drives the plus duty and Right the minus duty. Off sets both to 0, which stops the
	// motor. Example: Right at 400 sends dutyP 0 and dutyM 400.
	switch (Direction) 
		{
		case Dir.Left:
			dutyP = Speed;
			dutyM = 0;
			break;
		case Dir.Right:
			dutyP = 0;
			dutyM = Speed;
			break;
	   default:
			dutyP = 0;
			dutyM = 0;
			break;
		}
	
	rc = SetOutMotorValues(ftHandle, (int)devId, (int)MotNr, dutyP, dutyM, false);
	if (rc != FishFace.txOK) 
		{
		FOpen = false;
		throw new FishFaceException("ControllerProblem.SetMotor");
		}
	
	// Only a positive count arms the watch. With 0 or a negative count the motor just keeps
	// running.
	if (ICount > 0) 
		{
		rc = SetOutCounterReset(ftHandle, (int)devId, (int)MotNr);
		if (rc != FishFace.txOK) 
			{
			FOpen = false;
			throw new FishFaceException("ControllerProblem.SetMotor");
			}

		// The target is written only after the reset and a 99 ms pause, so the thread compares it
		// against a count that started from the reset. startListe keeps a copy for WaitForMotor,
		// because the thread clears zielListe.
		Thread.Sleep(FishFace.txWarten);
		zielListe[(int)devId, (int)MotNr] = ICount;
		startListe[(int)devId, (int)MotNr] = ICount;
		}
}

/// <summary>
/// Starts the motor as StartMotor does. Driving Left, toward its end switch, the counter thread
/// also stops it when that switch closes; GetInput configures the switch on first use.
/// </summary>
public void StartRobMotor(Mot MotNr, Dir Direction, int Speed, int ICount)
{
	StartMotor(Dev.Main, MotNr, Direction, Speed, ICount);
	GetInput(Dev.Main, (Inp)MotNr);
	// This is set after StartMotor, which clears it. The thread reads it only while the motor has
	// a positive target, so with ICount 0 the switch is not watched.
	endListe[(int)Dev.Main, (int)MotNr] = (Direction == Dir.Left);
}

public void StartTwins(Mot MotNr, Mot SlaveNr, Dir Direction, int Speed, int ICount)
{
    StartTwins(Dev.Main, MotNr, SlaveNr, Direction, Speed, ICount);
}

/// <summary>
/// Runs two motors as master and slave through SetMotorExConfig. The direction code is 0 for Left
/// and 1 for any other value, including Off.
/// </summary>
public void StartTwins(Dev devId, Mot MotNr, Mot SlaveNr, Dir Direction, int Speed, int ICount)
{
uint rc;

	if (FDoEvents) System.Windows.Forms.Application.DoEvents();
	if (!FOpen) throw new FishFaceException("KeinOpen.StartTwins");

	rc = SetMotorExConfig(ftHandle, (int)devId, (int)MotNr, Speed, (Direction == Dir.Left ? 0 : 1), 
                                    (int)SlaveNr, ICount);
	if (rc != FishFace.txOK) 
		{
		FOpen = false;
		throw new FishFaceException("ControllerProblem.StartTwins");
		}

	// Both targets are set so the counter thread watches each motor's own counter and
	// WaitForMotors waits for both. startListe is not written here.
	zielListe[(int)devId, (int)MotNr] = ICount;
	zielListe[(int)devId, (int)SlaveNr] = ICount;
    Thread.Sleep(3 * FishFace.txWarten);
}


public void StopTwins(Mot MotNr, Mot SlaveNr)
{
    StopTwins(Dev.Main, MotNr, SlaveNr);
}

public void StopTwins(Dev devId, Mot MotNr, Mot SlaveNr)
{
	if (FDoEvents) System.Windows.Forms.Application.DoEvents();
	if (!FOpen) throw new FishFaceException("KeinOpen.StopTwins");

	// Only the device is passed to StopMotorExConfig. MotNr and SlaveNr are used just to clear
	// their targets below.
	if (StopMotorExConfig(ftHandle, (int)devId) != FishFace.txOK) 
		{
		FOpen = false;
		throw new FishFaceException("ControllerProblem.StopTwins");
		}

	zielListe[(int)devId, (int)MotNr] = 0;
	zielListe[(int)devId, (int)SlaveNr] = 0;
	Thread.Sleep(FishFace.txWarten);
}




public void WaitForMotors(params Mot[] MotorNrs)
{
    WaitForMotors(Dev.Main, MotorNrs);
}


/// <summary>
/// Returns once the targets of the listed motors sum to 0. That happens when each has been cleared
/// by the counter thread, StopTwins or a new StartMotor. It polls every 99 ms after an initial 99
/// ms wait. The halt flag is checked at the end of each pass, and an empty list returns after the
/// first poll.
/// </summary>
public void WaitForMotors(Dev devId, params Mot[] MotorNrs)
{
int targetSum;
    
	if (!FOpen) throw new FishFaceException("KeinOpen.WaitForMotors");

	Sleep(FishFace.txWarten);
	
	do 
		{
		Thread.Sleep(FishFace.txWarten);

		targetSum = 0;
		for (int i = 0; i < MotorNrs.Length; i++) 
			{
			targetSum = targetSum + zielListe[(int)devId, (int)MotorNrs[i]];
			}

		if (targetSum == 0) return;

		if (FDoEvents) System.Windows.Forms.Application.DoEvents();
		} 
	while (!FNotHalt);
}


/// <summary>
/// Waits as WaitForMotors does, then returns the motor's counter less the target of its last
/// counted start: positive when it overran, negative when it was stopped first. Returns 0 when no
/// counted start is pending since the last call.
/// </summary>
public int WaitForMotor(Mot MotorNr)
{
int target;

	WaitForMotors(Dev.Main, MotorNr);
	// Example: StartMotor with ICount 100 stores 100. If the counter reads 104 after the stop, 4
	// is returned. Clearing startListe before reading means a second call without a new start
	// returns 0.
	target = startListe[(int)Dev.Main, (int)MotorNr];
	if (target == 0) return 0;
	startListe[(int)Dev.Main, (int)MotorNr] = 0;
	return GetCounter(Dev.Main, (Cnt)MotorNr) - target;
}


public void WaitForCount(Cnt CounterNr, int NrOfChanges)
{
	WaitForCount(Dev.Main, CounterNr, NrOfChanges, Inp.I0);
}

public void WaitForCount(Cnt CounterNr, int NrOfChanges, Inp TermInputNr)
{
	WaitForCount(Dev.Main, CounterNr, NrOfChanges, TermInputNr);
}

public void WaitForCount(Dev devId, Cnt CounterNr, int NrOfChanges)
{
	WaitForCount(devId, CounterNr, NrOfChanges, Inp.I0);
}

/// <summary>
/// Resets the counter, then polls it every 10 ms until it reaches NrOfChanges, the halt flag is set
/// or the terminating input is on. The count is read before the first check, so an NrOfChanges of 0
/// or less returns after one pass.
/// </summary>
public void WaitForCount(Dev devId, Cnt CounterNr, int NrOfChanges, Inp TermInputNr)
{
uint rc;
short cValue = 0;
bool overrun = false;

	if (!FOpen) throw new FishFaceException("KeinOpen.WaitForCount");

	rc = SetOutCounterReset(ftHandle, (int)devId, (int)CounterNr);
	if (rc != FishFace.txOK)
		throw new FishFaceException("ControllerProblem.WaitForCount");

	Sleep(FishFace.txWarten);
	
	do 
		{
		rc = GetInCounterValue(ftHandle, (int)devId, (int)CounterNr, ref cValue, ref overrun);
		if (rc != FishFace.txOK) 
			{
			FOpen = false;
			throw new FishFaceException("ControllerProblem.WaitForCount");
			}
		
		Sleep(FishFace.txPollInterval);
		if (FNotHalt) return;
		if (TermInputNr >= 0 && GetInput(devId, TermInputNr)) return;
		if (FDoEvents) System.Windows.Forms.Application.DoEvents();
		} 
	while (cValue < NrOfChanges);
}


public void WaitForInput(Inp InputNr)
{
	WaitForInput(Dev.Main, InputNr, true);
}

public void WaitForInput(Dev devId, Inp InputNr)
{
	WaitForInput(devId, InputNr, true);
}

public void WaitForInput(Inp InputNr, bool OnOff)
{
	WaitForInput(Dev.Main, InputNr, OnOff);
}

/// <summary>
/// Waits until GetInput reports OnOff. The loop condition parses as (!GetInput(...)) == OnOff,
/// which holds while the input differs from OnOff. Each pass checks the halt flag and sleeps 10 ms
/// before reading, so even an input already in that state costs one slice.
/// </summary>
public void WaitForInput(Dev devId, Inp InputNr, bool OnOff)
{
	if (!FOpen) throw new FishFaceException("KeinOpen.WaitForInput");

	try 
		{
		do 
			{
			if (FNotHalt) return;
			Sleep(FishFace.txPollInterval);
			if (FDoEvents) System.Windows.Forms.Application.DoEvents();
			} 
		while (!GetInput(devId, InputNr) == OnOff);
		}
	catch (FishFaceException) 
		{
		// Any FishFaceException from GetInput, KeinOpen included, is replaced by InterfaceProblem
		// without the inner exception.
		throw new FishFaceException("InterfaceProblem.WaitForInput");
		}
}


public void WaitForHigh(Inp InputNr)
{
    WaitForHigh(Dev.Main, InputNr);
}

public void WaitForHigh(Dev devId, Inp InputNr)
{
	// Waiting first for off, then for on, returns on a rising edge: an input that is already on
	// must go off and come back on.
	WaitForInput(devId, InputNr, false);
	WaitForInput(devId, InputNr, true);
}

public void WaitForLow(Inp InputNr)
{
    WaitForLow(Dev.Main, InputNr);
}

public void WaitForLow(Dev devId, Inp InputNr)
{
	// The reverse order waits for a falling edge: the input must be on first, then go off.
	WaitForInput(devId, InputNr, true);
	WaitForInput(devId, InputNr, false);
}

} // FishFace
}
