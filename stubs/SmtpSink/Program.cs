// Stand-in for the site's outgoing mail server (SmtpServerAddress/SmtpServerPort in web.config): an SMTP sink on
// 127.0.0.1 that accepts every mail and stores it, envelope first, as an .eml file; it relays nothing.
//   SmtpSink [--port 2525] [--dir .data/mail]
using System.Net;
using System.Net.Sockets;
using System.Text;

namespace SmtpSink;

public static class Program
{
    static string dir = ".data/mail";
    static int count;

    public static int Main(string[] args)
    {
        int port = 2525;
        for (int i = 0; i < args.Length; i++)
        {
            if (args[i] == "--port" && i + 1 < args.Length) port = int.Parse(args[++i]);
            else if (args[i] == "--dir" && i + 1 < args.Length) dir = args[++i];
        }
        Directory.CreateDirectory(dir);
        var listener = new TcpListener(IPAddress.Loopback, port);
        listener.Start();
        Console.WriteLine($"SMTP sink listening on 127.0.0.1:{port}, mails go to {Path.GetFullPath(dir)}");
        while (true)
        {
            var client = listener.AcceptTcpClient();
            new Thread(() => Serve(client)) { IsBackground = true }.Start();
        }
    }

    static void Serve(TcpClient client)
    {
        using (client)
        using (var stream = client.GetStream())
        {
            var latin1 = Encoding.Latin1;
            var reader = new StreamReader(stream, latin1);
            var writer = new StreamWriter(stream, latin1) { NewLine = "\r\n", AutoFlush = true };
            string from = null;
            var to = new List<string>();
            writer.WriteLine("220 localhost SMTP sink ready");
            try
            {
                string line;
                while ((line = reader.ReadLine()) != null)
                {
                    string verb = line.Length >= 4 ? line.Substring(0, 4).ToUpperInvariant() : line.ToUpperInvariant();
                    string arg = line.Length > 5 ? line.Substring(5).Trim() : "";
                    switch (verb)
                    {
                        case "EHLO":
                            writer.WriteLine("250-localhost");
                            writer.WriteLine("250-8BITMIME");
                            // SIZE is announced but never checked, so a larger message is still
                            // taken, where a server that announces SIZE refuses messages over that
                            // limit.
                            writer.WriteLine("250 SIZE 52428800");
                            break;
                        case "HELO": writer.WriteLine("250 localhost"); break;
                        case "MAIL": from = Address(arg); to.Clear(); writer.WriteLine("250 OK"); break;
                        case "RCPT":
                            if (from == null) { writer.WriteLine("503 MAIL first"); break; }
                            to.Add(Address(arg));
                            writer.WriteLine("250 OK");
                            break;
                        case "DATA":
                            if (to.Count == 0) { writer.WriteLine("503 RCPT first"); break; }
                            writer.WriteLine("354 End data with <CR><LF>.<CR><LF>");
                            var body = new StringBuilder();
                            // A connection that closes before the lone dot still has its partial
                            // message saved, where an SMTP server must not deliver an unfinished
                            // message.
                            while ((line = reader.ReadLine()) != null && line != ".")
                                body.Append(line.StartsWith("..") ? line.Substring(1) : line).Append("\r\n");
                            string file = Save(from, to, body.ToString());
                            writer.WriteLine($"250 OK queued as {Path.GetFileNameWithoutExtension(file)}");
                            from = null;
                            to.Clear();
                            break;
                        case "RSET": from = null; to.Clear(); writer.WriteLine("250 OK"); break;
                        case "NOOP": writer.WriteLine("250 OK"); break;
                        case "QUIT": writer.WriteLine("221 Bye"); return;
                        default: writer.WriteLine("502 Command not implemented"); break;
                    }
                }
            }
            catch (IOException)
            {
            }
        }
    }

    // The address between < and > of "FROM:<a@b>" / "TO:<a@b>", else what follows the colon.
    static string Address(string arg)
    {
        int lt = arg.IndexOf('<'), gt = arg.IndexOf('>');
        if (lt >= 0 && gt > lt) return arg.Substring(lt + 1, gt - lt - 1);
        int colon = arg.IndexOf(':');
        return (colon >= 0 ? arg.Substring(colon + 1) : arg).Trim();
    }

    static string Save(string from, List<string> to, string message)
    {
        string name = $"{DateTime.UtcNow:yyyyMMdd-HHmmss-fff}-{Interlocked.Increment(ref count)}.eml";
        string path = Path.Combine(dir, name);
        var head = new StringBuilder();
        head.Append("X-Envelope-From: ").Append(from).Append("\r\n");
        foreach (var rcpt in to) head.Append("X-Envelope-To: ").Append(rcpt).Append("\r\n");
        File.WriteAllText(path, head + message, Encoding.Latin1);
        Console.WriteLine($"mail from {from} to {string.Join(", ", to)} -> {name}");
        return path;
    }
}
