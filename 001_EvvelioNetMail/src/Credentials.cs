/*
 * Holds a username and password as plain settable string properties.
 */
namespace Evvelio.Net.Mail
{
    public class Credentials
    {
        public string Username { get; set; }

        public string Password { get; set; }
    }
}
