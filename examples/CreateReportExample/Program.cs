// Starts a report run as a calling program of the suite does: the settings from the program's
// own folder, then one of CreateReportClass's two forms, chosen by the arguments:
//   X|Z DAILY|PT1|PT2 id [id ...]           reports read from the register
//   X|Z DAILY|PT1|PT2 id xzfile [pgmfile]   one saved report opened again
// It prints the count of new sheets and the open book as the Excel stand-in writes it, or the
// exception's message.
using System;
using System.Windows.Forms;
using TALSALIN.Sale;
using TALSALIN.Sale.CreateReport;
using TALSALIN.Sale.IniFile;

class Program
{
    static int Main(string[] args)
    {
        int id;
        try
        {
            new PathClass().SetRootDir(Application.StartupPath);
            new CUtilIniClass().Initialize(Application.StartupPath);
            new DailyPTClass().Initialize();

            CreateReportClass report = new CreateReportClass();
            if (args.Length >= 4 && !int.TryParse(args[3], out id))
            {
                report.CreateReport(args[0], args[1], Convert.ToInt32(args[2]), args[3], args.Length > 4 ? args[4] : null);
            }
            else
            {
                string[] ids = new string[args.Length - 2];
                Array.Copy(args, 2, ids, 0, ids.Length);
                report.CreateReport(args[0], args[1], ids);
                Console.WriteLine("ViewReportCnt: {0}", report.ViewReportCnt);
            }
        }
        catch (Exception e)
        {
            Console.WriteLine("Error: {0}", e.Message);
        }
        Console.Write(Excel.Application.Running == null ? "Excel has quit\n" : Excel.Application.Running.BookText());
        return 0;
    }
}
