// Stand-in for XZBatch.exe, the suite's data-creation batch, which is not in this code. It only
// says how it was started: its arguments and working folder, on the console and in XZBatch.log
// beside it, and ends.
using System;
using System.IO;

class Program
{
    static void Main(string[] args)
    {
        string text = string.Format("XZBatch started in {0} with: {1}", Environment.CurrentDirectory, string.Join(" ", args));
        Console.WriteLine(text);
        File.WriteAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "XZBatch.log"), text);
    }
}
