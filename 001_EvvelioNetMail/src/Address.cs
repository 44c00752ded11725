namespace Evvelio.Net.Mail
{
    public class Address
    {
        /// <summary>
        /// Private name expressed in US-ASCII
        /// </summary>
        public string PersonalName
        {
            get;
            set;
        }

        /// <summary>
        /// Adress route; not usually in use
        /// </summary>
        public string Source
        {
            get;
            set;
        }

        /// <summary>
        /// E-mail account name
        /// </summary>
        public string MailboxName
        {
            get;
            set;
        }

        /// <summary>
        /// The domain of the address
        /// </summary>
        public string Host
        {
            get;
            set;
        }


        public override string ToString()
        {
            if (string.IsNullOrEmpty(PersonalName))
                return string.Format("{0}@{1}", MailboxName, Host);
            else
                return string.Format("\"{0}\" <{1}@{2}>", PersonalName, MailboxName, Host);
        }
    }
}
