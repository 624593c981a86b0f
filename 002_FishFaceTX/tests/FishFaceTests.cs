using System;
using System.Diagnostics;
using System.IO;
using System.Threading;
using FishFaceTX;
using Xunit;

/// <summary>
/// Runs the library against the stand-in controller on COM4. The stand-in keeps its state for the
/// whole process, so every test opens a fresh connection and leaves its motors stopped. A watchdog
/// sets NotHalt after 8 s, so that a broken wait fails its test instead of hanging.
/// </summary>
public class FishFaceTests : IDisposable
{
	readonly string inputs = Path.GetTempFileName();
	readonly FishFace ff = new FishFace();
	readonly Timer watchdog;

	public FishFaceTests()
	{
		Environment.SetEnvironmentVariable("FTMSC_PORTS", "COM4 COM7");
		Environment.SetEnvironmentVariable("FTMSC_INPUTS", inputs);
		ff.OpenController("COM4");
		watchdog = new Timer(_ => ff.NotHalt = true, null, 8000, Timeout.Infinite);
	}

	public void Dispose()
	{
		watchdog.Dispose();
		ff.CloseController();
		File.Delete(inputs);
	}

	void Inputs(string text, int delay = 0)
	{
		if (delay == 0) File.WriteAllText(inputs, text);
		else new Thread(() => { Thread.Sleep(delay); Inputs(text); }).Start();
	}

	static string Key(Action call)
	{
		return Assert.Throws<FishFaceException>(call).Message;
	}

	[Fact]
	public void Connections_open_and_close_and_their_errors()
	{
		Assert.Equal(2u, ff.Connections(0));
		Assert.Equal("COM7", ff.NextConnection(1));
		var other = new FishFace();
		Assert.Equal("KeinOpen.GetAnalog", Key(() => other.GetAnalog(Inp.I5)));
		Assert.Equal("ControllerProblem.Open", Key(() => other.OpenController("COM9")));
		other.OpenController("COM7");
		other.CloseController();
		Assert.Equal("KeinOpen.SetMotor", Key(() => other.SetMotor(Mot.M1, Dir.Left)));
	}

	[Fact]
	public void Reads_give_what_the_input_file_says()
	{
		Inputs("I1=5\nI5=321\nI6=-4\nI7=77\nI8=0\n");
		Assert.Equal(321, ff.GetAnalog(Inp.I5));
		Assert.Equal(-4, ff.GetVoltage(Inp.I6));
		Assert.Equal(77, ff.GetDistance(Inp.I7));
		Assert.True(ff.GetTrack(Inp.I8));
		ff.ClearCounter(Cnt.C1);
		Assert.False(ff.GetInput(Inp.C1));
		// C1 has a flag of its own, so I1 is still configured as a digital input and reads 1.
		Assert.True(ff.GetInput(Inp.I1));
		Assert.Equal(1, ff.GetAnalog(Inp.I1));
		// A failed read names its method: another connection closes the device under this one.
		var other = new FishFace();
		other.OpenController("COM4");
		other.CloseController();
		Assert.Equal("ControllerProblem.GetAnalog", Key(() => ff.GetAnalog(Inp.I5)));
	}

	[Fact]
	public void Counted_StartMotor_is_stopped_at_its_target()
	{
		ff.StartMotor(Mot.M2, Dir.Right, 512, 60);
		ff.WaitForMotors(Mot.M2);
		Assert.False(ff.NotHalt);
		int count = ff.GetCounter(Cnt.C2);
		Assert.InRange(count, 60, 300);
		Thread.Sleep(200);
		Assert.Equal(count, ff.GetCounter(Cnt.C2));

		// A move without a count disarms the earlier target: the motor runs on past it.
		ff.StartMotor(Mot.M2, Dir.Right, 512, 300);
		ff.SetMotor(Mot.M2, Dir.Right, 512);
		ff.WaitForMotors(Mot.M2);
		Thread.Sleep(500);
		ff.SetMotor(Mot.M2, Dir.Off);
		Assert.InRange(ff.GetCounter(Cnt.C2), 600, 1000);
	}

	[Fact]
	public void StartRobMotor_stops_at_the_end_switch_and_WaitForMotor_returns_counter_less_target()
	{
		ff.StartMotor(Mot.M1, Dir.Right, 512, 150);
		int over = ff.WaitForMotor(Mot.M1);
		Assert.Equal(ff.GetCounter(Cnt.C1) - 150, over);
		Assert.InRange(over, 0, 250);
		Assert.False(ff.GetInput(Inp.I1));

		ff.StartRobMotor(Mot.M1, Dir.Left, 512, 9999);
		int back = ff.WaitForMotor(Mot.M1);
		Assert.False(ff.NotHalt);
		Assert.True(ff.GetInput(Inp.I1));
		Assert.Equal(ff.GetCounter(Cnt.C1) - 9999, back);
		// The way back is the way out; the counter is cleared just after the motor starts, so the
		// way out may be a few pulses longer than its count.
		Assert.InRange(back, -9999 + 150, -9999 + 150 + over + 50);
		Assert.Equal(0, ff.WaitForMotor(Mot.M1));
	}

	[Fact]
	public void StartTwins_run_both_to_their_count_and_StopTwins_stops_them()
	{
		ff.StartTwins(Mot.M3, Mot.M4, Dir.Right, 512, 80);
		ff.WaitForMotors(Mot.M3, Mot.M4);
		Assert.False(ff.NotHalt);
		Assert.Equal(80, ff.GetCounter(Cnt.C3));
		Assert.Equal(80, ff.GetCounter(Cnt.C4));

		ff.StartTwins(Mot.M3, Mot.M4, Dir.Right, 512, 5000);
		ff.StopTwins(Mot.M3, Mot.M4);
		int count = ff.GetCounter(Cnt.C4);
		Thread.Sleep(200);
		Assert.Equal(count, ff.GetCounter(Cnt.C4));
		Assert.True(count < 5000);
	}

	[Fact]
	public void WaitForCount_counts_from_the_call_and_ends_on_its_input()
	{
		ff.SetMotor(Mot.M2, Dir.Right, 512);
		ff.WaitForCount(Cnt.C2, 100);
		Assert.InRange(ff.GetCounter(Cnt.C2), 100, 300);

		Inputs("I5=1");
		ff.WaitForCount(Cnt.C2, 30000, Inp.I5);
		ff.SetMotor(Mot.M2, Dir.Off);
		Assert.False(ff.NotHalt);
		Assert.InRange(ff.GetCounter(Cnt.C2), 0, 1000);
	}

	[Fact]
	public void WaitForHigh_and_WaitForLow_wait_for_an_edge()
	{
		var clock = Stopwatch.StartNew();
		Inputs("I5=1");
		Inputs("I5=0", 300);
		Inputs("I5=1", 600);
		ff.WaitForHigh(Inp.I5);
		Assert.InRange(clock.ElapsedMilliseconds, 550, 4000);

		clock.Restart();
		Inputs("I5=0", 300);
		ff.WaitForLow(Inp.I5);
		Assert.InRange(clock.ElapsedMilliseconds, 250, 4000);
		Assert.False(ff.NotHalt);
	}

	[Fact]
	public void Finish_follows_its_input_and_NotHalt_ends_a_pending_wait()
	{
		Inputs("I5=1");
		Assert.True(ff.Finish(Inp.I5));
		Assert.False(ff.Finish(Inp.I6));
		Assert.False(ff.Finish());

		var clock = Stopwatch.StartNew();
		ff.SetMotor(Mot.M2, Dir.Right, 512);
		new Thread(() => { Thread.Sleep(300); ff.NotHalt = true; }).Start();
		ff.WaitForInput(Inp.I6);
		Assert.InRange(clock.ElapsedMilliseconds, 250, 4000);
		Assert.True(ff.Finish());
		// The counter thread switches the motors off as it ends.
		Thread.Sleep(300);
		int count = ff.GetCounter(Cnt.C2);
		Thread.Sleep(200);
		Assert.Equal(count, ff.GetCounter(Cnt.C2));
	}
}
