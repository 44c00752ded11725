/*
 * Turns single lines of FTP directory listings into entries. FromMLSXLine reads machine-readable
 * fact lists, FromUnixLine reads ls-style lines, and FromWindowsLine tries a DOS-style pattern and
 * then two ls-like patterns. Each parser returns null when no pattern matches and also for the "."
 * and ".." entries, so callers can skip null results while building a folder. MakePath joins the
 * parent path and the parsed name to form each child's Path, and only FromUnixLine fills
 * Permissions, HardLinks, Owner and Group.
 */
namespace Evvelio.Net.Storage.Ftp
{
    using System;
    using System.Linq;
    using System.Text;
    using System.Text.RegularExpressions;
    using System.IO;
    using System.Globalization;

    internal class FtpEntry : Entry
    {
        // size=5827459;modify=20090815224146; 09.01 File with spaces.mp3
        // modify=20090226155801;perm=fle;size=88837;type=file; 08.01 Goodbye.mp3
        // modify=20090813204533;perm=flcdmpe;type=dir; Take it
        // modify=20090808211710;perm=cdmpfle;size=5472109;type=file; 06.01 Eyja.mp3
        //entryincludes  name =(.)and (..) but we will clean the names in the list
        private const string MLSD_ENTRY_PATTERN = "(?:(?:modify=(?<date>\\d{14});)|(?:size=(?<size>\\d+);)|(?:type=(?<type>dir|file);)|(?:[^=]+=[^;]+;))*(?: (?<name>[^\\r\\n]+))";

        // d 111111111  2          user group        153 jan 11 15:40 folder
        // - 111111111  1          user group   19256048 sep 26  2009 file.mp3
        // - 100100100  1          user group        128 aug 15 23:17 sample.txt
        // - 111111000  1          user group        264 sep 14  2009 .htaccess
        //entry may include name = (.) and (..) but we will clan the names in the list
        private const string UNIX_ENTRY_PATTERN = "(?:(?<dir>d)|(?\u003cfile>-))(?<perm>[rwx-]{9})\\s+"
                                                + "(?<links>\\d+)\\s+"
                                                + "(?<owner>[^\\s]+)\\s+" 
                                                + "(?<group>[^\\s]+)\\s+"
                                                + "(?<size>\\d+)\\s+"
                                                + "(?<month>[^\\s]+)\\s+" + "(?<day>\\d+)\\s+" 
                                                + "(?:(?<time>(?<hour>\\d{1,2}):(?<minutes>\\d{1,2}))|(?<year>\\d{4}))\\s"
                                                + "(?<name>.+)";

        // 05-20-09  02:51PM       <DIR>          component
        // aprpain01 055-200-09-02:5-1PM           <DIR>          component
        //    DIR      01-27-97  09:08    Sub-Directory
        //     chiapas.full.jpgG1,306,872 11-05-04  03-16p
        /* 05-25-09  10:45PM               296236 file.mp3 */
        const string WINDOWS_PATTERN1 = "(?<dir>[\\-d])(?<permission>([\\-r][\\-w][\\-xs]){3})\\s+"
                                      + "\\d+\\s+\\w+\\s+\\w+\\s+(?<size>\\d+)\\s+(?<timestamp>\\w+\\s+\\d+\\s+\\d{1,2}:\\d{2})\\s+(?<name>.+)";

        //Has illegal chars at the beginning. Something like aprpain01? and a space . And SP
        const string WINDOWS_PATTERN2 = "(?<dir>[\\-d])(?<permission>([\\-r][\\-w][\\-xs]){3})(\\s+)(?<size>(\\d+))(\\s+)"
                                      + "(?<ctbit>(\\w+\\s\\w+))(\\s+)(?<size2>(\\d+))\\s+(?<timestamp>\\w+\\s+\\d+\\s+\\d{2}:\\d{2})\\s+(?<name>.+)";

        //Another dos pattern
        private const string WINDOWS_DOS_PATTERN = "(?<timestamp>\\d{2}-\\d{2}-\\d{2}\\s+\\d{2}:\\d{2}[Aa|Pp][mM])\\s+" 
                                                 + "(?<dir><\\w+>){0,1}(?<size>\\d+){0,1}\\s+(?<name>.+)";
        /// <summary>
        /// Holds the last path segment parsed from the listing, or the full path for a root made by
        /// MakeRoot; ToString returns it.
        /// </summary>
        public string Name { get; private set; }

        public string Permissions { get; private set; }

        public int HardLinks { get; private set; }

        public string Owner { get; private set; }

        public string Group { get; private set; }

        private FtpEntry() : base(false) { }

        private FtpEntry(bool isRoot) : base(isRoot) { }

        /// <summary>
        /// Only name, path and kind are set here; Size stays 0 and Date stays null.
        /// </summary>
        public FtpEntry(string name, string parentPath, bool isFolder) : base(false)
        {
            Name = name;
            Path = MakePath(parentPath, name);
            IsFolder = isFolder;
        }

        /// <summary>
        /// The root is the only entry built here with IsRoot true. Its Name equals its Path, so
        /// ToString shows the full path.
        /// </summary>
        public static FtpEntry MakeRoot(string path)
        {
            var root = new FtpEntry(true)
            {
                Path = path,
                IsFolder = true,
                Name = path,
            };

            return root;
        }
        /// <summary>
        /// Tries WINDOWS_DOS_PATTERN first, then WINDOWS_PATTERN1, then WINDOWS_PATTERN2, and reads
        /// groups from the first that matches.
        /// </summary>
        public static FtpEntry FromWindowsLine(string line, string parentPath, bool mlsd)
        {
            bool parsed = true;
            var regex = new Regex(WINDOWS_DOS_PATTERN, RegexOptions.Compiled | RegexOptions.IgnoreCase);
            var match = regex.Match(line);

            if (!match.Success)
            {   
                parsed = false;
                regex = new Regex(WINDOWS_PATTERN1, RegexOptions.Compiled | RegexOptions.IgnoreCase);
                match = regex.Match(line);
                if (match.Success)
                {
                    parsed = true;
                }
                else
                {
                    parsed = false;
                    regex = new Regex(WINDOWS_PATTERN2, RegexOptions.Compiled | RegexOptions.IgnoreCase);
                    match = regex.Match(line);
                    if (match.Success)
                    {
                        parsed = true;
                    }
                }
            }
            if (parsed)
            {
                FtpEntry entry = new FtpEntry();
                if (match.Groups["timestamp"].Success)
                {
                    try
                    {
                        // The text must fit "MM-dd-yy  hh:mmtt" with exactly two spaces: "05-25-09
                        // 10:45PM" gives month 5, day 25, two-digit year 09 and 22:45. Other
                        // timestamps, such as those captured by the ls-like patterns, throw
                        // FormatException, which is swallowed, so Date stays null.
                        entry.Date = DateTime.ParseExact(match.Groups["timestamp"].Value, "MM-dd-yy  hh:mmtt", CultureInfo.InvariantCulture);
                    }
                    catch (FormatException)
                    {
                    }
                }

                if (match.Groups["dir"].Success)
                {
                    // A DOS line marks a folder with <DIR> in the dir group, and the ls-like lines
                    // mark one with d. A file line has either no dir group or a dash, so IsFolder
                    // stays false.
                    entry.IsFolder = (match.Groups["dir"].Value == "<DIR>") || (match.Groups["dir"].Value == "d");
                }

                if (match.Groups["size"].Success)
                {
                    // A DOS <DIR> line has no size, so Size stays 0.
                    entry.Size = Int64.Parse(match.Groups["size"].Value);
                }

                if (match.Groups["name"].Success)
                {
                    // GetFileName keeps only the text after the last slash or backslash of the
                    // captured name.
                    entry.Name = System.IO.Path.GetFileName(match.Groups["name"].Value);
                }

                entry.Path = MakePath(parentPath, entry.Name);

                if ((entry.Name == ".") || (entry.Name == ".."))
                {
                    entry = null;   //should not be shown in the file list
                }
                return entry;
            }
            
            return null;
        }

        /// <summary>
        /// Without mlsd, the pattern also demands a leading space before the facts. When the first
        /// pattern misses, MLSD_ENTRY_PATTERN is tried.
        /// </summary>
        public static FtpEntry FromMLSXLine(string line, string parentPath, bool mlsd)
        {
            bool parsed = true;
            var regex = new Regex(mlsd ? MLSD_ENTRY_PATTERN : " (?:(?:modify=(?<date>\\d{14});)|(?:size=(?<size>\\d+);)|(?:type=(?<type>dir|file);)|(?:[^=]+=[^;]+;))*(?: (?<name>[^\\r\\n]+))", RegexOptions.Compiled | RegexOptions.IgnoreCase);
            var match = regex.Match(line);

            if (!match.Success)
            {
                parsed = false;
                regex = new Regex(MLSD_ENTRY_PATTERN, RegexOptions.Compiled | RegexOptions.IgnoreCase);
                match = regex.Match(line);
                if (match.Success)
                {
                    parsed = true;
                }
            }
            if (parsed)
            {
                FtpEntry entry = new FtpEntry();
                // Example: "modify=20090813204533;perm=flcdmpe;type=dir; Take it" gives a folder
                // named "Take it" with the time 20:45:33 on day 13, month 8 of 2009. With no size
                // fact, Size stays 0.
                if (match.Groups["size"].Success)
                {
                    entry.Size = Int64.Parse(match.Groups["size"].Value);
                }

                if (match.Groups["type"].Success)
                {
                    entry.IsFolder = (match.Groups["type"].Value == "dir");
                }

                if (match.Groups["name"].Success)
                {
                    entry.Name = System.IO.Path.GetFileName(match.Groups["name"].Value);
                }

                if (match.Groups["date"].Success)
                {
                    // This is not wrapped in a try, so 14 digits that do not form a valid time
                    // throw FormatException out of the method.
                    entry.Date = DateTime.ParseExact(match.Groups["date"].Value, "yyyyMMddHHmmss", CultureInfo.InvariantCulture);
                }

                entry.Path = MakePath(parentPath, entry.Name);

                if ((entry.Name == ".") || (entry.Name == ".."))
                {
                    entry = null;   //should not be shown in the file list
                }
                return entry;
            }
            return null;
        }

        /// <summary>
        /// Empty input and lines that do not match return null. Example: "drwxr-xr-x 2 user group
        /// 4096 Jan 11 15:40 folder" gives a folder with permissions rwxr-xr-x, two links, owner
        /// user, group group and size 0, since folder sizes are reset.
        /// </summary>
        public static FtpEntry FromUnixLine(string line, string parentPath)
        {
            if (String.IsNullOrEmpty(line))
            {
                return null;
            }

            var match = Regex.Match(line, UNIX_ENTRY_PATTERN, RegexOptions.Compiled);
            if (!match.Success)
            {
                return null;
            }

            FtpEntry entry = new FtpEntry();
            entry.IsFolder = match.Groups["dir"].Success;

            entry.Permissions = match.Groups["perm"].Value;
            entry.Owner = match.Groups["owner"].Value;
            entry.Group = match.Groups["group"].Value;
            // A link count above 32767 throws OverflowException.
            entry.HardLinks = Int16.Parse(match.Groups["links"].Value);
            entry.Size = Int64.Parse(match.Groups["size"].Value);
            
            if (entry.IsFolder)
            {
                entry.Size = 0;
            }

            //Datetimepase will fail for '.' and '..' entries
            DateTime currentTime = DateTime.Now;
            // Starts from the previous year; a yearless line moves to the current year only if its
            // month, day, hour and minute fall before now.
            string year = (currentTime.Year-1).ToString();
            DateTime dateTime;

            // The year is inferred by comparing with now. If now is in March, Jan 11 15:40 gets
            // the current year and Nov 3 10:00 gets the previous year. A time equal to the current
            // minute also counts as the previous year.
            if (match.Groups["year"].Value == "")//that means the entry doesn't have year as the editor shows
            {
                // This first parse only supplies month, day, hour and minute for the comparison,
                // with the current year as a placeholder.
                dateTime = ParseDateTime(match.Groups["year"].Value, match.Groups["month"].Value, match.Groups["day"].Value, match.Groups["hour"].Value, match.Groups["minutes"].Value);
                
                if ( currentTime.Month > dateTime.Month )
                    {
                        year = (currentTime.Year).ToString();
                    }
                else if (currentTime.Month == dateTime.Month )
                    {
                        if ( currentTime.Day > dateTime.Day )
                            {
                                year = (currentTime.Year).ToString();
                            }
                        else if ( currentTime.Day == dateTime.Day)
                            {
                                if ( currentTime.Hour > dateTime.Hour)
                                    {
                                        year = (currentTime.Year).ToString();
                                    }
                                else if( currentTime.Hour == dateTime.Hour)
                                    {
                                        if ( currentTime.Minute > dateTime.Minute )
                                        {
                                            year = (currentTime.Year).ToString();
                                        }
                                    }
                            }
                    }
            }
            else
            {
                year = match.Groups["year"].Value;
            }
            // A line with a year has no hour group, so the date gets midnight.
            dateTime = ParseDateTime(year, match.Groups["month"].Value, match.Groups["day"].Value, match.Groups["hour"].Value, match.Groups["minutes"].Value);
            entry.Date = dateTime;
            // The name is taken whole, spaces included, unlike the Windows and MLSD parsers, which
            // keep only the part after the last separator.
            entry.Name = match.Groups["name"].Value;
            entry.Path = FtpEntry.MakePath(parentPath, entry.Name);
            
            if ((entry.Name == ".") || (entry.Name == ".."))
            {
                entry = null;   //should not be shown in the file list
            }
            return entry;
        }

        /// <summary>
        /// Builds the text for the invariant-culture "yyyy MMM d" format. ("2009", "sep", "26")
        /// gives 26 Sep 2009. With an empty year, this year is used. With an hour, " HH:mm" is
        /// appended, e.g. " 15:40".
        /// </summary>
        private static DateTime ParseDateTime(string year, string month, string day, string hour, string minutes)
        {
            StringBuilder dateBuilder = new StringBuilder();
            dateBuilder.AppendFormat("{0} {1} {2}", String.IsNullOrEmpty(year) ? DateTime.Now.Year.ToString() : year, month, day);

            StringBuilder dateFormatBuilder = new StringBuilder("yyyy MMM d");

            if (!String.IsNullOrEmpty(hour))
            {
                dateBuilder.AppendFormat(" {0}:{1}", hour, minutes);
                dateFormatBuilder.Append(" HH:mm");
            }
            
            // Throws FormatException when the pieces do not fit the format, for example a month
            // name that is not an English three-letter abbreviation.
            return DateTime.ParseExact(
                dateBuilder.ToString(),
                dateFormatBuilder.ToString(),
                CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Joins with a slash unless the base is exactly "/": ("/", "a") gives "/a" and ("/pub",
        /// "a") gives "/pub/a".
        /// </summary>
        public static string MakePath(string basePath, string childName)
        {
            return String.Format("{0}{1}{2}", basePath, basePath != "/" ? "/" : "", childName);
        }

        /// <summary>
        /// Shows Name rather than the base class's path-derived text.
        /// </summary>
        public override string ToString()
        {
            return Name;
        }
    }
}
