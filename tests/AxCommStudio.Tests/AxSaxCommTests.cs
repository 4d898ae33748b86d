using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using CommStudio;
using Xunit;

namespace AxCommStudio.Tests
{
	/// <summary>The control hosted on a form, as a program uses it, over a pseudo-terminal.</summary>
	public sealed class AxSaxCommTests : IDisposable
	{
		private readonly Form _form = new Form();
		private readonly AxSaxComm _comm = new AxSaxComm();

		public AxSaxCommTests()
		{
			// The form's thread is a UI thread: the control raises its events there.
			SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
			_form.Controls.Add(_comm);
			_form.Show();
			Application.DoEvents();
		}

		public void Dispose()
		{
			if (_comm.PortOpen)
				_comm.PortOpen = false;
			_form.Dispose();
		}

		private void Open(string port)
		{
			_comm.CommPort = port;
			_comm.Settings = "9600,n,8,1";
			_comm.PortOpen = true;
		}

		private static bool Pump(Func<bool> done)
		{
			for (int i = 0; i < 500 && !done(); i++)
			{
				Application.DoEvents();
				Thread.Sleep(10);
			}
			return done();
		}

		[Fact]
		public void Output_ReachesTheOtherEnd()
		{
			using (var terminals = new PseudoTerminals())
			{
				Open(terminals.Port);
				_comm.Output = "ATDT5551234\r";
				Assert.Equal("ATDT5551234\r", terminals.Read(12));
			}
		}

		[Fact]
		public void DataFromTheOtherEnd_RaisesReceive()
		{
			using (var terminals = new PseudoTerminals())
			{
				var received = new StringBuilder();
				bool onComm = false;
				_comm.Receive += (s, e) => received.Append((string)_comm.Input);
				_comm.OnComm += (s, e) => onComm = _comm.CommEvent == CommEvent.comEvReceive;
				Open(terminals.Port);
				terminals.Write("CONNECT 9600\r\n");
				Assert.True(Pump(() => received.ToString() == "CONNECT 9600\r\n"), "received: " + received);
				Assert.True(onComm);
			}
		}

		[Fact]
		public void PortOpen_OnAPortThatDoesNotExist_RaisesTheControlError()
		{
			Assert.Throws<COMException>(() => Open(Path.Combine(Path.GetTempPath(), "axsaxcomm-no-such-port")));
			Assert.False(_comm.PortOpen);
		}
	}
}
