using System;
using System.IO;
using RalsaVia.Utilities.Common;

namespace FolderCopy
{
    /// <summary>
    /// Copies the folder named first on the command line to the second, then compares each copy
    /// with its source: FolderCopy SOURCE DESTINATION
    /// </summary>
    static class Program
    {
        static int Main(string[] args)
        {
            CoreEventLog utils = new CoreEventLog();
            if (!utils.CoreFolderCopy(args[0], args[1]))
            {
                Console.WriteLine("Copy failed.");
                return 1;
            }
            int differ = 0;
            foreach (string file in Directory.GetFiles(args[0], "*", SearchOption.AllDirectories))
            {
                string copy = Path.Combine(args[1], file.Substring(args[0].TrimEnd('/', '\\').Length + 1));
                bool dup = false;
                string err = "";
                bool same = utils.CompareFileBytes(file, copy, ref dup, ref err);
                Console.WriteLine((same ? "same     " : "DIFFERS  ") + copy);
                if (!same) differ++;
            }
            return differ == 0 ? 0 : 1;
        }
    }
}
