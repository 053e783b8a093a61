// Stand-in for Microsoft SQL Server: a TDS server on 127.0.0.1 that runs every statement on MariaDB.
//   SqlServer [--port 1433]            serve (port also from EXCISE_SQL_PORT)
//   SqlServer --run-script file.sql    run a T-SQL script with GO separators through the translator
// The MariaDB connection string comes from EXCISE_MYSQL.
using System.Net;
using System.Net.Sockets;

namespace SqlServer;

public static class Program
{
    public static int Main(string[] args)
    {
        var cs = Environment.GetEnvironmentVariable("EXCISE_MYSQL") ?? "Server=127.0.0.1;Port=3307;Database=Excise;User ID=excise;Password=excise";
        int port = int.TryParse(Environment.GetEnvironmentVariable("EXCISE_SQL_PORT"), out var ep) ? ep : 1433;
        string script = null;
        for (int i = 0; i < args.Length; i++)
        {
            if (args[i] == "--port" && i + 1 < args.Length) port = int.Parse(args[++i]);
            else if (args[i] == "--run-script" && i + 1 < args.Length) script = args[++i];
        }
        if (script != null)
        {
            var session = new Session(null, cs);
            session.Db = Session.Open(cs);
            int failed = session.Script(File.ReadAllText(script), Console.Error);
            Console.WriteLine($"{Path.GetFileName(script)}: {(failed == 0 ? "done" : failed + " batch(es) failed")}");
            return failed == 0 ? 0 : 1;
        }
        var listener = new TcpListener(IPAddress.Loopback, port);
        listener.Start();
        Console.WriteLine($"SQL Server stand-in listening on 127.0.0.1:{port}");
        while (true)
        {
            var client = listener.AcceptTcpClient();
            new Thread(() => new Session(client, cs).Run()) { IsBackground = true }.Start();
        }
    }
}
