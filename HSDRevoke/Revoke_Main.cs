/*
 * Runs one licence-revocation session by configuring a cLicence object and loading the installed
 * licence file. When a licence file is present, it reads the serial and pin, picks the product
 * reference from the pin prefix and shows frmUnLic modally. Any exception is swallowed, so Main
 * returns normally to its caller.
 */
using System;
using IxneTo;
using HSDRevoke.My;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace HSDRevoke
{
    internal sealed class Revoke_Main
    {
        public static string LicNo;
        public static string SerNo;
        public static string PinNo;
        /// <summary>
        /// Starts false and is not reset by Main, so a second run reports whatever the previous one
        /// left.
        /// </summary>
        public static bool Revoked = false;

        public static cLicence CL;

        public const string APP_REF = @"SOFTWARE\Valvatec Software\RTISub";
        [STAThread]
        public static void Main()
        {
            ProjectData.ClearProjectError();
            try
            {
                CL = new cLicence();
                CL.SerialRegPath = APP_REF;
                CL.AppPath = MyProject.Application.Info.DirectoryPath;
                CL.PinName = "RTI Submission";
                CL.AppRef = "RTIPRO1";
                CL.Version = "1";
                CL.IsUserNoReq = false;

                LicNo = CL.ReadLicenceFile();
                if (!string.IsNullOrEmpty(LicNo))
                {
                    SerNo = CL.ReadSerialNo();
                    PinNo = CL.PinNo;
                    // The single | evaluates both tests. A pin such as "4123" gives RTILITE1, and
                    // any prefix not listed keeps the RTIPRO1 set above.
                    if (PinNo.StartsWith("92") | PinNo.StartsWith("2"))
                        CL.AppRef = "RTIPRO1";
                    else if (PinNo.StartsWith("94") | PinNo.StartsWith("4"))
                        CL.AppRef = "RTILITE1";

                    MyProject.Forms.frmUnLic.ShowDialog();
                }
                else
                {
                    _ = Interaction.MsgBox("No Licence File Installed");
                }

                CL = null;
            }
            catch (System.Exception exc)
            {
                // The error is recorded and then cleared, so callers see no exception, and CL is
                // released as on the normal path.
                ProjectData.SetProjectError(exc);
                CL = null;
                ProjectData.ClearProjectError();
            }
        }
    }
}
