// Stand-in for Bill2Pay: the transaction post at /bill2pay (form-urlencoded content type, cp1252 body that is the raw
// <Transaction> XML; reply <StatusCode> 1000 = accepted, <ConfirmationNumber>, <Message>), and the PP API: one token
// URL (/bill2pay/pp/token) that takes <PaymentInformation> (answers <Token>) or <PaymentVerification> (answers
// <StatusCode>, <AuthorizationCode>, <CCExpiration>), plus the hosted payment page the browser is sent to
// (/bill2pay/pp/pay/{token}), where the payer enters a bank account or card.
using System.Collections.Concurrent;
using System.Net;
using System.Text;
using System.Xml.Linq;

namespace PaymentServers;

public static class Bill2Pay
{
    public static void Map(WebApplication app)
    {
        app.MapPost("/bill2pay", (Delegate)Transaction);
        app.MapPost("/bill2pay/pp/token", (Delegate)PpApi);
        app.MapGet("/bill2pay/pp/pay/{token}", (Delegate)PaymentPage);
        app.MapPost("/bill2pay/pp/pay/{token}", (Delegate)PaymentPagePost);
    }

    static XElement Parse(string body)
    {
        try { return XDocument.Parse(body.Trim()).Root; } catch (System.Xml.XmlException) { return null; }
    }

    static string Value(XElement parent, params string[] path)
    {
        foreach (string name in path) parent = parent?.Element(name);
        return parent?.Value.Trim() ?? "";
    }

    static async Task<IResult> Transaction(HttpContext context)
    {
        string body = await Gateway.ReadBody(context.Request, Encoding.GetEncoding(1252));
        var transaction = Parse(body);
        string status = "1010", confirmation = "", message;
        // Once the fields pass their format checks, approval here rests only on the
        // Gateway.Approve switch: 1000 when it is on, 1020 with DeclinedText when it is off. No
        // account, funds or card network is consulted, unlike the real Bill2Pay service, which
        // authorizes the payment itself.
        if (transaction == null || transaction.Name != "Transaction") message = "Request is not a Transaction";
        else if (Gateway.Blank(Value(transaction, "Token")) || Gateway.Blank(Value(transaction, "Product")))
            message = "Invalid Token or Product";
        else if ((message = Gateway.CheckAmount(Value(transaction, "Amount"))) != null) { }
        else if (!Gateway.TryAmount(Value(transaction, "Fee"), out decimal fee) || fee < 0) message = "Invalid Fee";
        else if ((message = CheckPayer(transaction)) != null) { }
        else if (!Gateway.Approve) { status = "1020"; message = Gateway.DeclinedText; }
        else { status = "1000"; confirmation = Gateway.NewReference("B2P"); message = "Approved"; }
        var reply = new XElement("TransactionResponse", new XElement("StatusCode", status),
            new XElement("ConfirmationNumber", confirmation), new XElement("Message", message));
        return Gateway.Reply(context, "bill2pay", body, reply.ToString(), "text/xml; charset=utf-8");
    }

    /// <summary>The card when a card number is given, otherwise the bank account and its owner.</summary>
    static string CheckPayer(XElement transaction)
    {
        var card = transaction.Element("PayByCreditCard")?.Element("CreditCard");
        if (!Gateway.Blank(Value(card, "CreditCardNumber")))
            return Gateway.CheckCard(Value(card, "CreditCardNumber"), Value(card, "ExpirationMonth"), Value(card, "ExpirationYear"));
        var echeck = transaction.Element("PayByECheck");
        if (Gateway.Blank(Value(echeck, "BankAccountOwner", "FirstName")) || Gateway.Blank(Value(echeck, "BankAccountOwner", "LastName")))
            return "Bank account owner name is required";
        string accountType = Value(echeck, "BankAccount", "BankAccountType");
        if (accountType != "C" && accountType != "S") return "Invalid Bank Account Type";
        return Gateway.CheckBank(Value(echeck, "BankAccount", "BankRoutingNumber"), Value(echeck, "BankAccount", "BankAccountNumber"));
    }

    /// <summary>A payment page opened by PaymentInformation, and its authorization once paid.</summary>
    sealed class Session
    {
        public string SecurityToken, VendorReferenceCode, ProductName, AccountNumber;
        public decimal Amount;
        public bool AllowCard, AllowECheck;
        public string AuthorizationCode = "", CCExpiration = "";
    }

    static readonly ConcurrentDictionary<string, Session> sessions = new();

    static async Task<IResult> PpApi(HttpContext context)
    {
        string body = await Gateway.ReadBody(context.Request);
        var request = Parse(body);
        XElement reply;
        string securityToken = Value(request, "SecurityToken"), vendorReference = Value(request, "VendorReferenceCode");
        if (request?.Name == "PaymentInformation")
        {
            var item = request.Element("CartItems")?.Element("CartItem");
            string error = Gateway.Blank(securityToken) ? "Invalid SecurityToken"
                : Gateway.Blank(vendorReference) ? "VendorReferenceCode is required"
                : Gateway.Blank(Value(item, "ProductName")) ? "ProductName is required"
                : Gateway.CheckAmount(Value(item, "Amount"));
            string token = "";
            if (error == null)
            {
                Gateway.TryAmount(Value(item, "Amount"), out decimal amount);
                token = Gateway.NewToken();
                sessions[token] = new Session
                {
                    SecurityToken = securityToken, VendorReferenceCode = vendorReference, Amount = amount,
                    ProductName = Value(item, "ProductName"), AccountNumber = Value(item, "AccountNumber1"),
                    AllowCard = Value(request, "AllowCreditCard") == "T", AllowECheck = Value(request, "AllowECheck") == "T"
                };
            }
            reply = new XElement("SaveInformationResponse", new XElement("StatusCode", error == null ? "0" : "1"),
                new XElement("Token", token), new XElement("Message", error ?? "OK"));
        }
        else if (request?.Name == "PaymentVerification")
        {
            // The latest paid page for this security token and vendor reference, if any.
            var paid = sessions.Values.Where(s => s.SecurityToken == securityToken && s.VendorReferenceCode == vendorReference
                && s.AuthorizationCode != "").LastOrDefault();
            string status = Gateway.Blank(securityToken) ? "InvalidSecurityToken" : paid == null ? "NotPaid" : "Paid";
            reply = new XElement("PaymentVerificationResponse", new XElement("StatusCode", status),
                new XElement("AuthorizationCode", paid?.AuthorizationCode ?? ""), new XElement("CCExpiration", paid?.CCExpiration ?? ""));
        }
        else
        {
            reply = new XElement("Response", new XElement("StatusCode", "1"), new XElement("Token", ""),
                new XElement("AuthorizationCode", ""), new XElement("Message", "Unknown request"));
        }
        return Gateway.Reply(context, "bill2pay-pp", body, reply.ToString(), "text/xml; charset=utf-8");
    }

    static IResult PaymentPage(HttpContext context, string token) =>
        Page(context, token, sessions.TryGetValue(token, out var session) ? session : null, "", "");

    static async Task<IResult> PaymentPagePost(HttpContext context, string token)
    {
        var form = await context.Request.ReadFormAsync();
        string request = string.Join("&", form.Select(f => f.Key + "=" + f.Value));
        if (!sessions.TryGetValue(token, out var session)) return Page(context, token, null, request, "");
        if (session.AuthorizationCode != "") return Page(context, token, session, request, "This payment is already made.");
        bool card = form["method"] == "card";
        string error = card
            ? (session.AllowCard ? Gateway.CheckCard(form["cardnumber"], form["expmonth"], form["expyear"]) : "Cards are not accepted")
            : (session.AllowECheck ? Gateway.CheckBank(form["routing"], form["account"]) : "E-checks are not accepted");
        // The hosted page decides the same way as the transaction post. A card or bank account
        // that passes the Luhn or ABA check is paid whenever Approve is on, while the real service
        // authorizes the payment with the card or bank.
        if (error == null && !Gateway.Approve) error = Gateway.DeclinedText;
        if (error != null) return Page(context, token, session, request, error);
        session.CCExpiration = card ? $"{form["expmonth"].ToString().Trim().PadLeft(2, '0')}/{form["expyear"].ToString().Trim()}" : "";
        session.AuthorizationCode = Gateway.NewReference("B2P");
        return Page(context, token, session, request, $"Paid. Authorization code {session.AuthorizationCode}. You may return to the site.");
    }

    static IResult Page(HttpContext context, string token, Session session, string request, string message)
    {
        var html = new StringBuilder("<!DOCTYPE html><html><head><title>Payment</title></head><body><h1>Payment</h1>");
        if (message != "") html.Append($"<p>{WebUtility.HtmlEncode(message)}</p>");
        if (session == null) html.Append("<p>This payment link is not known.</p>");
        else
        {
            html.Append($"<p>{WebUtility.HtmlEncode(session.ProductName)} {WebUtility.HtmlEncode(session.AccountNumber)}: " +
                        $"{Gateway.Money(session.Amount)}</p>");
            if (session.AuthorizationCode == "")
            {
                html.Append($"<form method=\"post\" action=\"{WebUtility.HtmlEncode(token)}\">");
                if (session.AllowECheck)
                    html.Append("<p><label><input type=\"radio\" name=\"method\" value=\"echeck\" checked> E-check</label> " +
                                "Routing number <input name=\"routing\"> Account number <input name=\"account\"></p>");
                if (session.AllowCard)
                    html.Append("<p><label><input type=\"radio\" name=\"method\" value=\"card\"> Card</label> " +
                                "Number <input name=\"cardnumber\"> Expires month <input name=\"expmonth\" size=\"2\"> " +
                                "year <input name=\"expyear\" size=\"4\"></p>");
                html.Append("<p><input type=\"submit\" value=\"Pay\"></p></form>");
            }
        }
        html.Append("</body></html>");
        return Gateway.Reply(context, "bill2pay-page", request, html.ToString(), "text/html; charset=utf-8");
    }
}
