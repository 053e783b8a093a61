// Stand-in for the outside payment servers and SOAP payment services the site calls (PaymentExpress, Bill2Pay and its
// PP API, EGov18, PointNPay, the PartnerService and ManateeRTL SOAP services): one HTTP server on 127.0.0.1 that
// checks what arrives and answers in each provider's reply format; it calls nothing further out.
//   PaymentServers [--port 8090] [--dir .data/payments]
// Each request and reply is kept as a text file in the --dir folder. A payment that passes the checks is approved with
// a new transaction number unless a caller switches approvals off: POST /standin/approvals?on=false (on=true again).
using System.Text;
using PaymentServers;

int port = 8090;
for (int i = 0; i < args.Length; i++)
{
    if (args[i] == "--port" && i + 1 < args.Length) port = int.Parse(args[++i]);
    else if (args[i] == "--dir" && i + 1 < args.Length) Gateway.RecordDir = args[++i];
    else if (int.TryParse(args[i], out int p)) port = p;
}
Encoding.RegisterProvider(CodePagesEncodingProvider.Instance);

var builder = WebApplication.CreateSlimBuilder();
builder.WebHost.UseUrls($"http://127.0.0.1:{port}");
builder.Logging.ClearProviders();
var app = builder.Build();

app.MapPost("/standin/approvals", (HttpContext context) =>
{
    Gateway.Approve = string.Equals(context.Request.Query["on"], "true", StringComparison.OrdinalIgnoreCase);
    return Results.Text(Gateway.Approve ? "approvals on\n" : "approvals off\n");
});
PaymentExpress.Map(app);
Bill2Pay.Map(app);
EGov18.Map(app);
PointNPay.Map(app);
PartnerService.Map(app);
ManateeRtl.Map(app);

Console.WriteLine($"Payment servers stand-in listening on http://127.0.0.1:{port}/, records in {Path.GetFullPath(Gateway.RecordDir)}");
app.Run();
