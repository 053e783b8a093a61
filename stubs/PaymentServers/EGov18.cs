// Stand-in for the EGov18 payment API under /egov18/: POST api/login_check (form _username/_password -> {"token"}),
// POST api/charges (JSON charge, Bearer token -> {"data":{"message","code","auth_code","transaction_id"}}, message
// APPROVED when taken) and DELETE api/charges/{transaction_id} (void; 200 OK). Errors are {"error":{"message","code"}}.
using System.Collections.Concurrent;
using System.Globalization;
using System.Text.Json.Nodes;

namespace PaymentServers;

public static class EGov18
{
    public static void Map(WebApplication app)
    {
        app.MapPost("/egov18/api/login_check", (Delegate)Login);
        app.MapPost("/egov18/api/charges", (Delegate)Charge);
        app.MapDelete("/egov18/api/charges/{reference}", (Delegate)Void);
    }

    static readonly ConcurrentDictionary<string, string> tokens = new();
    // Approved charges by transaction id: true once voided.
    static readonly ConcurrentDictionary<string, bool> charges = new();

    static IResult Error(HttpContext context, string request, int status, string message) =>
        Gateway.Reply(context, "egov18", request,
            Gateway.Json(new JsonObject { ["error"] = new JsonObject { ["message"] = message, ["code"] = status.ToString(CultureInfo.InvariantCulture) } }),
            "application/json", status);

    static async Task<IResult> Login(HttpContext context)
    {
        var form = await context.Request.ReadFormAsync();
        string request = $"_username={form["_username"]}&_password=***";
        // Any non-blank username and password get a token. No account is looked up and the
        // password is neither checked nor kept, unlike the real login_check, which refuses unknown
        // credentials.
        if (Gateway.Blank(form["_username"]) || Gateway.Blank(form["_password"]))
            return Error(context, request, 401, "Invalid credentials.");
        string token = Gateway.NewToken();
        tokens[token] = form["_username"];
        return Gateway.Reply(context, "egov18", request, Gateway.Json(new JsonObject { ["token"] = token }), "application/json");
    }

    static bool Authorized(HttpContext context)
    {
        string header = context.Request.Headers.Authorization.ToString();
        return header.StartsWith("Bearer ", StringComparison.Ordinal) && tokens.ContainsKey(header.Substring(7).Trim());
    }

    static async Task<IResult> Charge(HttpContext context)
    {
        string body = await Gateway.ReadBody(context.Request);
        if (!Authorized(context)) return Error(context, body, 401, "Invalid JWT Token");
        JsonObject charge = null;
        try { charge = JsonNode.Parse(body) as JsonObject; } catch (System.Text.Json.JsonException) { }
        if (charge == null) return Error(context, body, 400, "Request is not JSON");
        string reason;
        try { reason = Check(charge); }
        catch (Exception ex) when (ex is InvalidOperationException || ex is FormatException) { reason = "Invalid field type"; }
        // A charge whose fields pass Check is approved purely on the Approve switch. No funds or
        // card authorization is checked, unlike the real service.
        if (reason == null && !Gateway.Approve) reason = Gateway.DeclinedText;
        var data = new JsonObject();
        if (reason != null)
        {
            // The caller reads the reply as text split at commas: the reason must hold none.
            data["message"] = (reason == Gateway.DeclinedText ? reason : "DECLINED: " + reason).Replace(",", "");
            data["code"] = "05";
            data["auth_code"] = "";
        }
        else
        {
            string transactionId = Gateway.NewReference("EG");
            charges[transactionId] = false;
            data["message"] = "APPROVED";
            data["code"] = "00";
            data["auth_code"] = transactionId.Substring(transactionId.Length - 6);
            data["transaction_id"] = transactionId;
        }
        return Gateway.Reply(context, "egov18", body, Gateway.Json(new JsonObject { ["data"] = data }), "application/json");
    }

    static string Check(JsonObject charge)
    {
        decimal amount = charge["amount"]?.GetValue<decimal>() ?? 0m;
        if (amount <= 0) return "amount must be above zero";
        if ((charge["order_id"]?.GetValue<int>() ?? 0) <= 0) return "order_id is required";
        if (!DateTime.TryParseExact((string)charge["work_date"], "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, out _))
            return "work_date must be yyyy-MM-dd";
        if (charge["fees"] is JsonArray fees)
            foreach (var fee in fees)
                if ((fee?["amount"]?.GetValue<decimal>() ?? -1m) < 0 || Gateway.Blank((string)fee?["name"])) return "Invalid fee";
        switch ((string)charge["charge_method"])
        {
            case "ECHECK":
                var echeck = charge["echeck"];
                string accountType = (string)echeck?["account_type"];
                if (accountType != "C" && accountType != "S") return "Invalid account_type";
                return Gateway.CheckBank((string)echeck?["routing_number"], (string)echeck?["account_number"]);
            case "CC":
                var card = charge["card"];
                return Gateway.CheckCard((string)card?["number"], card?["exp_month"]?.ToString(), card?["exp_year"]?.ToString());
            default:
                return "Invalid charge_method";
        }
    }

    static IResult Void(HttpContext context, string reference)
    {
        if (!Authorized(context)) return Error(context, "", 401, "Invalid JWT Token");
        if (!charges.TryGetValue(reference, out bool voided)) return Error(context, "", 404, "Charge not found");
        if (voided) return Error(context, "", 409, "Charge is already voided");
        charges[reference] = true;
        return Gateway.Reply(context, "egov18", "", Gateway.Json(new JsonObject { ["data"] = new JsonObject { ["message"] = "VOIDED", ["transaction_id"] = reference } }),
            "application/json");
    }
}
