using System;
using Web20Tools.Feed.Atom;

namespace AtomConvert
{
    /// <summary>
    /// Console example of the library: checks an address, loads the feed at it and prints
    /// the summary of its version.
    /// </summary>
    public static class Program
    {
        public static int Main(string[] args)
        {
            if (args.Length != 1 || !Atom03.CheckUrl(args[0]))
            {
                Console.Error.WriteLine("usage: AtomConvertExample.exe <feed address>");
                return 2;
            }
            AtomFeed feed;
            try
            {
                feed = AtomFeed.Load(args[0]);
            }
            catch (AtomReaderException ex)
            {
                Console.Error.WriteLine(ex.Message);
                return 1;
            }
            if (feed is AtomFeed10)
                Console.Write(new Atom10().DisplayFeed10((AtomFeed10)feed));
            else
                Console.Write(new Atom03().DisplayFeed03((AtomFeed03)feed));
            return 0;
        }
    }
}
