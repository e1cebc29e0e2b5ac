/*
 * Reads a key=value text file line by line and picks up the separated and unseparated channel
 * counts. It collects the value of each numbered channel line whose number is from 1 up to the
 * count read so far, so count lines must come before channel lines. If the separated count is zero
 * or below, the unseparated list is returned; otherwise the separated list is.
 */
using System;
using System.Collections;
using System.Globalization;
using System.IO;

namespace CfrPart11
{
    internal static class DSFileParser
    {
        //Read a a line from the .DS (sep or unsep channel file and see what number it is
        internal static ArrayList ParseDSFile(string imageFullFileName)
        {
            ArrayList unsepChannels = new ArrayList();
            ArrayList sepChannels = new ArrayList();

            string line;
            int unsep = 0;
            int sep = 0;

            using (StreamReader stream = new StreamReader(imageFullFileName))
            {
                while ((line = stream.ReadLine()) != null)
                {
                    if (line.StartsWith("DS_UNSEP_CHANNEL_COUNT", false, CultureInfo.InvariantCulture))
                    {
                        unsep = Convert.ToInt32(line.Substring(line.IndexOf("=") + 1), CultureInfo.InvariantCulture);
                    }
                    else if (line.StartsWith("DS_SEP_CHANNEL_COUNT", false, CultureInfo.InvariantCulture))
                    {
                        sep = Convert.ToInt32(line.Substring(line.IndexOf("=") + 1), CultureInfo.InvariantCulture);
                    }
                    else if (line.StartsWith("UNSEP_CHANNEL", false, CultureInfo.InvariantCulture))
                    {
                        // Reads only the one character after the 13-character prefix, so channel
                        // numbers run 1 to 9. For example, "UNSEP_CHANNEL3=Red" gives 3 and stores
                        // "Red".
                        int channelNum = Convert.ToInt32(line.Substring(13, 1), CultureInfo.InvariantCulture);
                        // Skips channel 0 and any channel above the count, which includes every
                        // channel line seen before its count line, since the counts start at 0.
                        if ((channelNum != 0) && (channelNum <= unsep))
                        {
                            unsepChannels.Add(line.Substring(line.IndexOf("=") + 1));
                        }
                    }
                    else if (line.StartsWith("SEP_CHANNEL", false, CultureInfo.InvariantCulture))
                    {
                        int channelNum = Convert.ToInt32(line.Substring(11, 1), CultureInfo.InvariantCulture);
                        if ((channelNum != 0) && (channelNum <= sep))
                        {
                            sepChannels.Add(line.Substring(line.IndexOf("=") + 1));
                        }
                    }
                }
            }

            if (sep <= 0)
            {
                return unsepChannels;
            }
            return sepChannels;
        }
    }
}
