using System.Windows.Forms;

namespace HTCGSensorConfig
{
	static class Program
	{
		static void Main()
		{
			// Without the whitelist key the form has shown its message and closed itself.
			frmMain form = new frmMain();
			if (!form.IsDisposed)
				Application.Run(form);
		}
	}
}
