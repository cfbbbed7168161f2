// Stands in for SQL Server (which can't be had here): listens on 127.0.0.1 and speaks the part of TDS that
// System.Data.SqlClient uses, handing every batch and procedure call on to MariaDB.
// Settings: appsettings.json beside the program ("Port", "MariaDb" = a MySqlConnector connection string without
// a database).
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.Json;

namespace SqlServer
{
    public static class Program
    {
        public static void Main(string[] args)
        {
            Encoding.RegisterProvider(CodePagesEncodingProvider.Instance);
            var settings = new Dictionary<string, string> { ["Port"] = "14330", ["MariaDb"] = "Server=127.0.0.1;User ID=se;Password=se" };
            string file = Path.Combine(AppContext.BaseDirectory, "appsettings.json");
            if (File.Exists(file))
                foreach (var p in JsonDocument.Parse(File.ReadAllText(file)).RootElement.EnumerateObject())
                    settings[p.Name] = p.Value.ToString();
            var listener = new TcpListener(IPAddress.Loopback, int.Parse(settings["Port"]));
            listener.Start();
            Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" + settings["Port"]);
            while (true)
            {
                TcpClient client = listener.AcceptTcpClient();
                new Thread(() => new TdsSession(client, settings["MariaDb"]).Run()) { IsBackground = true }.Start();
            }
        }
    }
}
