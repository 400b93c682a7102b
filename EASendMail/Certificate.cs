using System;

namespace EASendMail
{
    /// <summary>
    /// A certificate in a signing chain, held by the handle of its certificate context.
    /// </summary>
    public class Certificate
    {
        private IntPtr m_handle;

        public Certificate(IntPtr handle)
        {
            m_handle = handle;
        }

        public IntPtr Handle
        {
            get { return m_handle; }
        }
    }
}
