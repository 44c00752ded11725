/*
 * A search criterion that stores one flag string as given and renders it followed by a space.
 */
namespace Evvelio.Net.Mail.Imap
{
	public class FlagsSearchCriteria : SearchCriteria
	{
		private string searchCriteria;
		public FlagsSearchCriteria(string flag)
		{
			searchCriteria = string.Empty;
			searchCriteria = flag;
		}

		public override string ToString()
		{
			// A null flag renders as a single space, since null concatenates as an empty string.
			return searchCriteria + " ";
		}


	} // class FlagsSearchCriteria

} // namespace Evvelio.Net.Mail.Imap
