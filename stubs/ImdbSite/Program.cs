// Runs the film site stand-in (see Site.cs) on the port given, until it is stopped.
using System;
using System.IO;
using System.Threading;

namespace ImdbSite
{
    public static class Program
    {
        public static void Main(string[] args)
        {
            Site site = new Site(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "catalog.txt"));
            site.Start(int.Parse(args[0]));
            Console.WriteLine("Film site stand-in answering on 127.0.0.1:" + args[0]);
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
