/*
 * Gates commands on a license check and caps how many points the edition may process.
 * CheckLicensePointLimit picks an edition from a marker file, builds a locker from the saved VAT
 * id and serial number, and unlocks it. It also requires the host CAD release to be no newer than
 * 2024. It then saves the locker's current VAT id and serial number back to settings, which the
 * next locker reads. The first check in a process also starts a silent update.
 */
using System;

namespace TopoNoesis
{
    public static class Locker
    {
        const int PointLimit = 1000;
        /// <summary>
        /// Static for the process, so later checks skip the update run.
        /// </summary>
        static bool hasBeenUpdated = false;

        /// <summary>
        /// Application version is 202410 + 2 = 202412.
        /// </summary>
        static Sydevex.LiveLockerClient.AppCode.Locker CreateLockerTN()
        {
            return CreateLocker(9, baseTNAppId + cadappId);
        }
        static Sydevex.LiveLockerClient.AppCode.Locker CreateLockerTNPro()
        {
            // Application version is 202420 + 2 = 202422.
            return CreateLocker(9, baseTNProAppId + cadappId);
        }

        static Sydevex.LiveLockerClient.AppCode.Locker CreateLocker(int appid, int appver)
        {
            var app = new Sydevex.LiveLockerClient.AppCode.Components.ApplicationInfo(appid, appver);
            // Read from settings, which CheckLicensePointLimit and ShowLicense write after each
            // locker use.
            var vat = new Sydevex.LiveLockerClient.AppCode.Components.Vat(Properties.Settings.Default.lckVatId);
            var sn = new Sydevex.LiveLockerClient.AppCode.Components.SerialNumber(Properties.Settings.Default.lckSN);
            var assembly = System.Reflection.Assembly.GetExecutingAssembly();
            var trialConfig = new Sydevex.LiveLockerClient.AppCode.Components.TrialConfiguration(
                new Sydevex.LiveLockerClient.AppCode.Components.SmptpConfiguration("smtp.zoho.com", "licenses@licensing.example", "SMTP_PASSWORD", 465, "Sydevex licensing", "licenses@licensing.example"),
                15,
                15);
            // Resolves to help\eula.pdf in the folder above the assembly's directory.
            string eulaPath = System.IO.Path.GetDirectoryName(assembly.Location) + @"\..\help\eula.pdf";
            return new Sydevex.LiveLockerClient.AppCode.Locker(app, vat, sn, trialConfig, assembly, eulaPath);
        }

        static int baseTNAppId = 202410;
        static int baseTNProAppId = 202420;
        static Version maxCadVersion = new Version(2024, 0);
        static int cadappId = 2;
        static bool UnlockVersion()
        {
            var version = GetCadVersion();

            // A release string "2024" becomes 2024.0 and passes; "2025" fails.
            return maxCadVersion >= version;
        }

        static Version GetCadVersion()
        {
            dynamic acadApp = ZwSoft.ZwCAD.ApplicationServices.Application.ZcadApplication;
            // Convert.ToInt32 throws FormatException if the release string is not a plain integer.
            return new Version(Convert.ToInt32((string)acadApp.Version), 0);
        }

        /// <summary>
        /// Returns the unlock result and a point limit: 1000 for Basic, int.MaxValue for Pro.
        /// </summary>
        public static (bool, int) CheckLicensePointLimit(Product product)
        {
            string version = ReadVersion();
            int pointLimit = PointLimit;

            Sydevex.LiveLockerClient.AppCode.Locker locker;
            if (version == "Basic")
            {
                if (product == Product.TopoNoesisPro)
                {
                    ZwSoft.ZwCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage("\n Command available on Pro version");
                    // The Basic edition refuses Pro commands before any locker is created.
                    return (false, PointLimit);
                }
                locker = CreateLockerTN();
            }
            else if (version == "Pro")
            {
                locker = CreateLockerTNPro();
                pointLimit = int.MaxValue;
            }
            else
                return (false, pointLimit);

            locker.UnlockApplication();
            // Unlocked only if the license unlocks and the host CAD release is at most 2024.
            bool isUnlocked = locker.UnlockApplication() && UnlockVersion();
            Properties.Settings.Default.lckVatId = locker.Info.VatId;
            Properties.Settings.Default.lckSN = locker.Info.Sn;
            Properties.Settings.Default.Save();

            // Also runs when the unlock failed; only the early returns above skip it.
            if (!hasBeenUpdated)
            {
                string app = "toponoesis";
                string type = "autocad";
                string release = "2024";
                type = "zwcad";

                // Construct the desired update path
                string updatePath = string.Format("{0}/{1}/{2}", app, release, type);
                var updater = Sydevex.WinForm.Updater.GetInstance(app);
                updater.SetUpdateXmlFolder(updatePath);
                updater.SetupAssembly(System.Reflection.Assembly.GetExecutingAssembly());
                updater.CheckAndUpdateSilent();
            }
            hasBeenUpdated = true;
            return (isUnlocked, pointLimit);
        }

        public static bool CheckLicense(Product product)
        {
            // Drops the point limit and keeps only the unlock result.
            return CheckLicensePointLimit(product).Item1;
        }

        public static void ShowLicense(Product product)
        {
            Sydevex.LiveLockerClient.AppCode.Locker locker;
            // Any value other than TopoNoesis uses the Pro locker.
            if (product == Product.TopoNoesis)
            {
                locker = CreateLockerTN();
            }
            else
            {
                locker = CreateLockerTNPro();
            }

            locker.ShowLicenseInformation();
            Properties.Settings.Default.lckVatId = locker.Info.VatId;
            Properties.Settings.Default.lckSN = locker.Info.Sn;
            Properties.Settings.Default.Save();
        }

        public static string ReadVersion()
        {
            // Pro is chosen only by whether an AppVersion file exists there, not by its contents.
            var filePath = System.IO.Path.Combine(System.Reflection.Assembly.GetExecutingAssembly().Location, "..", "AppVersion");
            if (System.IO.File.Exists(filePath))
                return "Pro";
            else
                return "Basic";
        }

    }
}
