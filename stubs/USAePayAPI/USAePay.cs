// Stands in for the USAePay .NET API (USAePayAPI.USAePay): answers Sale/Process from the request itself, with no gateway behind it.
using System;
using System.Threading;

namespace USAePayAPI
{
    /// <summary>
    /// Checks each request as the gateway would before charging (source key, amount, holder, routing
    /// number checksum, account number). A valid request is approved with a new reference number, in
    /// sandbox and live mode alike. Error codes are the stand-in's own.
    /// </summary>
    public class USAePay
    {
        private static long _lastRefNum = DateTime.UtcNow.Ticks % 1000000000L;

        public string SourceKey { get; set; }
        public string Pin { get; set; }
        public bool UseSandbox { get; set; }
        public string Command { get; set; }
        public int Timeout { get; set; } = 45;
        public bool IgnoreDupe { get; set; }

        public decimal Amount { get; set; }
        public string Description { get; set; }
        public string CustID { get; set; }
        public string ClientIP { get; set; }
        public string CardHolder { get; set; }
        public string CheckRouting { get; set; }
        public string CheckAccount { get; set; }
        public string AccountType { get; set; }

        public string BillingStreet { get; set; }
        public string BillingStreet2 { get; set; }
        public string BillingCity { get; set; }
        public string BillingState { get; set; }
        public string BillingZip { get; set; }
        public string BillingCountry { get; set; }
        public string BillingPhone { get; set; }

        public string ResultCode { get; private set; }
        public string RefNum { get; set; }
        public string ResultRefNum { get; private set; }
        public string ErrorCode { get; private set; }
        public string ErrorMesg { get; private set; }

        /// <summary>A card sale. No card number reaches this class, so a sale is always refused.</summary>
        public void Sale()
        {
            if (!CheckCommon()) return;
            Answer("E", "12", "Card number was not present");
        }

        /// <summary>Runs Command; "check" is an electronic check debit.</summary>
        public void Process()
        {
            if (!CheckCommon()) return;
            if (!string.Equals(Command, "check", StringComparison.OrdinalIgnoreCase))
            {
                Answer("E", "23", "Unsupported command: " + Command);
                return;
            }
            if (string.IsNullOrWhiteSpace(CardHolder)) { Answer("E", "24", "Account holder name is required"); return; }
            if (!ValidRouting(CheckRouting)) { Answer("E", "38", "Invalid Routing Number"); return; }
            if (!AllDigits(CheckAccount, 4, 17)) { Answer("E", "39", "Invalid Checking Account Number"); return; }
            RefNum = Interlocked.Increment(ref _lastRefNum).ToString();
            ResultRefNum = RefNum;
            Answer("A", "0", "Approved");
        }

        private bool CheckCommon()
        {
            ResultCode = null;
            ResultRefNum = null;
            if (string.IsNullOrWhiteSpace(SourceKey)) { Answer("E", "2", "Source key not found"); return false; }
            if (Amount <= 0) { Answer("E", "10", "Invalid amount"); return false; }
            return true;
        }

        private void Answer(string resultCode, string errorCode, string message)
        {
            ResultCode = resultCode;
            ErrorCode = errorCode;
            ErrorMesg = message;
        }

        private static bool AllDigits(string value, int min, int max)
        {
            var v = (value ?? string.Empty).Trim();
            if (v.Length < min || v.Length > max) return false;
            foreach (var c in v) if (c < '0' || c > '9') return false;
            return true;
        }

        /// <summary>ABA routing number: nine digits whose 3-7-1 weighted sum is a multiple of 10.</summary>
        private static bool ValidRouting(string routing)
        {
            if (!AllDigits(routing, 9, 9)) return false;
            var r = routing.Trim();
            int sum = 0;
            int[] weights = { 3, 7, 1, 3, 7, 1, 3, 7, 1 };
            for (int i = 0; i < 9; i++) sum += (r[i] - '0') * weights[i];
            return sum % 10 == 0;
        }
    }
}
