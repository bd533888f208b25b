/*
 * Sets the UI culture from a stored locale setting, or stores the current culture when none
 * exists. It then builds the main window and its controller and runs the message loop on that
 * window, passing a lone command-line argument as a file only if it passes the DVR file check.
 */
using System;
using System.Windows.Forms;
using System.Threading;
using System.Globalization;

using TalbeNia.Shared;
using TalbeNia.Remocon;
using TalbeNia.View;

namespace TalbeNia.Controller
{
    static class Program
    {
        /// <summary>
        /// アプリケーションのメイン エントリ ポイントです。
        /// </summary>
        [STAThread]
        static void Main(string[] args)
        {
            // システムのロケールをレジストリから取得する
            // レジストリにない場合はレジストリに現在のシステムのロケールを保存する
            CultureInfo ci = ConfigurationRegistry.GetLocaleRegistry("Software\\S-NET pro\\Locale");
            // Null means no locale is stored yet, so the current culture is saved for later runs
            // and the UI culture is left as it is.
            if(ci == null)
            {
                ConfigurationRegistry.SetLocaleRegistry("Software\\S-NET pro\\Locale", Thread.CurrentThread.CurrentCulture);
                ci = Thread.CurrentThread.CurrentCulture;
            }
            else
            {
                // UIだけ変更
                Thread.CurrentThread.CurrentUICulture = ci;
            }

            TalbeNia.Shared.LocalText local = LocalText.GetInstance();
            Application.EnableVisualStyles();
            // This must run before any window is created, so it comes before the MainFrame below.
            Application.SetCompatibleTextRenderingDefault(false);
            MainFrame frame = new MainFrame();
			MainController controller;
			if (args.Length != 1)
			{
				controller = new MainController(frame);
			}
			else if (args.Length == 1)
			{
				// An argument that fails the check opens the app as if no argument were given.
				if (TalbeNia.Shared.FileControl.ValidDVRFile(args[0]))
					controller = new MainController(frame, args[0]);
				else
					controller = new MainController(frame);
			}
            
            // This blocks until the main frame is closed.
            Application.Run(frame);
        }
    }
}
