// Stand-in for the PaymentExpress gateway: the XML API (POST text/xml <request type="fee"|"charge">, read by
// cPaymentExpressHelper) at /paymentexpress, and the POS JSON API (auth_token, fee, pinpad_activation, then the
// activation_status poll) under /paymentexpress/pos/.
// Fee rule: 0 for type "echeck", 2.5% of payment_amount (rounded to cents, halves up) for credit_card and debit_card.
// A charge must carry that fee in fee_amount.
using System.Collections.Concurrent;
using System.Text.Json.Nodes;
using System.Xml.Linq;

namespace PaymentServers;

public static class PaymentExpress
{
    public static void Map(WebApplication app)
    {
        app.MapPost("/paymentexpress", (Delegate)Xml);
        app.MapPost("/paymentexpress/pos/api/action/epayment", (Delegate)PosAction);
        app.MapGet("/paymentexpress/pos/api/v1/activation_status", (Delegate)PosStatus);
    }

    public static decimal Fee(string paymentType, decimal amount) =>
        paymentType == "echeck" ? 0m : Math.Round(amount * 0.025m, 2, MidpointRounding.AwayFromZero);

    static async Task<IResult> Xml(HttpContext context)
    {
        string body = await Gateway.ReadBody(context.Request);
        XElement request = null;
        try { request = XDocument.Parse(body).Root; } catch (System.Xml.XmlException) { }
        string requestId = (string)request?.Attribute("request_id") ?? "";
        var response = new XElement("response", new XAttribute("type", (string)request?.Attribute("type") ?? ""),
            new XAttribute("request_id", requestId), new XAttribute("version", "5"));
        string error = request == null ? "Request is not XML" : Answer(request, response);
        if (error != null) response.Add(new XElement("error", new XAttribute("message", error)));
        return Gateway.Reply(context, "paymentexpress", body, "<?xml version=\"1.0\" encoding=\"utf-8\"?>" + response,
            "text/xml; charset=utf-8");
    }

    /// <summary>Adds the transaction to the response, or returns why the request is refused.</summary>
    static string Answer(XElement request, XElement response)
    {
        string type = (string)request.Attribute("type");
        if (request.Name != "request" || (type != "fee" && type != "charge")) return "Unknown request type";
        var client = request.Element("client");
        if (Gateway.Blank((string)client?.Attribute("name")) || Gateway.Blank((string)client?.Attribute("password")))
            return "Invalid client credentials";
        var payment = request.Element("transaction")?.Element("payment");
        if (payment == null) return "Request has no payment";
        string paymentType = (string)payment.Attribute("type");
        if (paymentType != "echeck" && paymentType != "credit_card" && paymentType != "debit_card")
            return "Unknown payment type";
        string amountError = Gateway.CheckAmount((string)payment.Attribute("payment_amount"), "payment_amount");
        if (amountError != null) return amountError;
        Gateway.TryAmount((string)payment.Attribute("payment_amount"), out decimal amount);
        decimal fee = Fee(paymentType, amount);
        var reply = new XElement("payment", new XAttribute("type", paymentType),
            new XAttribute("payment_amount", Gateway.Money(amount)), new XAttribute("fee_amount", Gateway.Money(fee)));
        if (type == "charge")
        {
            if (!Gateway.TryAmount((string)payment.Attribute("fee_amount"), out decimal sentFee) || sentFee != fee)
                return $"fee_amount must be {Gateway.Money(fee)}";
            string error;
            if (paymentType == "echeck")
            {
                var check = payment.Element("check");
                error = Gateway.CheckBank((string)check?.Attribute("routing_number"), (string)check?.Attribute("account_number"));
            }
            else
            {
                var card = payment.Element("card");
                error = Gateway.CheckCard((string)card?.Attribute("card_number"), (string)card?.Attribute("expiration_month"),
                    (string)card?.Attribute("expiration_year"));
            }
            if (error != null) return error;
            if (!Gateway.Approve) return Gateway.DeclinedText;
            reply.Add(new XAttribute("payment_id", (string)payment.Attribute("payment_id") ?? ""),
                new XAttribute("confirmation_number", Gateway.NewReference("PE")));
        }
        response.Add(new XElement("transaction", reply));
        return null;
    }

    // POS: auth tokens issued (token -> client name) and terminal activations (activation token -> its outcome).
    static readonly ConcurrentDictionary<string, string> authTokens = new();
    static readonly ConcurrentDictionary<string, JsonObject> activations = new();

    static async Task<IResult> PosAction(HttpContext context)
    {
        string body = await Gateway.ReadBody(context.Request);
        JsonObject request = null;
        try { request = JsonNode.Parse(body) as JsonObject; } catch (System.Text.Json.JsonException) { }
        string type = (string)request?["type"];
        var reply = new JsonObject { ["type"] = type, ["request_id"] = (string)request?["request_id"], ["version"] = 6 };
        string error;
        try { error = request == null ? "Request is not JSON" : PosAnswer(type, request, reply); }
        catch (Exception ex) when (ex is InvalidOperationException || ex is FormatException) { error = "Invalid field type"; }
        if (error != null)
        {
            var message = new JsonObject { ["message"] = error };
            // The fee reply carries its errors as a list, the others as one object.
            reply["error_message"] = type == "fee" ? new JsonArray(message) : message;
        }
        return Gateway.Reply(context, "paymentexpress-pos", body, Gateway.Json(reply), "application/json");
    }

    static string PosAnswer(string type, JsonObject request, JsonObject reply)
    {
        var client = request["client"] as JsonObject;
        string clientName = (string)client?["name"];
        if (Gateway.Blank(clientName)) return "Invalid client credentials";
        if (type == "auth_token")
        {
            if (Gateway.Blank((string)client["password"])) return "Invalid client credentials";
            string token = Gateway.NewToken();
            authTokens[token] = clientName;
            reply["auth_token"] = token;
            return null;
        }
        if (type != "fee" && type != "pinpad_activation") return "Unknown request type";
        var transaction = request["transaction"] as JsonObject;
        // The fee request holds a list of payments, the activation a single payment.
        var payment = transaction?["payment"] is JsonArray list ? list.FirstOrDefault() as JsonObject : transaction?["payment"] as JsonObject;
        if (payment == null) return "Request has no payment";
        string paymentType = (string)payment["type"];
        if (paymentType != "credit_card" && paymentType != "debit_card") return "Unknown payment type";
        decimal amount = payment["payment_amount"]?.GetValue<decimal>() ?? 0m;
        if (amount <= 0) return "payment_amount must be above zero";
        decimal fee = Fee(paymentType, amount);
        if (type == "fee")
        {
            if (Gateway.Blank((string)client["password"])) return "Invalid client credentials";
            reply["transaction"] = new JsonObject
            {
                ["payment"] = new JsonArray(new JsonObject
                {
                    ["type"] = paymentType, ["payment_amount"] = amount, ["fee_amount"] = fee, ["total_amount"] = amount + fee
                })
            };
            return null;
        }
        string authToken = (string)client["auth_token"];
        if (authToken == null || !authTokens.TryGetValue(authToken, out string owner) || owner != clientName)
            return "Invalid auth_token";
        if ((payment["fee_amount"]?.GetValue<decimal>() ?? -1m) != fee) return $"fee_amount must be {Gateway.Money(fee)}";
        if (Gateway.Blank((string)request["pinpad_config"]?["name"])) return "Pin pad name is required";
        // The card is read at the terminal, so the outcome is known now and reported by the status poll.
        string activationToken = Gateway.NewToken();
        activations[activationToken] = Gateway.Approve
            ? new JsonObject { ["status"] = "card_charged", ["confirmationNumber"] = Gateway.NewReference("PE"), ["userErrorMessage"] = "<nil>" }
            : new JsonObject { ["status"] = "charge_failure", ["confirmationNumber"] = "", ["userErrorMessage"] = Gateway.DeclinedText };
        reply["activation_token"] = activationToken;
        return null;
    }

    static IResult PosStatus(HttpContext context)
    {
        var query = context.Request.Query;
        JsonObject status;
        if (!authTokens.ContainsKey(query["authToken"].ToString()))
            status = new JsonObject { ["status"] = "activation_error", ["userErrorMessage"] = "Invalid auth token" };
        else if (!activations.TryGetValue(query["activationToken"].ToString(), out status))
            status = new JsonObject { ["status"] = "activation_error", ["userErrorMessage"] = "Unknown activation token" };
        return Gateway.Reply(context, "paymentexpress-pos", "", Gateway.Json(status), "application/json");
    }
}
