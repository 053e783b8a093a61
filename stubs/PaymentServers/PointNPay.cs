// Stand-in for the PointNPay e-check service at /pointnpay: a form post whose instream field is the
// <root><data><struct> XML (sent unencoded), answered with <result><status> (0 = taken), <ordernumber>, <errors>.
using System.Net;
using System.Xml.Linq;

namespace PaymentServers;

public static class PointNPay
{
    public static void Map(WebApplication app) => app.MapPost("/pointnpay", (Delegate)Payment);

    static async Task<IResult> Payment(HttpContext context)
    {
        string body = await Gateway.ReadBody(context.Request);
        string instream = body.StartsWith("instream=", StringComparison.Ordinal) ? body.Substring(9) : body;
        if (!instream.TrimStart().StartsWith('<')) instream = WebUtility.UrlDecode(instream);
        XElement data = null;
        try { data = XDocument.Parse(instream).Root?.Element("data")?.Element("struct"); } catch (System.Xml.XmlException) { }
        string error = data == null ? "instream is not a root/data/struct document" : Check(data);
        var result = new XElement("result");
        if (error != null) result.Add(new XElement("status", "-1"), new XElement("errors", error));
        else if (!Gateway.Approve) result.Add(new XElement("status", "-2"), new XElement("errors", Gateway.DeclinedText));
        else result.Add(new XElement("status", "0"), new XElement("ordernumber", Gateway.NewReference("PNP")));
        return Gateway.Reply(context, "pointnpay", body, result.ToString(), "text/xml; charset=utf-8");
    }

    static string Check(XElement data)
    {
        string Field(string name) => data.Element(name)?.Value.Trim() ?? "";
        if (Gateway.Blank(Field("UserName")) || Gateway.Blank(Field("Password"))) return "Invalid UserName or Password";
        if (Field("Action") != "PaymentEcheck") return "Unknown Action";
        if (Field("CheckType") != "C" && Field("CheckType") != "S") return "Invalid CheckType";
        string bank = Gateway.CheckBank(Field("CheckRoutingNumber"), Field("CheckAccountNumber"));
        if (bank != null) return bank;
        var products = data.Element("Products")?.Elements("Product").ToList() ?? new List<XElement>();
        if (products.Count == 0) return "No Products";
        foreach (var product in products)
        {
            if (Gateway.Blank(product.Element("ProductID")?.Value)) return "The specified ProductID was not found.";
            string amount = Gateway.CheckAmount(product.Element("Amount")?.Value);
            if (amount != null) return amount;
        }
        return null;
    }
}
