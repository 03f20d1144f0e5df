// Stand-in for the host's updater program (served by the update server stand-in): it records the
// argument it was started with in SmartUpdater.log beside itself, and does nothing else.
using System;
using System.IO;

static class SmartUpdater
{
    static void Main(string[] args)
    {
        File.AppendAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SmartUpdater.log"), string.Join(" ", args) + Environment.NewLine);
    }
}
