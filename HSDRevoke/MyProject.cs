using Microsoft.VisualBasic.ApplicationServices;

namespace HSDRevoke.My
{
    /// <summary>
    /// The My objects the code converted from Visual Basic calls: Application (Info) and the
    /// default form instances in Forms.
    /// </summary>
    internal static class MyProject
    {
        internal static readonly ApplicationBase Application = new ApplicationBase();
        internal static readonly MyForms Forms = new MyForms();

        internal sealed class MyForms
        {
            private frmUnLic m_frmUnLic;

            /// <summary>
            /// A new instance once the last one has been closed (disposed).
            /// </summary>
            public frmUnLic frmUnLic
            {
                get
                {
                    if (m_frmUnLic == null || m_frmUnLic.IsDisposed)
                        m_frmUnLic = new frmUnLic();
                    return m_frmUnLic;
                }
            }
        }
    }
}
