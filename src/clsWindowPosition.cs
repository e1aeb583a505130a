/*
 * Restores and saves a WPF window's state and bounds in a per-user registry key named after the
 * product; SetWindowPos opens that key into rk, so it must run before SaveWindowPos.
 */
using System;
using ObteVio.My;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using static ObteVio.modCommon;

namespace ObteVio
{
    public class clsWindowPosition
    {
        private static Microsoft.Win32.RegistryKey rk;

        public static void SetWindowPos(System.Windows.Window Win)
        {

            try
            {


                rk = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(string.Format(@"Software\Solnovia Ixvaza\{0}", MyWpfExtension.Application.Info.ProductName), true);
                if (rk != null)
                {
                    // A missing State reads as -1, so a window with nothing saved keeps its own
                    // placement; the state is applied before the bounds.
                    var ws = (System.Windows.WindowState)Conversions.ToInteger(rk.GetValue("State", -1));
                    if ((int)ws > -1)
                    {

                        Win.WindowState = ws;
                        Win.Top = Conversions.ToDouble(rk.GetValue("Top"));
                        Win.Left = Conversions.ToDouble(rk.GetValue("Left"));
                        Win.Height = Conversions.ToDouble(rk.GetValue("Height"));
                        Win.Width = Conversions.ToDouble(rk.GetValue("Width"));
                    }
                }

            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }

        public static void SaveWindowPos(System.Windows.Window Win)
        {
            try
            {
                // The DWORD kind stores each value as a whole number, so fractional positions and
                // sizes are rounded when saved.
                rk.SetValue("State", (double)Win.WindowState, Microsoft.Win32.RegistryValueKind.DWord);
                rk.SetValue("Left", Win.Left, Microsoft.Win32.RegistryValueKind.DWord);
                rk.SetValue("Top", Win.Top, Microsoft.Win32.RegistryValueKind.DWord);
                rk.SetValue("Height", Win.Height, Microsoft.Win32.RegistryValueKind.DWord);
                rk.SetValue("Width", Win.Width, Microsoft.Win32.RegistryValueKind.DWord);
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }
        }
    }
}
