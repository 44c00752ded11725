/*
 * Creates the target file for writing, overwriting any existing content because of
 * FileMode.Create. UnauthorizedAccessException is rethrown as IOException.
 */
using System;
using System.IO;

namespace nsoftware.core.j2cs {
    class ipw61u : ipw61q {
        internal ipw61u(ipw61t _f) {
            try {
                stream = new FileStream(ipw61s.c(_f.j()), FileMode.Create);
			}
			catch(System.UnauthorizedAccessException m_0) {
				throw new System.IO.IOException(m_0.Message);
            }
        }

        internal ipw61u(string x) {
            try {
                stream = new FileStream(x, FileMode.Create);
            } catch (System.UnauthorizedAccessException m_0) {
                throw new System.IO.IOException(m_0.Message);
            }
        }
    }
}
