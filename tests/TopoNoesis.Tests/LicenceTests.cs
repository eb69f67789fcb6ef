// The licence path through TopoNoesis.Commands: Basic or Pro from out/bin/AppVersion, and the refusing licence.
using System;
using System.IO;
using System.Reflection;
using TopoNoesis;
using TopoNoesis.Properties;
using Xunit;

public class LicenceTests : IDisposable
{
    static readonly string appVersion = Path.Combine(Path.GetDirectoryName(typeof(Commands).Assembly.Location), "AppVersion");
    readonly StringWriter output = new StringWriter();
    readonly TextWriter stdout = Console.Out;

    public LicenceTests()
    {
        Cad.NewDrawing();
        Console.SetOut(output);
        Settings.Default.lckVatId = "EL099999999";
        Settings.Default.lckSN = "SN-0001";
    }

    public void Dispose()
    {
        Console.SetOut(stdout);
        File.Delete(appVersion);
    }

    static void SetVersion(bool pro)
    {
        if (pro) File.WriteAllText(appVersion, "");
        else File.Delete(appVersion);
    }

    [Theory]
    [InlineData(false, "Basic", "202412")]
    [InlineData(true, "Pro", "202422")]
    public void ShowLicense_ShowsTheVersionsLicenceInformation(bool pro, string version, string appId)
    {
        SetVersion(pro);
        string text = null;
        Cad.Answer("License information", f =>
        {
            text = (string)f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(f);
            f.Close();
        });
        new Commands().ShowLicense();
        Assert.Equal(version, Locker.ReadVersion());
        Assert.Contains("application 9, version " + appId, text);
        Assert.Contains("Not licensed", text);
        Assert.Contains("EL099999999", text);
        Assert.Equal("SN-0001", Settings.Default.lckSN);
    }

    [Fact]
    public void ProCommandOnBasic_SaysAvailableOnPro()
    {
        SetVersion(false);
        Cad.Input("ALL");
        new Commands().SamplePoints();
        Assert.Contains("Command available on Pro version", output.ToString());
        Assert.DoesNotContain("not licensed", output.ToString());
        Assert.Equal("ALL", Console.In.ReadLine());
    }

    [Theory]
    [InlineData(false, nameof(Commands.OpenManual), "202412")]
    [InlineData(false, nameof(Commands.DTMS), "202412")]
    [InlineData(true, nameof(Commands.SamplePoints), "202422")]
    [InlineData(true, nameof(Commands.MERGELAYERS), "202422")]
    public void LicensedCommand_EndsAtTheRefusingLicence(bool pro, string command, string appId)
    {
        SetVersion(pro);
        Cad.Input("ALL");
        typeof(Commands).GetMethod(command).Invoke(new Commands(), null);
        Assert.Contains("version " + appId + "): not licensed", output.ToString());
        Assert.DoesNotContain("Pro version", output.ToString());
        Assert.Equal("ALL", Console.In.ReadLine());
        Assert.Equal("EL099999999", Settings.Default.lckVatId);
        Assert.Equal("SN-0001", Settings.Default.lckSN);
    }
}
