// Stand-in for C_COMW.EXE, the register's communication tool (the register is a device, and
// neither is to be had here). It takes the command lines that C_ComwThreadClass builds:
//   X|Z "resultfile" code -lo -d"C_UTIL.ini" -i -T    report data of a code (DAILY/PT offset + report id)
//   R "resultfile" pgmid -lo -d"C_UTIL.ini" -i -T      program data
// and writes that code's current data from ECR_MEMORY beside it, the register's memory, into the
// result file. It ends with 0, or with 1 when there is no data for the code.
using System;
using System.IO;

class Program
{
    static int Main(string[] args)
    {
        if (args.Length < 3)
        {
            return 1;
        }
        int code;
        if (!int.TryParse(args[2], out code))
        {
            return 1;
        }
        string name = string.Format(args[0] == "R" ? "PGM{0:000}.csv" : "XZ{0:000}.csv", code);
        string data = Path.Combine(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ECR_MEMORY"), name);
        if ((args[0] != "X" && args[0] != "Z" && args[0] != "R") || !File.Exists(data))
        {
            return 1;
        }
        File.Copy(data, args[1].Replace('\\', '/'), true);
        return 0;
    }
}
