/*
 * Exposes the revocation run to callers: RevokeLicense runs Revoke_Main.Main, then returns the
 * static Revoked flag.
 */
using Microsoft.VisualBasic;
using IxneTo;
using HSDRevoke.My;

namespace HSDRevoke
{
    public class RevokeAppClass
    {
        public RevokeAppClass()
        {

        }
        public bool RevokeLicense()
        {
            
            Revoke_Main.Main();
            bool ret = Revoke_Main.Revoked;
            return ret;
        }
    }
}
