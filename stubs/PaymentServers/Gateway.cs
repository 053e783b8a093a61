// Stand-in helpers shared by the payment-server stand-ins: the checks made on what a request carries (amounts, ABA
// routing-number checksum, account digits, card Luhn check and expiry), reference numbers, the approvals switch,
// SOAP envelopes, and the record of each request and reply under the record folder.
using System.Globalization;
using System.Text;
using System.Text.Encodings.Web;
using System.Text.Json;
using System.Text.Json.Nodes;
using System.Xml.Linq;

namespace PaymentServers;

public static class Gateway
{
    /// <summary>On until POST /standin/approvals?on=false: a valid payment is then declined with DeclinedText.</summary>
    public static volatile bool Approve = true;
    public const string DeclinedText = "Declined: approvals are off in the payment stand-in";

    public static string RecordDir = ".data/payments";
    static long sequence;

    /// <summary>A new reference, e.g. PE261214203015001: prefix, UTC time, then a running number.</summary>
    public static string NewReference(string prefix) =>
        prefix + DateTime.UtcNow.ToString("yyMMddHHmmss", CultureInfo.InvariantCulture) +
        (Interlocked.Increment(ref sequence) % 1000).ToString("000", CultureInfo.InvariantCulture);

    public static string NewToken() => Guid.NewGuid().ToString("N");

    /// <summary>An amount as the callers write it ("1,234.50", "$12.5"); false when it is no number.</summary>
    public static bool TryAmount(string text, out decimal amount) =>
        decimal.TryParse((text ?? "").Replace("$", "").Replace(",", "").Trim(), NumberStyles.Number,
            CultureInfo.InvariantCulture, out amount);

    /// <summary>The reason an amount is refused, or null when it is a number above zero.</summary>
    public static string CheckAmount(string text, string name = "Amount")
    {
        if (!TryAmount(text, out decimal amount)) return $"{name} is not a number";
        return amount > 0 ? null : $"{name} must be above zero";
    }

    static readonly JsonSerializerOptions jsonOptions = new() { Encoder = JavaScriptEncoder.UnsafeRelaxedJsonEscaping };

    /// <summary>JSON text with "&lt;nil&gt;" and the like written as they are.</summary>
    public static string Json(JsonNode node) => node.ToJsonString(jsonOptions);

    public static string Money(decimal amount) => amount.ToString("0.00", CultureInfo.InvariantCulture);

    static bool AllDigits(string s) => s.Length > 0 && s.All(c => c >= '0' && c <= '9');

    /// <summary>ABA check: 9 digits with 3·(d1+d4+d7) + 7·(d2+d5+d8) + (d3+d6+d9) a multiple of 10.</summary>
    public static bool IsRoutingNumber(string routing)
    {
        routing = (routing ?? "").Trim();
        if (routing.Length != 9 || !AllDigits(routing)) return false;
        int[] weight = { 3, 7, 1 };
        int sum = 0;
        for (int i = 0; i < 9; i++) sum += (routing[i] - '0') * weight[i % 3];
        return sum % 10 == 0;
    }

    /// <summary>The reason bank details are refused, or null: ABA routing number, 4 to 17 account digits.</summary>
    public static string CheckBank(string routing, string account)
    {
        if (!IsRoutingNumber(routing)) return "Invalid Routing Number";
        account = (account ?? "").Trim();
        if (!AllDigits(account) || account.Length < 4 || account.Length > 17) return "Invalid Account Number";
        return null;
    }

    /// <summary>The reason a card is refused, or null: 13 to 19 digits passing Luhn, expiry month not past.</summary>
    public static string CheckCard(string number, string month, string year)
    {
        number = (number ?? "").Replace(" ", "").Replace("-", "");
        if (!AllDigits(number) || number.Length < 13 || number.Length > 19) return "Invalid Card Number";
        int sum = 0;
        for (int i = 0; i < number.Length; i++)
        {
            int d = number[number.Length - 1 - i] - '0';
            if (i % 2 == 1) { d *= 2; if (d > 9) d -= 9; }
            sum += d;
        }
        if (sum % 10 != 0) return "Invalid Card Number";
        if (!int.TryParse((month ?? "").Trim(), out int m) || m < 1 || m > 12) return "Invalid Expiration Month";
        if (!int.TryParse((year ?? "").Trim(), out int y) || y < 0) return "Invalid Expiration Year";
        if (y < 100) y += 2000;
        var now = DateTime.Now;
        if (y < now.Year || (y == now.Year && m < now.Month)) return "Card Expired";
        return null;
    }

    public static bool Blank(string s) => string.IsNullOrWhiteSpace(s);

    public static async Task<string> ReadBody(HttpRequest request, Encoding encoding = null)
    {
        using var reader = new StreamReader(request.Body, encoding ?? Encoding.UTF8);
        return await reader.ReadToEndAsync();
    }

    /// <summary>Records the exchange, then answers with it.</summary>
    public static IResult Reply(HttpContext context, string provider, string request, string reply,
        string contentType, int status = 200)
    {
        Record(provider, context.Request.Method + " " + context.Request.Path + context.Request.QueryString, request,
            status, reply);
        return Results.Content(reply, contentType, Encoding.UTF8, status);
    }

    static readonly object recordLock = new();

    static void Record(string provider, string target, string request, int status, string reply)
    {
        try
        {
            lock (recordLock)
            {
                Directory.CreateDirectory(RecordDir);
                string stamp = DateTime.UtcNow.ToString("yyyyMMdd-HHmmss-fff", CultureInfo.InvariantCulture);
                File.WriteAllText(Path.Combine(RecordDir, $"{stamp}-{Interlocked.Increment(ref sequence)}-{provider}.txt"),
                    $"{target}\n\n{request}\n\n--- reply {status}\n\n{reply}\n");
            }
        }
        catch (IOException ex)
        {
            Console.Error.WriteLine("record: " + ex.Message);
        }
    }

    public static readonly XNamespace Soap = "http://schemas.xmlsoap.org/soap/envelope/";

    /// <summary>The operation element inside a SOAP 1.1 Body, or null.</summary>
    public static XElement SoapOperation(string envelope)
    {
        try
        {
            var body = XDocument.Parse(envelope).Root?.Elements().FirstOrDefault(e => e.Name.LocalName == "Body");
            return body?.Elements().FirstOrDefault();
        }
        catch (System.Xml.XmlException)
        {
            return null;
        }
    }

    /// <summary>A parameter of a wrapped document/literal call, found by its local name ("" when absent).</summary>
    public static string Arg(XElement parent, string name) =>
        parent?.Elements().FirstOrDefault(e => e.Name.LocalName == name)?.Value ?? "";

    public static XElement ArgElement(XElement parent, string name) =>
        parent?.Elements().FirstOrDefault(e => e.Name.LocalName == name);

    public static string SoapEnvelope(XElement content) =>
        "<?xml version=\"1.0\" encoding=\"utf-8\"?>" +
        new XElement(Soap + "Envelope", new XAttribute(XNamespace.Xmlns + "soap", Soap.NamespaceName),
            new XElement(Soap + "Body", content)).ToString(SaveOptions.DisableFormatting);

    public static string SoapFault(string message) =>
        SoapEnvelope(new XElement(Soap + "Fault",
            new XElement("faultcode", "soap:Client"), new XElement("faultstring", message)));

    public const string SoapType = "text/xml; charset=utf-8";
}
