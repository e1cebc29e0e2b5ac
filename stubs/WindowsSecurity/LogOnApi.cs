// STAND-IN: Windows sign-in (LogonUser, the account's group and its directory display name) can't be
// had here. This replacement holds only the members CfrPart11 calls. It checks the users listed in
// the file WindowsSecurity.users beside the program, one a line:
//     name:sha256-of-password-in-hex:UserType:Display Name
// A listed name must also be a local account: its token is the account's uid from /etc/passwd,
// which is what Mono's WindowsIdentity reads a token as. Zero means refused, so root can't sign in.
using System;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Text;

namespace WindowsSecurity
{
    public enum UserType
    {
        Restricted,
        ReadOnly,
        Observer,
        User,
        Administrator
    }

    public static class LogOnApi
    {
        public static IntPtr ValidateLogOn(string user, string password, string domain)
        {
            string[] entry = User.Find(user);
            if (entry == null || entry[1] != Hash(password))
            {
                return IntPtr.Zero;
            }
            return new IntPtr(LocalUid(entry[0]));
        }

        public static UserType GetUserType(IntPtr token)
        {
            foreach (string[] entry in User.Entries())
            {
                if (token != IntPtr.Zero && LocalUid(entry[0]) == token.ToInt32())
                {
                    return (UserType)Enum.Parse(typeof(UserType), entry[2], true);
                }
            }
            return UserType.Restricted;
        }

        internal static string Hash(string password)
        {
            using (SHA256 sha = SHA256.Create())
            {
                return BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(password ?? string.Empty))).Replace("-", string.Empty).ToLowerInvariant();
            }
        }

        private static int LocalUid(string name)
        {
            foreach (string line in File.ReadAllLines("/etc/passwd"))
            {
                string[] fields = line.Split(':');
                if (fields.Length > 2 && fields[0] == name)
                {
                    return int.Parse(fields[2]);
                }
            }
            return 0;
        }
    }

    public static class User
    {
        public static string GetDomainUserDisplayName(string account)
        {
            string[] entry = Find(account);
            return entry == null ? account : entry[3];
        }

        internal static string[] Find(string account)
        {
            string name = account.Substring(account.LastIndexOf('\\') + 1);
            foreach (string[] entry in Entries())
            {
                if (string.Equals(entry[0], name, StringComparison.OrdinalIgnoreCase))
                {
                    return entry;
                }
            }
            return null;
        }

        internal static string[][] Entries()
        {
            string file = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "WindowsSecurity.users");
            if (!File.Exists(file))
            {
                return new string[0][];
            }
            return File.ReadAllLines(file).Select(line => line.Split(new[] { ':' }, 4)).Where(fields => fields.Length == 4).ToArray();
        }
    }
}
