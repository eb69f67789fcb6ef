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

    // The stand-in sends no mail and grants no trial: it keeps neither setting.
    public class SmptpConfiguration
    {
        public SmptpConfiguration(string host, string user, string password, int port, string displayName, string from) { }
    }

    public class TrialConfiguration
    {
        public TrialConfiguration(SmptpConfiguration smtp, int trialDays, int graceDays) { }
    }
}
