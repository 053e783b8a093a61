// Stand-in for the PartnerService SOAP 1.1 web service (PartnerWebSvcs, namespace http://tempuri.org/) at
// /partner/partnerwebsvcs.asmx: MakePayment, answered with an AuthorizationReturn.
using System.Xml.Linq;

namespace PaymentServers;

public static class PartnerService
{
    static readonly XNamespace Tempuri = "http://tempuri.org/";

    public static void Map(WebApplication app) => app.MapPost("/partner/partnerwebsvcs.asmx", (Delegate)Call);

    static async Task<IResult> Call(HttpContext context)
    {
        string body = await Gateway.ReadBody(context.Request);
        var operation = Gateway.SoapOperation(body);
        if (operation?.Name.LocalName != "MakePayment")
            return Gateway.Reply(context, "partnerservice", body, Gateway.SoapFault("Unknown operation"), Gateway.SoapType, 500);
        string reason = Check(operation);
        if (reason == null && !Gateway.Approve) reason = Gateway.DeclinedText;
        string transactionId = reason == null ? Gateway.NewReference("PS") : "";
        var result = new XElement(Tempuri + "MakePaymentResult",
            new XElement(Tempuri + "TransactionID", transactionId),
            new XElement(Tempuri + "AuthorizationMessage", reason ?? "Approved"),
            new XElement(Tempuri + "AuthorizationSuccess", reason == null ? "true" : "false"),
            new XElement(Tempuri + "AuthorizationInvoice", reason == null ? $"{transactionId} {Gateway.Arg(operation, "strPurchaserName")}".Trim() : ""));
        return Gateway.Reply(context, "partnerservice", body,
            Gateway.SoapEnvelope(new XElement(Tempuri + "MakePaymentResponse", result)), Gateway.SoapType);
    }

    static string Check(XElement call)
    {
        if (Gateway.Blank(Gateway.Arg(call, "strUsername")) || Gateway.Blank(Gateway.Arg(call, "strPassword")))
            return "Invalid username or password";
        string amount = Gateway.CheckAmount(Gateway.Arg(call, "dblCourtAmount"));
        if (amount != null) return amount;
        var payment = Gateway.ArgElement(call, "objPayment");
        if (payment == null) return "No payment information";
        if (Gateway.Arg(payment, "PaymentType").Equals("echeck", StringComparison.OrdinalIgnoreCase))
            return Gateway.CheckBank(Gateway.Arg(payment, "ACH_RoutingNum"), Gateway.Arg(payment, "ACH_AccountNum"));
        return Gateway.CheckCard(Gateway.Arg(payment, "CardNum"), Gateway.Arg(payment, "ExpMonth"), Gateway.Arg(payment, "ExpYear"));
    }
}
