// Stands in for the maker's licence-server client components: the values a Locker is made from.
namespace Sydevex.LiveLockerClient.AppCode.Components
{
    public class ApplicationInfo
    {
        public ApplicationInfo(int appId, int appVersion) { AppId = appId; AppVersion = appVersion; }
        public int AppId { get; }
        public int AppVersion { get; }
    }

    public class Vat
    {
        public Vat(string value) { Value = value; }
        public string Value { get; }
    }

    public class SerialNumber
    {
        public SerialNumber(string value) { Value = value; }
        public string Value { get; }
    }

    // The stand-in keeps the mail settings but never sends mail.
    public class SmptpConfiguration
    {
        public SmptpConfiguration(string host, string user, string password, int port, string displayName, string from)
        {
            Host = host; User = user; Password = password; Port = port; DisplayName = displayName; From = from;
        }
        public string Host { get; }
        public string User { get; }
        public string Password { get; }
        public int Port { get; }
        public string DisplayName { get; }
        public string From { get; }
    }

    public class TrialConfiguration
    {
        public TrialConfiguration(SmptpConfiguration smtp, int trialDays, int graceDays)
        {
            Smtp = smtp; TrialDays = trialDays; GraceDays = graceDays;
        }
        public SmptpConfiguration Smtp { get; }
        public int TrialDays { get; }
        public int GraceDays { get; }
    }
}
