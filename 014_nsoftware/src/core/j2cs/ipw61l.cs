/*
 * Opens an existing file for reading; UnauthorizedAccessException becomes IOException, and other
 * exceptions propagate unchanged.
 */
using System;
using System.IO;

namespace nsoftware.core.j2cs {
    class ipw61l : ipw61q {
        internal ipw61l(string _fileName) {
            try {
                stream = new FileStream(_fileName, FileMode.Open, System.IO.FileAccess.Read);
            } catch(System.UnauthorizedAccessException m_0) {
                throw new System.IO.IOException(m_0.Message);
            }
        }

    }
}
