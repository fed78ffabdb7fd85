// Stand-in for a product's Inno Setup installer, an outside program. It installs nothing: it
// appends the arguments it was started with to <its own path>.args.txt and ends with code 0.
using System;
using System.IO;
using System.Reflection;

namespace Setup
{
    public static class Setup
    {
        public static int Main(string[] args)
        {
            File.AppendAllText(Assembly.GetExecutingAssembly().Location + ".args.txt", string.Join(" ", args) + Environment.NewLine);
            return 0;
        }
    }
}
