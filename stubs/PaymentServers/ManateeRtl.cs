// Stand-in for the ManateeRTL e-check SOAP service (the ws proxy of part 006) at /ws/paymentservice.ws/ws.asmx, the
// path of the address the proxy names: ValidateRoutingNumber, IssueNumber and SubmitCheck. The wrapper and result
// elements are in the binding's namespace; the members of the ecData result are in the types' namespace.
using System.Globalization;
using System.Xml.Linq;

namespace PaymentServers;

public static class ManateeRtl
{
    static readonly XNamespace Binding = "http://ws2.stage.billing.example:8030/ws/PaymentService.ws/";
    static readonly XNamespace Types = "http://ws2.stage.payments.example:8030/ws/PaymentService.ws/";
    static long issued;

    public static void Map(WebApplication app) => app.MapPost("/ws/paymentservice.ws/ws.asmx", (Delegate)Call);

    static async Task<IResult> Call(HttpContext context)
    {
        string body = await Gateway.ReadBody(context.Request);
        var call = Gateway.SoapOperation(body);
        string operation = call?.Name.LocalName;
        object result;
        switch (operation)
        {
            case "ValidateRoutingNumber":
                string routing = Gateway.Arg(call, "Routing_Number").Trim();
                bool valid = Gateway.IsRoutingNumber(routing);
                result = EcData(("Routing_Number", routing), ("hasError", valid ? "false" : "true"),
                    ("ErrorMessage", valid ? "" : "Invalid Routing Number"), ("isValid", valid ? "true" : "false"));
                break;
            case "IssueNumber":
                if (Gateway.Blank(Gateway.Arg(call, "AppName")))
                    return Gateway.Reply(context, "manateertl", body, Gateway.SoapFault("AppName is required"), Gateway.SoapType, 500);
                result = (DateTime.UtcNow.ToString("yyMMdd", CultureInfo.InvariantCulture) +
                          Interlocked.Increment(ref issued).ToString("000000", CultureInfo.InvariantCulture));
                break;
            case "SubmitCheck":
                string reason = Gateway.Blank(Gateway.Arg(call, "AppName")) ? "AppName is required"
                    : Gateway.CheckAmount(Gateway.Arg(call, "Amount"))
                      ?? Gateway.CheckBank(Gateway.Arg(call, "Routing_Number"), Gateway.Arg(call, "Account_Number"));
                if (reason == null && !Gateway.Approve) reason = Gateway.DeclinedText;
                result = EcData(("AppName", Gateway.Arg(call, "AppName")), ("TransActionID", Gateway.Arg(call, "TransactionID")),
                    ("Routing_Number", Gateway.Arg(call, "Routing_Number")), ("Check_Number", Gateway.Arg(call, "Check_Number")),
                    ("ReceiptNumber", reason == null ? Gateway.NewReference("RTL") : ""),
                    ("hasError", reason == null ? "false" : "true"), ("Message", reason == null ? "Accepted" : ""),
                    ("ErrorMessage", reason ?? ""), ("isValid", reason == null ? "true" : "false"));
                break;
            default:
                return Gateway.Reply(context, "manateertl", body, Gateway.SoapFault("Unknown operation"), Gateway.SoapType, 500);
        }
        var reply = new XElement(Binding + (operation + "Response"), new XElement(Binding + (operation + "Result"), result));
        return Gateway.Reply(context, "manateertl", body, Gateway.SoapEnvelope(reply), Gateway.SoapType);
    }

    /// <summary>ecData members, given in the order the type declares them.</summary>
    static XElement[] EcData(params (string Name, string Value)[] members) =>
        members.Select(m => new XElement(Types + m.Name, m.Value)).ToArray();
}
