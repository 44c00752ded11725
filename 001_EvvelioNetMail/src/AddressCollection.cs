using System.Collections.Generic;

namespace Evvelio.Net.Mail
{
    public class AddressCollection : List<Address>
    {
        /// <summary>The addresses separated by ", ", as in a header.</summary>
        public override string ToString()
        {
            return string.Join(", ", ConvertAll(a => a.ToString()).ToArray());
        }
    }
}
