// Stands in for the maker's licence-server client: it contacts no server and always refuses.
using System;
using System.Reflection;
using System.Windows.Forms;
using Sydevex.LiveLockerClient.AppCode.Components;

namespace Sydevex.LiveLockerClient.AppCode
{
    public class LicenseInfo
    {
        public string VatId { get; set; }
        public string Sn { get; set; }
    }

    public class Locker
    {
        readonly ApplicationInfo app;
        readonly Assembly assembly;
        bool refused;

        public Locker(ApplicationInfo app, Vat vat, SerialNumber sn, TrialConfiguration trial, Assembly assembly, string eulaPath)
        {
            this.app = app;
            this.assembly = assembly;
            Info = new LicenseInfo { VatId = vat.Value, Sn = sn.Value };
        }

        public LicenseInfo Info { get; }

        string Product => string.Format("{0} {1} (application {2}, version {3})",
            assembly.GetName().Name, assembly.GetName().Version, app.AppId, app.AppVersion);

        // No key, trial or date passes: the licence server cannot be reached from the stand-in.
        public bool UnlockApplication()
        {
            if (!refused)
                Console.Out.Write("\n" + Product + ": not licensed");
            refused = true;
            return false;
        }

        public void ShowLicenseInformation()
        {
            MessageBox.Show(string.Format("{0}\nVAT: {1}\nSerial number: {2}\nNot licensed.", Product, Info.VatId, Info.Sn),
                "License information", MessageBoxButtons.OK, MessageBoxIcon.Information);
        }
    }
}
