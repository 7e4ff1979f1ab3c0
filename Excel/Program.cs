/*
 * Entry point that opens the aging form only when launched with a fixed first argument followed by
 * a '~'-separated command whose first field is AGEING.
 */
using System;
using System.Windows.Forms;
using Excel.Aging;

namespace Excel
{
    static class Program
    {
        [STAThread]
        static void Main(string[] args)
        {
            string str = string.Empty;
            if (args.Length > 1 && args[0] == "LAUNCH_KEY_PLACEHOLDER")
                str = args[1];
            else
                Application.Exit();

            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            // With missing arguments str stays empty, so msg[0] is empty and no form opens.
            string[] msg = str.Split('~');
            switch (msg[0])
            {
                case ("AGEING"):
                    Application.Run(new Form1(str));
                    break;
            }
            Application.Exit();
        }
    }
}
